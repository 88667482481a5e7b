' Runs the charge (cobro) screen of FormCobro. It loads pending economic summaries for a member,
' or from a general search, and lets the user tick summaries and enter charge lines. It totals
' both and sends the charge to the CobrosPagos service, then makes the form read-only and offers
' to stamp or withdraw the related documents. A second mode, chosen in the constructor, works
' without a member, allows only one ticked summary and adds a domiciliation group that searches
' direct debits, prints them and builds a CSB file. The handlers share state through fields:
' m_dSetResumenes holds the last server dataset, m_dTableResumenesLocal the accumulated
' candidates, m_dTableResumenes the ticked subset and m_dTableLineasCobro the charge lines.
Imports System.Configuration

Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms
Imports Gui
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports Gui.Resources
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad

Public Class FormCobroCode
    ''' <summary>
    ''' The form this class drives; every handler reads and writes its controls and its IdColegiado,
    ''' FormId and dTableLiquidaciones properties through this reference.
    ''' </summary>
    Private m_oForm As FormCobro
    ''' <summary>
    ''' Holds the menu groups in the order they are added: 0 summaries, 1 charges, 2 domiciliations
    ''' (that last one only in domiciliation mode). Group 1 is addressed by position through
    ''' iItemsMenuCobros.
    ''' </summary>
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Receives the localized Tipos_Canales_Operaciones table from CargarTipos; it supplies the
    ''' display and value members of the channel combo in the summaries grid.
    ''' </summary>
    Private m_dsetTipos As DataSet
    ''' <summary>
    ''' Channel accounts from CargarTipos; the lines grid combo shows its Cuenta column and stores
    ''' its CodigoCuenta column.
    ''' </summary>
    Private m_dTableCanales As DataTable

    ''' <summary>
    ''' Last dataset returned by the summary services. Depending on the call it carries
    ''' Resumenes_Generados, Nombre_Entidad, Cobros_Resumen, Factura_Resumen or PodemosCobrar, and
    ''' later steps read those tables by name.
    ''' </summary>
    Private m_dSetResumenes As DataSet
    ''' <summary>
    ''' Result of BuscarDomiciliaciones; its Resumenes_Cuentas table backs the domiciliations grid
    ''' and is scanned for ticked rows before the report or the CSB file is built.
    ''' </summary>
    Private m_dSetDomiciliaciones As DataSet
    ''' <summary>
    ''' Values of column 1 (Id_Entidad_Colegiado) already copied into m_dTableResumenesLocal, so a
    ''' repeated search does not add the same row twice.
    ''' </summary>
    Private m_ArrayEntidadesEnCobro As ArrayList
    ''' <summary>
    ''' Table handed in by the form; when it is not Nothing the constructor turns on domiciliation
    ''' mode, and Refrescar loads its rows as the candidate summaries.
    ''' </summary>
    Private m_dTableLiquidaciones As DataTable
    ''' <summary>
    ''' Ticked domiciliations, rebuilt from scratch by CreaTablaDomiciliaciones each time a
    ''' selection is checked, and then fed to the report or to CSB generation.
    ''' </summary>
    Private m_dTableDom As DataTable
    Private m_WXPContextMenuGroup As WinPanel
    'Tabla local donde se almacenarán los resúmenes de varios colegiados
    Private m_dTableResumenesLocal As DataTable
    ''' <summary>
    ''' Ticked subset of m_dTableResumenesLocal, rebuilt by CompruebaResumenesLiqSeleccionados. This
    ''' is what gets totalled, charged, printed and checked for documents.
    ''' </summary>
    Private m_dTableResumenes As DataTable
    ''' <summary>
    ''' Charge lines bound to GridLineasCobro. Before a charge it is an empty table from
    ''' CreaTablaLineasCobro; afterwards it is a copy of the server's Cobros_Resumen table.
    ''' </summary>
    Private m_dTableLineasCobro As DataTable

    Private m_iIdcobro As Integer
    Private m_iIdResumen As Integer
    Private m_iIdColegiado As Integer
    Private m_sNombreColegiado As String
    ''' <summary>
    ''' Set only in the constructor. It removes the New charge item, adds the domiciliation menu
    ''' group and makes the summary checkboxes behave as a single choice.
    ''' </summary>
    Private m_bModoDomiciliacion As Boolean

    ''' <summary>
    ''' Running amounts behind the total, advances, charged and pending text boxes; pending is
    ''' always recomputed as summaries minus advances minus charged.
    ''' </summary>
    Private m_dImporteResumenes As Double
    Private m_dImporteResumenesAnticipos As Double
    Private m_dImportePendiente As Double
    Private m_dImporteCobro As Double

    ''' <summary>
    ''' True once the shown summary has charge lines on the server or a charge has just been posted;
    ''' it locks line editing and picks the error text and form id.
    ''' </summary>
    Private m_bCobroExistente As Boolean
    ''' <summary>
    ''' Gate for gridLineasCobro_PrepareViewStyleInfo. It is cleared while grids are being emptied
    ''' or checkboxes rewritten, so repaint events do not recompute totals half-way through.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' When True, only ticked rows of the local table become m_dTableResumenes; when False, every
    ''' local row is taken.
    ''' </summary>
    Private m_bMultipleSeleccion As Boolean

    ''' <summary>
    ''' Menu items kept as fields so their Enabled state can be switched. WinMenuNuevoCobro is not
    ''' created in domiciliation mode, so each use here checks that flag first.
    ''' </summary>
    Private WithEvents WinMenuNuevoCobro As WinXPContextMenuItem
    Private WithEvents WinMenuBuscarResumenes As WinXPContextMenuItem
    Private WithEvents WinMenuCobrar As WinXPContextMenuItem

    ''' <summary>
    ''' Table and column names expected in the server datasets; a rename on the server side must be
    ''' mirrored here.
    ''' </summary>
    Const NOMBRE_ENTIDAD = "Nombre_Entidad"
    Const COLUMNA_ESTATUS_PAGOS = "Id_Estatus_Pagos"

    Const TIPOS_CANAL As String = "Tipos_Canales_Operaciones"
    Const ID_CANAL As String = "Id_Canal"
    Const NOMBRE As String = "Nombre"
    ''' <summary>
    ''' Display formats: thousands separators with two decimals for amounts, and short
    ''' day-month-year for the domiciliation dates.
    ''' </summary>
    Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    Const FORMATO_GRID_CELDA_DATE As String = "dd-MM-yy"
    Private Const CODIGOCUENTA As String = "CodigoCuenta"
    Private Const CUENTA As String = "Cuenta"

    ''' <summary>
    ''' Resource keys passed to ResourcesPool.GetString, not the message texts themselves.
    ''' </summary>
    Private m_MESSAGE_COBRO_ERROR As String = "TextMensajeCobroError"
    Private m_MESSAGE_COLEGIADO_MOROSO As String = "TextMensajeColegiadoMoroso"
    Private Const m_MESSAGE_VERASIENTOS_ERROR As String = "TextVerAsientosError"
    Private Const m_MESSAGE_IMPRIMIRLIQUIDACION_ERROR As String = "TextImprimirLiquidacionError"
    Private Const m_MESSAGE_IMPRIMIRFACTURA_ERROR As String = "TextImprimirFacturaError"
    ' Cambios el valor de las columnas del grid si se modifica el grid
    ' Columnas del Grid de Liquidaciones
    Private Enum iColumnsResumenes
        ''' <summary>
        ''' Data column positions of the summary tables, in the same order as
        ''' CreaTablaResumenesLocal plus the appended selection column at 9. Grid columns sit one to
        ''' the right because column 0 is the row header, so the checkbox is grid column 10.
        ''' </summary>
        id_Resumen = 0
        Id_Entidad_Colegiado = 1
        Resumen_Num = 2
        Id_colegiado = 3
        Nombre = 4
        Importe = 5
        Fecha = 6
        Estatus_Resumen = 7
        id_canal = 8
        seleccion = 9
    End Enum

    Private Enum iColumnsResumenesWidth
        ''' <summary>
        ''' Widths passed to SetColWidth for the summaries grid, keyed by column meaning rather than
        ''' position.
        ''' </summary>
        Resumen_Num = 80
        Nombre = 180
        importe = 80
        Iva = 60
        Descripcion = 180
        Fecha = 80
        Anticipos = 50
        Estatus_Resumen = 20
        Seleccion = 20
        canal = 100
    End Enum

    Private Enum iColumnsLineasCobro
        ''' <summary>
        ''' Positions in the charge lines table; the order matches CreaTablaLineasCobro, with Canal
        ''' (3) being the Cuenta column.
        ''' </summary>
        id_cobro = 0
        id_cobro_pago_Linea = 2
        id_resumen = 1
        Canal = 3
        Fecha = 4
        importe = 5
    End Enum

    ' Columnas del Grid de Liquidaciones
    Private Enum iColumnsLineasCobroWidth
        ''' <summary>
        ''' Widths for the lines grid. RellenarGridLineasCobro applies them by grid index, so the
        ''' Canal width lands on the Cuenta column.
        ''' </summary>
        Canal = 180
        Fecha = 80
        importe = 80
    End Enum

    ' Columnas del Grid de Liquidaciones
    Private Enum iColumnsDom
        ''' <summary>
        ''' Positions in the Resumenes_Cuentas table returned for domiciliations, with the checkbox
        ''' column appended by AñadirColumnaSeleccion expected at index 21.
        ''' </summary>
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
        Documento = 19
        Num_factura = 20
        Seleccion = 21
    End Enum

    ' Columnas del Grid de Liquidaciones
    Private Enum iColumnsDomWidth
        ''' <summary>
        ''' Widths for the domiciliations grid; Canal is given zero width, which collapses that
        ''' column.
        ''' </summary>
        id_Colegiado = 35
        Resumen_Num = 70
        Nombre = 175
        Canal = 0
        Fecha = 60
        importe = 70
        Estatus_Resumen = 20
        Csb = 30
        CuentaPago = 80
        Documento = 82
        Factura = 70
        Seleccion = 20
    End Enum

    Private Enum iItemsMenuResumenes
        NuevoCobro = 0
        BuscarResumenes = 1
        Cobrar = 2
    End Enum

    Private Enum iItemsMenuCobros
        ''' <summary>
        ''' Item positions inside menu group 1, in the order InitWinXPContextMenu adds them: 0 view
        ''' entry, 1 print summaries, 2 discount invoice, 3 edit channel, 4 cancel charge. The
        ''' Colegiado members are the ones used to enable items.
        ''' </summary>
        VerAsiento = 0
        ImprimirResumen = 1
        ImprimirFactura = 2
        EditarCuentaCobroColegiado = 3
        EditarCuentaCobroEncargante = 2
        BorrarCobroEncargante = 3
        BorrarCobroColegiado = 4

    End Enum

    Private Enum iItemsMenuAnticipos
        Anticipos = 0
    End Enum
    ''' <summary>
    ''' Raised with a print preview form; whoever handles it shows the form, and the printer
    ''' settings are copied back only after the handler returns.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Copies the member, name, summary id and liquidaciones table from the form. It must decide
    ''' the mode before building the menus, because the menu layout depends on it.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormCobro)
        Try

            m_oForm = frmForm
            m_WinXPcontextMenu = New WinXPContextMenuGroup
            m_iIdColegiado = frmForm.IdColegiado
            m_sNombreColegiado = frmForm.NombreColegiado

            m_iIdResumen = frmForm.idResumen

            m_dTableLiquidaciones = frmForm.dTableLiquidaciones
            ' And binds tighter than Or. The mode is on when a liquidaciones table was passed, or
            ' when member -1, empty name and summary -1 all hold; member 15 with no table leaves
            ' it off.
            If Not m_dTableLiquidaciones Is Nothing Or m_iIdColegiado = -1 And m_sNombreColegiado = "" And m_iIdResumen = -1 Then
                m_bModoDomiciliacion = True
            End If

            ' Rebuilds the menu group created just above, now that m_bModoDomiciliacion is known.
            InitWinXPContextMenu()
            EstableceFormId()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    Public ReadOnly Property WinContextMenu() As WinPanel
        Get
            Return (m_WinXPcontextMenu)
        End Get
    End Property


    ''' <summary>
    ''' Builds the three menu groups and wires each item to its handler. Only the summaries group
    ''' items are stored in fields; the others are reached later by group and position.
    ''' </summary>
    Private Sub InitWinXPContextMenu()
        Dim menu As WinXPContextMenu
        Try

            m_WinXPcontextMenu = New WinXPContextMenuGroup

            menu = New WinXPContextMenu
            menu.ResourceKeyForText = "TextResumenes"
            ' New charge is left out in domiciliation mode, so in that mode the summaries group
            ' holds only search and charge.
            If Not m_bModoDomiciliacion Then
                WinMenuNuevoCobro = menu.AddMenuItem("TextMenuNuevoCobroPago", AddressOf MenuNuevoCobro)
            End If

            WinMenuBuscarResumenes = menu.AddMenuItem("TextMenuBuscarResumenEntidad", AddressOf MenuBuscarResumenesEntidadPendientes)
            WinMenuCobrar = menu.AddMenuItem("TextMenuConfirmarCobrar", AddressOf MenuCobrar)
            m_WinXPcontextMenu.AddContextMenu(menu)

            ' Menu Cobros
            menu = New WinXPContextMenu
            menu.ResourceKeyForText = "TextMenuGestionEconomicaCobro"
            menu.AddMenuItem("TextMenuVerAsientoCobro", AddressOf MenuVerAsientoCobro)
            menu.AddMenuItem("TextMenuGestionEconomicaImprimirLiquidacionesCobro", AddressOf ImprimirResumenes)
            menu.AddMenuItem("TextMenuGestionEconomicaFacturaDescuentos", AddressOf ResumenesFacturaDescuentos)
            menu.AddMenuItem("TextEditarGuardarCanalCobro", AddressOf EditarCanalCobroLineaCobroPago)
            menu.AddMenuItem("TextAnularCobro", AddressOf AnularCobro)
            m_WinXPcontextMenu.AddContextMenu(menu)

            ' The domiciliation group exists only in this mode and would be group index 2.
            If m_bModoDomiciliacion Then
                menu = New WinXPContextMenu
                menu.ResourceKeyForText = "TextDomiciliaciones"
                menu.AddMenuItem("TextMenuGestionEconomicaBuscarDomiciliaciones", AddressOf MenubuscarDomiciliaciones)
                menu.AddMenuItem("TextMenuGestionEconomicaInformeDomiciliaciones", AddressOf MenuInformeDomiciliaciones)
                menu.AddMenuItem("TextMenuGestionEconomicaCSBGenerar", AddressOf MenuGenerarCsb)
                m_WinXPcontextMenu.AddContextMenu(menu)

            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the screen when the form loads. The entity list and the local summaries table
    ''' must exist before Refrescar, which may reset or append to them.
    ''' </summary>
    Friend Sub FormCobro_Load()
        Try

            If Not m_bModoDomiciliacion Then
                m_oForm.groupboxDomiciliaciones.Visible = False
            End If
            ' Both domiciliation filter dates default to today, so a search without changes covers
            ' a single day.
            m_oForm.dtFechaInicial.Value = Now
            m_oForm.dtFechaFinal.Value = Now
            m_ArrayEntidadesEnCobro = New ArrayList

            ' Loads the channel lookups first, because both grid fillers in Refrescar bind combo
            ' columns to them.
            CargarTipos()

            CreaTablaResumenesLocal()

            Refrescar()

            ' Repaint-driven totalling is enabled only after the first load, so initial binding
            ' does not trigger HabilitarCobro early.
            m_bLanzarEvento = True

            EstableceFormId()
            EstableceTituloSolapa()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Full search pipeline: query, show name, warn on overdue status, merge into the local table
    ''' and grid, then total. Each step reads what the previous one left in m_dSetResumenes or the
    ''' tables.
    ''' </summary>
    Private Sub BuscarYMostrarResumenesEntidadPendientes()
        Try

            ' In domiciliation mode a finished charge is cleared and editing reopened before a new
            ' search, and the old domiciliation results are dropped.
            If m_bModoDomiciliacion Then
                If m_bCobroExistente Then
                    ResetForm()
                    ModoEdicion()
                End If
                ResetDomiciliacionesRealizadas()
            End If
            ' The trimmed entity box text decides the query: a number is taken as a member id, and
            ' other text falls to the general or reset branch.
            BuscarResumenesEntidadPendientes(m_oForm.textboxEntidad.Text.Trim())
            MostrarNombreEntidad()
            AvisarMorosidad()
            MostrarResumenesPendientesEntidad()
            OperacionesTotalizado()
            ' Writes the resolved member id back to the form, so EstableceFormId and
            ' EstableceTituloSolapa can show it.
            m_oForm.IdColegiado = m_iIdColegiado

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Menu and Enter-key entry point for searching. Errors end here as message boxes instead of
    ''' being rethrown.
    ''' </summary>
    Private Sub MenuBuscarResumenesEntidadPendientes(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' Outside domiciliation mode, lines typed for the previous selection are discarded
            ' before the search.
            If Not m_bModoDomiciliacion Then
                ResetGridLineasCobro()
            End If
            BuscarYMostrarResumenesEntidadPendientes()
            EstableceTituloSolapa()
            EstableceFormId()

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Posts the charge. The line dates are checked against a configured minimum and then against
    ''' the invoice date; the ticked summaries are rebuilt and sent with the lines, and on
    ''' acceptance the server's result is shown read-only.
    ''' </summary>
    Private Sub MenuCobrar(ByVal sender As Object, ByVal e As EventArgs)
        Dim oCobrosPagos As CobrosPagos
        Try
            oCobrosPagos = New CobrosPagos
            Dim sFechaMaximaCobroCX As String
            Dim sFechaMinimaCobro As String

            ' Missing or non-date config values fall back to fixed defaults, so the checks always
            ' have a comparable date.
            sFechaMinimaCobro = ConfigurationSettings.AppSettings("FechaMinimaCobro")
            sFechaMaximaCobroCX = ConfigurationSettings.AppSettings("FechaMaximaCobroCX")
            If Not IsDate(sFechaMinimaCobro) Then sFechaMinimaCobro = "1/1/1900"
            If Not IsDate(sFechaMaximaCobroCX) Then sFechaMaximaCobroCX = "1/1/2008"

            ' The string is converted to the DateTime parameter on the call; any non-deleted line
            ' dated before the minimum stops the charge.
            If CompruebaFechaCobroPosterior(sFechaMinimaCobro) Then
                ' Second check: no line may be dated before the chosen invoice date.
                If CompruebaFechaCobroPosterior(m_oForm.dtPickerFechaFactura.Value.ToShortDateString) Then
                    ' Refreshes m_dTableResumenes from the checkboxes so the server receives
                    ' exactly what is ticked now.
                    CompruebaResumenesSeleccionados()
                    CobrarResumen()
                    ' The server answers with a PodemosCobrar flag in the first row; False means
                    ' it refused, and the TextMessageFechaAnteriorUltimaFactura message is shown.
                    If CBool(m_dSetResumenes.Tables("PodemosCobrar").Rows(0)("PodemosCobrar")) = True Then
                        m_bCobroExistente = True
                        ' Rebinds the summaries grid to the generated summaries without the
                        ' checkbox column, since the charge can no longer be changed.
                        RellenarGridResumenes(m_dSetResumenes.Tables("Resumenes_Generados"))
                        ' A copy is taken so later edits of channel lines do not alter the server
                        ' dataset held in m_dSetResumenes.
                        m_dTableLineasCobro = m_dSetResumenes.Tables("Cobros_Resumen").Copy
                        RellenarGridLineasCobro(m_dTableLineasCobro)
                        If m_bModoDomiciliacion Then
                        End If
                        ModoConsulta()

                        EstableceFormId()
                        m_oForm.Refresh()
                        ' After a successful charge, offers to stamp, withdraw or prepare the
                        ' documents whose amounts are now settled.
                        MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar()

                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFechaAnteriorUltimaFactura"))
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageMenuFechaCobroPosteriorFechaFactura"))
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMsgFechaCobroAnterior") & " " & sFechaMinimaCobro)
            End If

        Catch excepcionNegocio As Generic.ServiceComponents.BusinessException
            ' Business rule failures get a fixed text in domiciliation mode; otherwise the
            ' server's message is shown as detail.
            If m_bModoDomiciliacion Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCobrarResumenDomiciliadoError"))
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_COBRO_ERROR), excepcionNegocio.Message)
            End If

        Catch excp As Generic.Log.LogSavedException
            ' The wording depends on whether a charge already exists: before posting, the
            ' charge-error text; afterwards, the default error.
            If Not m_bCobroExistente Then
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_COBRO_ERROR), excp.Message)
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
            End If
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            If Not m_bCobroExistente Then
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_COBRO_ERROR))
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End If

        Finally
            oCobrosPagos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the accounting entries of the current summaries-grid row in a modal FormAsientos.
    ''' </summary>
    Private Sub MenuVerAsientoCobro(ByVal sender As Object, ByVal e As EventArgs)
        Dim dSetAsientos As DataSet
        Dim oFormAsientos As FormAsientos
        Dim oResumens As ResumenesEconomicos

        Try
            oResumens = New ResumenesEconomicos

            If Not IsNothing(m_dTableResumenes) AndAlso m_dTableResumenes.Rows.Count > 0 Then

                ' Row -1 (no cell) or 0 (header) cannot give an id, so the current cell is moved
                ' to row 1, column 0 without activating it.
                If _
                    m_oForm.GridResumenes.CurrentCell.RowIndex = -1 _
                    Or m_oForm.GridResumenes.CurrentCell.RowIndex = 0 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                ' Grid column 1 is data column 0, Id_Resumen; its text is converted to Integer and
                ' sent to the service.
                dSetAsientos =
                    oResumens.dsetGetResumenAsientos(
                        CInt(m_oForm.GridResumenes.Item(
                            m_oForm.GridResumenes.CurrentCell.RowIndex,
                            1).Text))

                oFormAsientos = New FormAsientos(dSetAsientos)
                oFormAsientos.ShowDialog()
                oFormAsientos.Dispose()
            End If

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oResumens = Nothing
            dSetAsientos = Nothing
            oFormAsientos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts a fresh charge: clears every table and total, reopens editing if the form is
    ''' read-only, and puts the cursor in the entity box.
    ''' </summary>
    Private Sub MenuNuevoCobro(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ResetForm()
            ' ModoEdicion is needed only when coming back from a posted charge; in edit mode the
            ' controls are already open.
            If m_oForm.DisplayMode = DisplayModes.View Then
                ModoEdicion()
            End If
            EstableceTituloSolapa()
            EstableceFormId()

            m_oForm.textboxEntidad.Focus()

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a current-cell change in the summaries grid. Only a move onto the checkbox column
    ''' triggers a re-selection and new totals.
    ''' </summary>
    Friend Sub GridResumenes_CurrentCellChanged()
        Dim dCurrentCell As GridCurrentCell
        Dim bLiquidacionSeleccionada As Boolean
        Try

            dCurrentCell = m_oForm.GridResumenes.CurrentCell

            ' The checkbox is data column 9, so it is grid column 10 once the row header is
            ' counted.
            If dCurrentCell.ColIndex = iColumnsResumenes.seleccion + 1 Then
                bLiquidacionSeleccionada = True
            End If
            If bLiquidacionSeleccionada Then
                ' In domiciliation mode, other ticked rows are cleared first, so at most one
                ' summary is charged.
                If m_bModoDomiciliacion Then
                    CompruebaUnSoloResumenSeleccion(dCurrentCell.RowIndex)
                End If
                CompruebaResumenesSeleccionados()
                TotalizarImportesResumenes()
            End If
            ' Runs on every cell change, so the lines grid opens or locks as soon as the total
            ' changes between zero and non-zero.
            HabilitarGroupLineasCobro()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Leaving the lines grid re-evaluates whether the charge menu can be enabled.
    ''' </summary>
    Friend Sub GridLineasCobro_LostFocus()
        Try

            HabilitarCobro()


        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fires while grid cells are painted. Totals and the charge menu are refreshed on each repaint
    ''' unless suppressed by m_bLanzarEvento or the form is read-only.
    ''' </summary>
    Friend Sub gridLineasCobro_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
        Dim dCurrentCell As GridCurrentCell
        Try
            ' Both conditions matter: the flag stops recursion during bulk grid changes, and view
            ' mode keeps posted figures from being recomputed.
            If m_bLanzarEvento And Not (m_oForm.DisplayMode = DisplayModes.View) Then
                dCurrentCell = m_oForm.GridLineasCobro.CurrentCell
                TotalizarImportesLineasCobro()
                HabilitarCobro()

            End If
        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills defaults into a new line row so it can be committed. Grid columns 1 to 3 (the id
    ''' columns) get -1, column 5 (Fecha) gets today and column 6 (Importe) gets the pending amount.
    ''' </summary>
    Friend Sub GridLineasCobro_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try

            ' -1 is the placeholder for ids the server has not assigned yet; the id columns are
            ' strings, so the text fits.
            If m_oForm.GridLineasCobro.Item(e.RowIndex, 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, 1).Text = "-1"
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, 2).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, 2).Text = "-1"
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, 3).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, 3).Text = "-1"
            End If

            ' A new line is dated today unless the user typed a date; MenuCobrar later checks it
            ' against the minimum and invoice dates.
            If m_oForm.GridLineasCobro.Item(e.RowIndex, 5).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, 5).Text = Now.ToShortDateString
            End If

            ' Pre-filling the pending amount makes a single new line settle the balance; with
            ' total 200 and lines of 120, the new line starts at 80.
            If m_oForm.GridLineasCobro.Item(e.RowIndex, 6).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, 6).Text = m_oForm.textboxPendiente.Text
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the entity box runs the search with multiple selection on, so later charges use
    ''' only the ticked rows.
    ''' </summary>
    Friend Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
                m_bMultipleSeleccion = True
                MenuBuscarResumenesEntidadPendientes(sender, e)
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Builds one printable document with the discount invoices of the ticked summaries and shows
    ''' its preview. Summaries without an invoice row are skipped.
    ''' </summary>
    Private Sub ResumenesFacturaDescuentos(ByVal sender As Object, ByVal e As EventArgs)
        Dim arrayResumenesEconomicos As ArrayList
        Dim i As Integer
        Dim dSetDatosImpresionFactura As DataSet
        Dim oContenidoInforme As ContenidoInformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim oInforme As InformesImpresion
        Dim oResumens As ResumenesEconomicos

        Try

            arrayResumenesEconomicos = New ArrayList

            ' Only works on generated summaries; without a search or charge result the menu item
            ' does nothing.
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables("Resumenes_Generados").Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                ' Rebuilds m_dTableResumenes from the checkboxes before printing, so unticked rows
                ' are left out.
                CompruebaResumenesLiqSeleccionados()
                If m_dTableResumenes.Rows.Count > 0 Then
                    For i = 0 To m_dTableResumenes.Rows.Count - 1
                        oResumens = New ResumenesEconomicos
                        ' Each summary is fetched separately with the delegation, language and
                        ' user, and each result becomes one part of the combined report.
                        dSetDatosImpresionFactura = oResumens.dSetGetResumenFacturaImpresionInfo(CInt(m_dTableResumenes.Rows(i).Item("Id_Resumen")), EstadoDeUsuario.CodigoDelegacion, ResourcesPool.ActualLanguage, EstadoDeUsuario.UsuarioConectado)
                        ' A summary with no Facturas row adds nothing; if none have one,
                        ' TextNoHayFacturas is shown instead of a preview.
                        If dSetDatosImpresionFactura.Tables("Facturas").Rows.Count > 0 Then
                            dSetDatosImpresionFactura.DataSetName = ("FACTURA DE DESCUENTOS")
                            oContenidoInforme = New ContenidoInformesImpresion(dSetDatosImpresionFactura)
                            arrayResumenesEconomicos.Add(oContenidoInforme)
                        End If
                    Next
                    If arrayResumenesEconomicos.Count > 0 Then
                        oInforme = New InformesImpresion(arrayResumenesEconomicos)

                        'create  print dialog
                        oFormPrintPreview = New FormPrintPreviewEvlaRex(oInforme.PrinterSettings, True, True, True, True)
                        oFormPrintPreview.Document = oInforme
                        ' The preview is handed to whoever handles FormShow; this class does not
                        ' display it itself.
                        RaiseEvent FormShow(oFormPrintPreview, True)
                        ' Restores the printer settings saved by the preview once the handler has
                        ' returned.
                        oInforme.PrinterSettings = oFormPrintPreview.OldPrinterSettings
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayFacturas"))
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))
                End If

            End If

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_IMPRIMIRFACTURA_ERROR), excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_IMPRIMIRFACTURA_ERROR))

        Finally

            oResumens = Nothing
            arrayResumenesEconomicos = Nothing
            oContenidoInforme = Nothing
            oInforme = Nothing
            oFormPrintPreview = Nothing
            dSetDatosImpresionFactura = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Prints the summaries in m_dTableResumenes as one combined report. Unlike the invoice
    ''' printing it does not rebuild the selection, so it uses the rows from the last selection
    ''' check.
    ''' </summary>
    Private Sub ImprimirResumenes(ByVal sender As Object, ByVal e As EventArgs)
        Dim arrayResumenesEconomicos As ArrayList
        Dim i As Integer
        Dim dSetDatosImpresion As DataSet
        Dim oContenidoInforme As ContenidoInformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim oInforme As InformesImpresion
        Dim oResumenes As ResumenesEconomicos

        Try

            arrayResumenesEconomicos = New ArrayList

            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables("Resumenes_Generados").Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' An empty selection shows TextNoHayLiquidacionesSeleccionadas and prints nothing.
                If m_dTableResumenes.Rows.Count > 0 Then

                    ' The wait cursor covers one service call per summary; each error path sets it
                    ' back before rethrowing.
                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()
                    For i = 0 To m_dTableResumenes.Rows.Count - 1
                        oResumenes = New ResumenesEconomicos
                        dSetDatosImpresion = oResumenes.dSetGetResumenImpresionInfo(CInt(m_dTableResumenes.Rows(i).Item("Id_Resumen")), EstadoDeUsuario.CodigoDelegacion, ResourcesPool.ActualLanguage)

                        dSetDatosImpresion.DataSetName = ("LIQUIDACION DE HONORARIOS")
                        oContenidoInforme = New ContenidoInformesImpresion(dSetDatosImpresion)
                        arrayResumenesEconomicos.Add(oContenidoInforme)
                    Next


                    oInforme = New InformesImpresion(arrayResumenesEconomicos)

                    'create  print dialog
                    oFormPrintPreview = New FormPrintPreviewEvlaRex(oInforme.PrinterSettings, True, True, True, True)
                    oFormPrintPreview.Document = oInforme
                    RaiseEvent FormShow(oFormPrintPreview, True)
                    oInforme.PrinterSettings = oFormPrintPreview.OldPrinterSettings

                    m_oForm.Cursor = Cursors.Default
                    m_oForm.Refresh()

                Else

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))

                End If

            End If

        Catch excp As Generic.Log.LogSavedException
            ' Errors are rethrown to the caller after the cursor is restored; other menu handlers
            ' show a message instead.
            m_oForm.Cursor = Cursors.Default
            Throw excp
        Catch excp As Exception
            m_oForm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally

            oResumenes = Nothing
            arrayResumenesEconomicos = Nothing
            oContenidoInforme = Nothing
            oInforme = Nothing
            oFormPrintPreview = Nothing
            dSetDatosImpresion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry for CSB generation; GenerarCSB reports its own errors.
    ''' </summary>
    Private Sub MenuGenerarCsb(ByVal sender As Object, ByVal e As EventArgs)

        Try

            GenerarCSB()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Searches domiciliations with the summary-number filter box and the two filter dates.
    ''' </summary>
    Private Sub MenubuscarDomiciliaciones(ByVal sender As Object, ByVal e As EventArgs)
        Try

            BuscarDomiciliaciones(m_oForm.textboxLiq.Text.Trim, m_oForm.dtFechaInicial.Value, m_oForm.dtFechaFinal.Value)

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Function ComprobarDatosObligatorios() As Boolean
        Try

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub MenubuscarCsbPendientes(ByVal sender As Object, ByVal e As EventArgs)
        Try

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Prints the ticked domiciliations that pass the CSB filter, together with the delegation
    ''' header data, as one report.
    ''' </summary>
    Private Sub MenuInformeDomiciliaciones(ByVal sender As Object, ByVal e As EventArgs)
        Dim arrayDomiciliaciones As ArrayList
        Dim dSetDomicilicaiones As DataSet
        Dim oContenidoInforme As ContenidoInformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim oInforme As InformesImpresion
        Dim oResumens As ResumenesEconomicos

        Try

            ' Rebuilds m_dTableDom from the ticked rows; nothing is printed when none qualify.
            CompruebaCsbDomiciliacionesSeleccionadas()
            If Not IsNothing(m_dTableDom) AndAlso m_dTableDom.Rows.Count > 0 Then

                arrayDomiciliaciones = New ArrayList

                oResumens = New ResumenesEconomicos
                dSetDomicilicaiones = New DataSet
                dSetDomicilicaiones = oResumens.dSetGetInfoEncabezadoInforme(EstadoDeUsuario.CodigoDelegacion)
                ' A DataTable can belong to only one DataSet, so a copy is added and m_dTableDom
                ' stays usable for CSB generation.
                dSetDomicilicaiones.Tables.Add(m_dTableDom.Copy)

                dSetDomicilicaiones.DataSetName = ("DOMICILIACIONES")
                oContenidoInforme = New ContenidoInformesImpresion(dSetDomicilicaiones)
                arrayDomiciliaciones.Add(oContenidoInforme)

                oInforme = New InformesImpresion(arrayDomiciliaciones)
                'create  print dialog
                oFormPrintPreview = New FormPrintPreviewEvlaRex(oInforme.PrinterSettings, True, True, True, True)
                oFormPrintPreview.Document = oInforme
                RaiseEvent FormShow(oFormPrintPreview, True)
                oInforme.PrinterSettings = oFormPrintPreview.OldPrinterSettings

            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally

            oResumens = Nothing
            arrayDomiciliaciones = Nothing
            oContenidoInforme = Nothing
            oInforme = Nothing
            oFormPrintPreview = Nothing
            dSetDomicilicaiones = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Retira el documento en Postal
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <remarks></remarks>
    Private Sub RetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oServicioDocumento As Documento

        Try
            oServicioDocumento = New Documento
            ' Records the Retirado state for the document in the given file, with the connected
            ' user as the extra argument.
            oServicioDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado, New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch excp As LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            oServicioDocumento = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Sella el documento, día efectivo de cobro. También sella las Acta de reducción
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <remarks></remarks>
    Private Sub SellarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oServicioDocumento As Documento

        Try
            oServicioDocumento = New Documento
            ' Records the Sellado state for the document, stamped by the connected user.
            oServicioDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Sellado, New Object() {EstadoDeUsuario.UsuarioConectado})


        Catch excp As LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            oServicioDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Prepara para retirar el documento en la fecha previsita en postal
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <remarks></remarks>
    Private Sub PrepararParaRetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oServicioDocumento As Documento

        Try
            oServicioDocumento = New Documento
            ' Records the PreparadoParaRetirar state; this is the only action offered when the
            ' delegation matches the configured digital one.
            oServicioDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar, New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch excp As LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            oServicioDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the form identifier. Summary 57 gives "Cobro 57"; with no summary, member 12 and no
    ''' charge it gives "Cobro Col. 12", after the charge "Cobrado Col. 12". A liquidaciones table
    ''' on the form overrides all of these.
    ''' </summary>
    Private Sub EstableceFormId()
        Try

            ' Zero or negative summary ids count as no summary, so the member-based names are
            ' used.
            If m_iIdResumen <= 0 Then
                If Not m_bCobroExistente Then
                    If m_oForm.IdColegiado > 0 Then
                        m_oForm.FormId = "Cobro Col. " & m_oForm.IdColegiado
                    Else
                        m_oForm.FormId = "Cobro Col. "
                    End If
                Else
                    ' A posted charge with no member leaves the previous identifier unchanged.
                    If m_oForm.IdColegiado > 0 Then
                        m_oForm.FormId = "Cobrado Col. " & m_oForm.IdColegiado
                    End If
                End If
            Else
                m_oForm.FormId = "Cobro " & m_iIdResumen
            End If
            ' Reads the form's own property, which ResetForm does not clear, so this override
            ' still applies after a reset.
            If Not m_oForm.dTableLiquidaciones Is Nothing Then
                m_oForm.FormId = "Cobro Domiciliaciones"
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the charges of the summary held in m_iIdResumen and marks the screen as charged when
    ''' any Cobros_Resumen row comes back.
    ''' </summary>
    Private Sub DameCobrosResumen(ByVal iIdResumen As Integer)
        Try
            Dim oCobros As New CobrosPagos

            ' The returned dataset replaces m_dSetResumenes; Refrescar then reads Cobros_Resumen,
            ' Resumenes_Generados and Factura_Resumen from it.
            m_dSetResumenes = oCobros.dSetGetCobroPagosResumen(m_iIdResumen)
            If m_dSetResumenes.Tables("Cobros_Resumen").Rows.Count > 0 Then
                m_bCobroExistente = True
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' True when every remaining line date is on or after the given date; it stops at the first
    ''' earlier one. An empty lines table returns True.
    ''' </summary>
    Private Function CompruebaFechaCobroPosterior(ByVal dtFechaCobroMinima As DateTime) As Boolean
        Dim i As Integer

        Try

            CompruebaFechaCobroPosterior = True
            For i = 0 To m_dTableLineasCobro.Rows.Count - 1
                ' Deleted rows are skipped because reading the current value of a deleted DataRow
                ' throws.
                If Not m_dTableLineasCobro.Rows(i).RowState = DataRowState.Deleted Then
                    If m_dTableLineasCobro.Rows(i).Item("Fecha") < dtFechaCobroMinima Then
                        CompruebaFechaCobroPosterior = False
                        Exit For
                    End If
                End If
            Next

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Line editing is opened only before a charge and when the total is a non-zero number; a total
    ''' of 0 keeps the lines read-only.
    ''' </summary>
    Private Sub HabilitarGroupLineasCobro()
        Try

            If Not m_bCobroExistente _
                AndAlso IsNumeric(m_oForm.textBoxImporteTotal.Text) _
                AndAlso m_oForm.textBoxImporteTotal.Text <> 0 Then
                m_oForm.GridLineasCobro.EnableAddNew = True
                m_oForm.GridLineasCobro.EnableRemove = True
                m_oForm.GridLineasCobro.EnableEdit = True
                m_oForm.GridLineasCobro.Enabled = True
            Else
                m_oForm.GridLineasCobro.EnableAddNew = False
                m_oForm.GridLineasCobro.EnableRemove = False
                m_oForm.GridLineasCobro.EnableEdit = False
                ' Enabled stays True in both branches; only the add, remove and edit flags change,
                ' so posted lines remain visible.
                m_oForm.GridLineasCobro.Enabled = True
            End If
            m_oForm.GridLineasCobro.Refresh()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enables the charge menu only when the lines exactly cover what is owed and there is
    ''' something to charge.
    ''' </summary>
    Private Sub HabilitarCobro()
        Try

            If Utilities.Round(m_oForm.textboxPendiente.DecimalNumber, 2) = Utilities.Round(0.0, 2) _
                AndAlso m_oForm.textBoxImporteTotal.DecimalNumber <> 0 Then
                WinMenuCobrar.Enabled = True
            Else
                WinMenuCobrar.Enabled = False
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the screen to an empty new charge: clears texts, amounts, grids, ids and the
    ''' accumulated candidate summaries. It needs m_ArrayEntidadesEnCobro and m_dTableResumenesLocal
    ''' to exist already.
    ''' </summary>
    Private Sub ResetForm()
        Try

            If Not m_bModoDomiciliacion Then
                m_oForm.labelEntidad.Visible = True
                m_oForm.textboxEntidad.Visible = True
                m_oForm.labelNombre.Visible = True
                m_oForm.textboxNombre.Visible = True
            End If
            m_oForm.textboxEntidad.Text = ""
            m_oForm.textboxNombre.Text = ""
            m_oForm.TextBoxImporteCobro.DecimalNumber = 0
            m_oForm.textBoxImporteTotal.DecimalNumber = 0
            m_oForm.textboxPendiente.DecimalNumber = 0
            m_oForm.textboxImporteAnticipos.DecimalNumber = 0
            m_dImporteCobro = 0
            m_dImportePendiente = 0
            m_dImporteResumenes = 0
            m_dImporteResumenesAnticipos = 0

            ' Totalling on repaint is switched off while the grids are emptied, so no
            ' recomputation runs on half-cleared data.
            m_bLanzarEvento = False
            ResetGridResumen()
            ResetGridLineasCobro()
            m_bLanzarEvento = True
            m_oForm.GridLineasCobro.Enabled = False
            m_bCobroExistente = False
            ' Back to -1 (no summary, no member); EstableceFormId and Refrescar use that value to
            ' take their new-charge branches.
            m_iIdResumen = -1
            m_iIdColegiado = -1
            m_dTableLiquidaciones = Nothing
            m_oForm.IdColegiado = m_iIdColegiado
            ' Forgetting the seen entities and local rows lets the next search start a new
            ' accumulation.
            m_ArrayEntidadesEnCobro.Clear()
            m_dTableResumenesLocal.Rows.Clear()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Removes every bound record from the summaries grid; RemoveRecords receives the first and
    ''' last index, 0 to count-1.
    ''' </summary>
    Private Sub ResetGridResumen()
        Try

            ' A grid with no binder or no records is left alone, apart from the refresh.
            If Not IsNothing(m_oForm.GridResumenes.Binder) AndAlso m_oForm.GridResumenes.Binder.RecordCount > 0 Then
                m_oForm.GridResumenes.Binder.RemoveRecords(0, m_oForm.GridResumenes.Binder.RecordCount - 1)
            End If

            m_oForm.GridResumenes.Refresh()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Empties the lines grid and commits the removal in the bound lines table.
    ''' </summary>
    Private Sub ResetGridLineasCobro()
        Try

            If Not IsNothing(m_oForm.GridLineasCobro.Binder) AndAlso m_oForm.GridLineasCobro.Binder.RecordCount > 0 Then
                m_oForm.GridLineasCobro.Binder.RemoveRecords(0, m_oForm.GridLineasCobro.Binder.RecordCount - 1)
                ' AcceptChanges commits the deletions, so removed rows do not stay in the table as
                ' Deleted rows.
                m_dTableLineasCobro.AcceptChanges()
            End If

            m_oForm.GridLineasCobro.Refresh()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_dSetResumenes with pending summaries. A numeric code queries that member with status
    ''' "P"; other text runs a general pending search in domiciliation mode, and outside it resets
    ''' the form.
    ''' </summary>
    Private Sub BuscarResumenesEntidadPendientes(ByVal iIdCodigo As String)
        Dim oResumenes As ResumenesEconomicos

        Try
            oResumenes = New ResumenesEconomicos
            m_iIdColegiado = -1

            ' The member id is first set to -1, so a failed parse leaves no member and later steps
            ' skip member-only work.
            If IsNumeric(iIdCodigo) Then
                m_iIdColegiado = CInt(iIdCodigo)


                m_dSetResumenes = oResumenes.dSetGetResumenesColegiadoEncargante(CInt(iIdCodigo), "P", EstadoDeUsuario.CodigoDelegacion)

            Else
                ' Either a liquidaciones table on the form or domiciliation mode allows the search
                ' without a member.
                If Not m_oForm.dTableLiquidaciones Is Nothing _
                    Or m_bModoDomiciliacion Then
                    m_dSetResumenes = oResumenes.dSetGetResumenesTortafenBusquedaGeneral(-1, "P", "", False, Nothing, Nothing, EstadoDeUsuario.CodigoDelegacion, 0, True)
                    'El último parámetro indica que es en Cobros
                Else
                    ' Outside those cases a non-numeric code clears the screen; m_dSetResumenes
                    ' keeps its previous content.
                    ResetForm()
                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes everything that depends on the ticks in a fixed order: selection, summary totals,
    ''' line totals, then the lines grid lock. The second total uses the summary amount from the
    ''' first.
    ''' </summary>
    Private Sub OperacionesTotalizado()
        Try

            CompruebaResumenesLiqSeleccionados()
            TotalizarImportesResumenes()
            TotalizarImportesLineasCobro()
            HabilitarGroupLineasCobro()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Binds a summaries table to the grid and sets the column types, visibility, widths and
    ''' formats. It appends the checkbox column to the table first if it is missing.
    ''' </summary>
    Private Sub RellenarGridResumenesLiq(ByVal dTable As DataTable, ByVal bMostrarSeleccion As Boolean)
        Dim gGrid As WinDataGrid
        Dim dColumn As DataColumn
        Try
            gGrid = m_oForm.GridResumenes
            gGrid.SuspendLayout()

            ' Must come before binding, so the grid picks up the selection column as data column
            ' 9.
            AñadirColumnaSeleccion(dTable)
            gGrid.EnableAddNew = False
            gGrid.EnableEdit = True
            gGrid.EnableRemove = False

            ' The binder uses the given table directly, so ticks in the grid are written into that
            ' same table, which the selection check then reads.
            gGrid.Binder.DataSource = dTable
            gGrid.SetColumnCellType(iColumnsResumenes.Id_colegiado, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsResumenes.Resumen_Num, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsResumenes.Importe, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsResumenes.Nombre, WinDataGrid.CellTypes.[Static])

            gGrid.SetColumnCellType(iColumnsResumenes.Fecha, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsResumenes.Estatus_Resumen, WinDataGrid.CellTypes.[Static])

            gGrid.SetColumnCellType(iColumnsResumenes.id_canal, WinDataGrid.CellTypes.ComboBox)
            ' Hides all columns, then shows grid columns 3 to 9. With the one-column offset these
            ' are Resumen_Num through id_canal, so both id columns stay hidden.
            gGrid.SetColHidden(1, CInt(gGrid.Binder.InternalColumns.Count), True)
            gGrid.SetColHidden(iColumnsResumenes.Id_colegiado, iColumnsResumenes.seleccion, False)
            ' The checkbox (grid column 10) is shown and typed only when selection applies; after
            ' a charge it stays hidden.
            If bMostrarSeleccion Then

                gGrid.SetColumnCellType(iColumnsResumenes.seleccion, WinDataGrid.CellTypes.CheckBox)
                gGrid.SetColHidden(iColumnsResumenes.seleccion + 1, iColumnsResumenes.seleccion + 1, False)
            End If

            gGrid.AllowResizeToFit = False

            ' The channel combo is read-only here: it only translates the stored channel id into
            ' its localized name.
            gGrid.Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.Clickable = False
            gGrid.Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.ReadOnly = True
            gGrid.Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.DataSource = m_dsetTipos.Tables(TIPOS_CANAL)
            gGrid.Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.DisplayMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(NOMBRE).ColumnName
            gGrid.Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.ValueMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns("Tipos_Canales_Operaciones.Id_Canal").ColumnName

            ' Widths use the +1 grid offset, while the cell type calls above use the raw enum
            ' values.
            gGrid.SetColWidth(iColumnsResumenes.Nombre + 1, iColumnsResumenes.Nombre + 1, iColumnsResumenesWidth.Nombre)
            gGrid.SetColWidth(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.Resumen_Num + 1, iColumnsResumenesWidth.Resumen_Num)
            gGrid.SetColWidth(iColumnsResumenes.Fecha + 1, iColumnsResumenes.Fecha + 1, iColumnsResumenesWidth.Fecha)
            gGrid.SetColWidth(iColumnsResumenes.Importe + 1, iColumnsResumenes.Importe + 1, iColumnsResumenesWidth.importe)
            gGrid.SetColWidth(iColumnsResumenes.seleccion + 1, iColumnsResumenes.seleccion + 1, iColumnsResumenesWidth.Seleccion)
            gGrid.SetColWidth(iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenesWidth.Estatus_Resumen)
            gGrid.SetColWidth(iColumnsResumenes.id_canal + 1, iColumnsResumenes.id_canal + 1, iColumnsResumenesWidth.canal)

            ' CellStyleInfo.
            gGrid.Binder.InternalColumns(iColumnsResumenes.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

            gGrid.Properties.RowHeaders = True

            gGrid.ChangeLanguage(ResourcesPool.Manager)
            gGrid.ResumeLayout()
            gGrid = Nothing
        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the charge lines table and sets up a channel combo, a calendar date and a text amount.
    ''' The three id columns are hidden.
    ''' </summary>
    Private Sub RellenarGridLineasCobro(ByVal dTable As DataTable)
        Dim gGrid As WinDataGrid
        Try
            gGrid = m_oForm.GridLineasCobro

            gGrid.SuspendLayout()
            gGrid.Binder.DataSource = dTable
            gGrid.SetColumnCellType(iColumnsLineasCobro.id_cobro, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsLineasCobro.id_resumen, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsLineasCobro.Canal, WinDataGrid.CellTypes.ComboBox)
            gGrid.SetColumnCellType(iColumnsLineasCobro.Fecha, WinDataGrid.CellTypes.MonthCalendar)
            gGrid.SetColumnCellType(iColumnsLineasCobro.importe, WinDataGrid.CellTypes.TextBox)

            ' The combo shows the account text (Cuenta) and stores its code (CodigoCuenta) as
            ' Int16 in the line's Cuenta column.
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.DataSource = m_dTableCanales
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.DisplayMember = m_dTableCanales.Columns(CUENTA).ColumnName
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.ValueMember = m_dTableCanales.Columns(CODIGOCUENTA).ColumnName
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.CellValueType = Type.GetType("System.Int16")
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

            ' Hides grid columns 1 to 3, the three id columns, and shows columns 4 onward: Cuenta,
            ' Fecha and Importe.
            gGrid.SetColHidden(iColumnsLineasCobro.id_resumen, iColumnsLineasCobro.Canal, True)
            gGrid.SetColHidden(iColumnsLineasCobro.Fecha, CInt(gGrid.Binder.InternalColumns.Count), False)
            gGrid.AllowResizeToFit = False

            ' Widths go by grid index: column 4 (Cuenta) gets the Canal width 180, column 5
            ' (Fecha) 80 and column 6 (Importe) 80.
            gGrid.SetColWidth(iColumnsLineasCobro.Fecha, iColumnsLineasCobro.Fecha, iColumnsLineasCobroWidth.Canal)
            gGrid.SetColWidth(iColumnsLineasCobro.importe, iColumnsLineasCobro.importe, iColumnsLineasCobroWidth.importe)
            gGrid.SetColWidth(iColumnsLineasCobro.importe + 1, iColumnsLineasCobro.importe + 1, iColumnsLineasCobroWidth.importe)

            ' CellStyleInfo.
            gGrid.Binder.InternalColumns(iColumnsLineasCobro.importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            gGrid.Properties.RowHeaders = True

            gGrid.ChangeLanguage(ResourcesPool.Manager)
            gGrid.ResumeLayout()
            gGrid = Nothing

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Toggle for changing the channel of posted lines. The first call opens only the channel
    ''' column for editing; the next call saves the lines on the server and shows them read-only
    ''' again.
    ''' </summary>
    Private Sub EditarCanalCobroLineaCobroPago(ByVal sender As Object, ByVal e As EventArgs)
        Dim gGrid As WinDataGrid

        Try

            ' Only a posted charge can be edited this way; before posting, the lines grid is
            ' edited normally.
            If m_bCobroExistente Then
                gGrid = m_oForm.GridLineasCobro
                ' EnableEdit is the toggle state: False means the grid still has to be opened,
                ' True means the edits should be saved.
                If Not m_oForm.GridLineasCobro.EnableEdit Then
                    gGrid.SuspendLayout()
                    m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.Edit)
                    m_oForm.GridLineasCobro.EnableEdit = True
                    gGrid.SetColumnCellType(iColumnsLineasCobro.id_cobro, WinDataGrid.CellTypes.[Static])
                    gGrid.SetColumnCellType(iColumnsLineasCobro.id_resumen, WinDataGrid.CellTypes.[Static])
                    gGrid.SetColumnCellType(iColumnsLineasCobro.Canal, WinDataGrid.CellTypes.ComboBox)
                    gGrid.SetColumnCellType(iColumnsLineasCobro.Fecha, WinDataGrid.CellTypes.[Static])
                    gGrid.SetColumnCellType(iColumnsLineasCobro.importe, WinDataGrid.CellTypes.[Static])
                    gGrid.ResumeLayout()
                Else
                    ' The server returns the updated lines; a copy replaces the local table before
                    ' it is rebound.
                    m_dTableLineasCobro = ActualizarCanalCobrosPagos.Copy
                    gGrid.SuspendLayout()
                    m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.View)

                    RellenarGridLineasCobro(m_dTableLineasCobro)
                    gGrid.ResumeLayout()
                End If
                gGrid = Nothing
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sends the current lines with the connected user to ActualizarCanalesCobro and returns the
    ''' table the service gives back.
    ''' </summary>
    Private Function ActualizarCanalCobrosPagos() As DataTable
        Dim bsCobrosPagos As CobrosPagos
        Try
            bsCobrosPagos = New CobrosPagos
            Return bsCobrosPagos.ActualizarCanalesCobro(m_dTableLineasCobro, EstadoDeUsuario.UsuarioConectado)

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            bsCobrosPagos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' After confirmation, cancels the posted charge using the Id_Cobro_Pago of its first line. On
    ''' success it reloads the same member's pending summaries.
    ''' </summary>
    Private Sub AnularCobro(ByVal sender As Object, ByVal e As EventArgs)
        Dim oResumens As ResumenesEconomicos
        Dim sIdColegiado As String
        Try

            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessagePreguntarAnularCobro"), MessageBoxButtons.YesNo) _
                = DialogResult.Yes Then
                m_oForm.Refresh()
                ' With no lines there is no charge id to cancel, so nothing happens.
                If m_dTableLineasCobro.Rows.Count > 0 Then
                    oResumens = New ResumenesEconomicos
                    m_oForm.Cursor = Cursors.WaitCursor
                    ' A False result from BorrarCobro shows TextAnularCobroError and keeps the
                    ' screen as it is.
                    If Not oResumens.BorrarCobro(CInt(m_dTableLineasCobro.Rows(0).Item("Id_Cobro_Pago")), EstadoDeUsuario.UsuarioConectado) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAnularCobroError"))
                    Else

                        ' ResetForm sets the member to -1, so the id is kept here and restored
                        ' afterwards; with summary -1 and member 12, Refrescar then searches
                        ' member 12 again.
                        sIdColegiado = m_iIdColegiado
                        m_oForm.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCobroEliminado"))
                        ResetForm()
                        m_iIdColegiado = CInt(sIdColegiado)
                        m_oForm.Refresh()

                        m_oForm.Cursor = Cursors.WaitCursor
                        Refrescar()
                        m_oForm.Cursor = Cursors.Default
                    End If
                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
            oResumens = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Appends a checkbox column named with a single space, typed Int16 and defaulting to 1, and
    ''' ticks every existing row. A table that already has it is left unchanged.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion(ByVal m_dTable As DataTable)
        Dim i As Integer
        Try

            ' The Contains test makes repeated bindings of the same table safe; existing ticks
            ' survive a rebind.
            If Not m_dTable.Columns.Contains(" ") Then
                m_dTable.Columns.Add(" ", Type.GetType("System.Int16"))
                m_dTable.Columns(" ").DefaultValue = 1
                For i = 0 To m_dTable.Rows.Count - 1
                    m_dTable.Rows(i).Item(" ") = CInt(1)
                Next
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the summed ticked amounts and advances, then the pending amount computed from them.
    ''' </summary>
    Private Sub TotalizarImportesResumenes()
        Try

            DameImporteResumenes()

            m_oForm.textBoxImporteTotal.DecimalNumber = m_dImporteResumenes
            m_oForm.textboxImporteAnticipos.DecimalNumber = m_dImporteResumenesAnticipos
            DameImportePendiente()
            m_oForm.textboxPendiente.DecimalNumber = m_dImportePendiente

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the summed line amounts and recomputes pending with the new charged figure.
    ''' </summary>
    Private Sub TotalizarImportesLineasCobro()
        Try

            DameImporteLineasCobro()

            m_oForm.TextBoxImporteCobro.DecimalNumber = m_dImporteCobro
            DameImportePendiente()
            m_oForm.textboxPendiente.DecimalNumber = m_dImportePendiente

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Pending is owed minus advances minus charged; it goes negative when the lines exceed the
    ''' total.
    ''' </summary>
    Private Sub DameImportePendiente()
        Try

            m_dImportePendiente = m_dImporteResumenes - m_dImporteResumenesAnticipos - m_dImporteCobro

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sums the Importe column of m_dTableResumenes; with no table the total is 0.
    ''' </summary>
    Private Sub DameImporteResumenes()
        Dim i As Integer
        Try

            m_dImporteResumenes = 0
            If Not IsNothing(m_dTableResumenes) Then
                With m_dTableResumenes
                    For i = 0 To .Rows.Count - 1
                        ' Values that are not numeric, such as DBNull, are skipped, so 120.5 plus
                        ' an empty amount gives 120.5.
                        If IsNumeric(.Rows(i).Item(iColumnsResumenes.Importe)) Then
                            m_dImporteResumenes = m_dImporteResumenes + .Rows(i).Item(iColumnsResumenes.Importe)
                        End If
                    Next
                End With
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sums the Importe column (position 5) of the charge lines into m_dImporteCobro, skipping
    ''' values that are not numeric.
    ''' </summary>
    Private Sub DameImporteLineasCobro()
        Dim i As Integer
        Try

            m_dImporteCobro = 0
            If Not IsNothing(m_dTableLineasCobro) Then
                With m_dTableLineasCobro
                    For i = 0 To .Rows.Count - 1
                        If IsNumeric(.Rows(i).Item(iColumnsLineasCobro.importe)) Then
                            m_dImporteCobro = m_dImporteCobro + .Rows(i).Item(iColumnsLineasCobro.importe)
                        End If
                    Next
                End With
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty table of ticked domiciliations. It is named Domiciliaciones, and the report
    ''' and CSB datasets receive it under that name.
    ''' </summary>
    Private Sub CreaTablaDomiciliaciones()
        Try
            m_dTableDom = New DataTable
            m_dTableDom.TableName = "Domiciliaciones"
            m_dTableDom.Columns.Add("Id_Cobro_Pago", Type.GetType("System.Int64"))
            m_dTableDom.Columns.Add("Id_Resumen", Type.GetType("System.Int64"))
            m_dTableDom.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int64"))
            m_dTableDom.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Nombre", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableDom.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableDom.Columns.Add("Nif_Colegiado", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Codigo_Banco", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Codigo_Oficina", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Digito_Control", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Cuenta", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Banco", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Oficina", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Factura_Num", Type.GetType("System.String"))
            m_dTableDom.Columns.Add("Documento_Codigo", Type.GetType("System.String"))

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Copies every ticked row of Resumenes_Cuentas into a new m_dTableDom, reading the source by
    ''' position and writing by name.
    ''' </summary>
    Private Sub CompruebaDomiciliacionesSeleccionadas()
        Dim i As Integer
        Dim drNew As DataRow
        Try

            If Not IsNothing(m_dSetDomiciliaciones) Then
                With m_dSetDomiciliaciones.Tables("Resumenes_Cuentas")

                    ' A fresh table is made on each call, so earlier selections never remain.
                    Call CreaTablaDomiciliaciones()

                    For i = 0 To .Rows.Count - 1

                        ' A null tick counts as unticked; only the value 1 selects a row.
                        If Not IsDBNull(.Rows(i).Item(iColumnsDom.Seleccion)) AndAlso .Rows(i).Item(iColumnsDom.Seleccion) = 1 Then
                            drNew = m_dTableDom.NewRow
                            drNew.Item("id_cobro_pago") = .Rows(i).Item(iColumnsDom.id_cobro_pago)
                            drNew.Item("Id_resumen") = .Rows(i).Item(iColumnsDom.id_Resumen)
                            drNew.Item("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsDom.Id_Entidad_Colegiado)
                            drNew.Item("Resumen_Num") = .Rows(i).Item(iColumnsDom.Resumen_Num)
                            drNew.Item("Id_Colegiado") = .Rows(i).Item(iColumnsDom.Id_colegiado)
                            drNew.Item("Nombre") = .Rows(i).Item(iColumnsDom.Nombre)
                            drNew.Item("Importe") = .Rows(i).Item(iColumnsDom.Importe)
                            drNew.Item("Fecha") = .Rows(i).Item(iColumnsDom.Fecha)
                            drNew.Item("Nif_Colegiado") = .Rows(i).Item(iColumnsDom.Nif_Colegiado)
                            drNew.Item("Codigo_Banco") = .Rows(i).Item(iColumnsDom.Codigo_Banco)
                            drNew.Item("Codigo_oficina") = .Rows(i).Item(iColumnsDom.Codigo_Oficina)
                            drNew.Item("Digito_Control") = .Rows(i).Item(iColumnsDom.Digito_Control)
                            drNew.Item("Cuenta") = .Rows(i).Item(iColumnsDom.Cuenta)
                            drNew.Item("banco") = .Rows(i).Item(iColumnsDom.Banco)
                            drNew.Item("oficina") = .Rows(i).Item(iColumnsDom.Oficina)
                            drNew.Item("Documento_Codigo") = .Rows(i).Item(iColumnsDom.Documento)
                            drNew.Item("Factura_Num") = .Rows(i).Item(iColumnsDom.Num_factura)

                            m_dTableDom.Rows.Add(drNew)
                        End If
                    Next
                End With

            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same copy as CompruebaDomiciliacionesSeleccionadas, but ticked rows whose Csb value is 0 are
    ''' left out; a null or non-zero Csb is kept.
    ''' </summary>
    Private Sub CompruebaCsbDomiciliacionesSeleccionadas()
        Dim i As Integer
        Dim drNew As DataRow
        Try

            If Not IsNothing(m_dSetDomiciliaciones) Then
                With m_dSetDomiciliaciones.Tables("Resumenes_Cuentas")

                    Call CreaTablaDomiciliaciones()

                    For i = 0 To .Rows.Count - 1

                        If Not IsDBNull(.Rows(i).Item(iColumnsDom.Seleccion)) AndAlso .Rows(i).Item(iColumnsDom.Seleccion) = 1 Then

                            ' The second operand rechecks for DBNull itself, because Or evaluates
                            ' both sides. Csb null is kept, 3 is kept, 0 is dropped.
                            If .Rows(i).Item(iColumnsDom.Csb) Is DBNull.Value _
                                Or (Not .Rows(i).Item(iColumnsDom.Csb) Is DBNull.Value _
                                AndAlso .Rows(i).Item(iColumnsDom.Csb) <> 0) Then

                                drNew = m_dTableDom.NewRow
                                drNew.Item("id_cobro_pago") = .Rows(i).Item(iColumnsDom.id_cobro_pago)
                                drNew.Item("Id_resumen") = .Rows(i).Item(iColumnsDom.id_Resumen)
                                drNew.Item("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsDom.Id_Entidad_Colegiado)
                                drNew.Item("Resumen_Num") = .Rows(i).Item(iColumnsDom.Resumen_Num)
                                drNew.Item("Id_Colegiado") = .Rows(i).Item(iColumnsDom.Id_colegiado)
                                drNew.Item("Nombre") = .Rows(i).Item(iColumnsDom.Nombre)
                                drNew.Item("Importe") = .Rows(i).Item(iColumnsDom.Importe)
                                drNew.Item("Fecha") = .Rows(i).Item(iColumnsDom.Fecha)
                                drNew.Item("Nif_Colegiado") = .Rows(i).Item(iColumnsDom.Nif_Colegiado)
                                drNew.Item("Codigo_Banco") = .Rows(i).Item(iColumnsDom.Codigo_Banco)
                                drNew.Item("Codigo_oficina") = .Rows(i).Item(iColumnsDom.Codigo_Oficina)
                                drNew.Item("Digito_Control") = .Rows(i).Item(iColumnsDom.Digito_Control)
                                drNew.Item("Cuenta") = .Rows(i).Item(iColumnsDom.Cuenta)
                                drNew.Item("banco") = .Rows(i).Item(iColumnsDom.Banco)
                                drNew.Item("oficina") = .Rows(i).Item(iColumnsDom.Oficina)
                                drNew.Item("Documento_Codigo") = .Rows(i).Item(iColumnsDom.Documento)
                                drNew.Item("Factura_Num") = .Rows(i).Item(iColumnsDom.Num_factura)

                                m_dTableDom.Rows.Add(drNew)
                            End If
                        End If
                    Next
                End With
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_dTableResumenes from the local candidate table. With multiple selection only rows
    ''' ticked with 1 are copied; otherwise every local row is.
    ''' </summary>
    Private Sub CompruebaResumenesLiqSeleccionados()
        Dim i As Integer
        Dim drNew As DataRow
        Try

            If Not IsNothing(m_dTableResumenesLocal) Then
                With m_dTableResumenesLocal
                    ' A fresh table on each call means the result reflects only the current ticks.
                    CreaTablaResumenes()
                    'Aquí estableceré que si el grid tiene la columna de 
                    'seleccion en true, entonces comprobaré solamente
                    'las seleccionadas, sino, se recuperarán todas
                    If m_bMultipleSeleccion Then
                        ' Reads the checkbox at data column 9, which exists only after
                        ' AñadirColumnaSeleccion has run on the local table.
                        For i = 0 To .Rows.Count - 1

                            If Not IsDBNull(.Rows(i).Item(iColumnsResumenes.seleccion)) AndAlso .Rows(i).Item(iColumnsResumenes.seleccion) = 1 Then
                                drNew = m_dTableResumenes.NewRow

                                drNew.Item("Id_resumen") = .Rows(i).Item(iColumnsResumenes.id_Resumen)
                                drNew.Item("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_Entidad_Colegiado)
                                drNew.Item("Resumen_Num") = .Rows(i).Item(iColumnsResumenes.Resumen_Num)
                                drNew.Item("Id_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_colegiado)
                                drNew.Item("Nombre") = .Rows(i).Item(iColumnsResumenes.Nombre)
                                drNew.Item("Importe") = .Rows(i).Item(iColumnsResumenes.Importe)
                                drNew.Item("Fecha") = .Rows(i).Item(iColumnsResumenes.Fecha)
                                drNew.Item("Estatus") = .Rows(i).Item(iColumnsResumenes.Estatus_Resumen)
                                drNew.Item("id_canal") = .Rows(i).Item(iColumnsResumenes.id_canal)
                                m_dTableResumenes.Rows.Add(drNew)
                            End If
                        Next
                    Else
                        ' Without multiple selection every local row is taken, even an unticked
                        ' one.
                        For i = 0 To .Rows.Count - 1

                            drNew = m_dTableResumenes.NewRow

                            drNew.Item("Id_resumen") = .Rows(i).Item(iColumnsResumenes.id_Resumen)
                            drNew.Item("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_Entidad_Colegiado)
                            drNew.Item("Resumen_Num") = .Rows(i).Item(iColumnsResumenes.Resumen_Num)
                            drNew.Item("Id_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_colegiado)
                            drNew.Item("Nombre") = .Rows(i).Item(iColumnsResumenes.Nombre)
                            drNew.Item("Importe") = .Rows(i).Item(iColumnsResumenes.Importe)
                            drNew.Item("Fecha") = .Rows(i).Item(iColumnsResumenes.Fecha)
                            drNew.Item("Estatus") = .Rows(i).Item(iColumnsResumenes.Estatus_Resumen)
                            drNew.Item("id_canal") = .Rows(i).Item(iColumnsResumenes.id_canal)
                            m_dTableResumenes.Rows.Add(drNew)
                        Next
                    End If
                End With

            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates the candidate table whose nine columns follow the iColumnsResumenes positions 0 to
    ''' 8, because rows are copied in and out by position.
    ''' </summary>
    Private Sub CreaTablaResumenesLocal()
        Try

            m_dTableResumenesLocal = New DataTable
            m_dTableResumenesLocal.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumenesLocal.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenesLocal.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumenesLocal.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            m_dTableResumenesLocal.Columns.Add("Nombre", Type.GetType("System.String"))
            m_dTableResumenesLocal.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumenesLocal.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumenesLocal.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableResumenesLocal.Columns.Add("id_canal", Type.GetType("System.Int16"))


        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same schema as the local table, without the checkbox column; this is the shape sent to the
    ''' charge, print and document services.
    ''' </summary>
    Private Sub CreaTablaResumenes()
        Try

            m_dTableResumenes = New DataTable
            m_dTableResumenes.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Nombre", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumenes.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("id_canal", Type.GetType("System.Int16"))

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Empty lines table for a new charge. The id columns are strings so the -1 placeholders from
    ''' GridLineasCobro_RowInserting fit, and the column order matches iColumnsLineasCobro.
    ''' </summary>
    Private Sub CreaTablaLineasCobro()
        Try

            m_dTableLineasCobro = New DataTable
            m_dTableLineasCobro.TableName = "TablaLineasCobro"
            m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Id_Resumen", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago_Linea", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Cuenta", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableLineasCobro.Columns.Add("Importe", Type.GetType("System.Double"))

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the two channel lookups used by the grid combos: channel accounts from the database
    ''' driver and the localized channel type table from the client cache.
    ''' </summary>
    Private Sub CargarTipos()
        Dim cache As CacheBDCliente
        Try

            m_dsetTipos = New DataSet

            cache = New CacheBDCliente
            Dim oLogicBD As New DriverDBLogic
            oLogicBD.iBaseInteraccion = 1
            ' The returned table must contain Cuenta and CodigoCuenta, which
            ' RellenarGridLineasCobro binds by name.
            m_dTableCanales = oLogicBD.GetCanalesCobro
            ' Adds the localized Tipos_Canales_Operaciones table to m_dsetTipos, keyed by Id_Canal
            ' in the current language.
            cache.DameTablaEnIdioma(m_dsetTipos, TIPOS_CANAL, ID_CANAL, ResourcesPool.ActualLanguage)

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            cache = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets the tab text: the charge title with the member number when there is one; otherwise a
    ''' domiciliation title for a passed table, a domiciliated-charges title for an empty start, or
    ''' the plain title.
    ''' </summary>
    Private Sub EstableceTituloSolapa()
        Try


            If m_oForm.IdColegiado > 0 Then
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobro") & " (Col. " & m_oForm.IdColegiado & ")"
            Else
                If Not m_oForm.dTableLiquidaciones Is Nothing Then
                    m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobro") & "  " & ResourcesPool.GetString("TextDomiciliaciones")
                Else
                    ' The same empty-start test as the constructor's domiciliation rule, minus the
                    ' table part.
                    If m_iIdColegiado = -1 And m_sNombreColegiado = "" And m_iIdResumen = -1 Then
                        m_oForm.Text = ResourcesPool.GetString("TextCobrosDomiciliados")
                    Else
                        m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobro")
                    End If
                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Appends rows of Resumenes_Generados to the local candidate table, so searches for several
    ''' members accumulate in one charge.
    ''' </summary>
    Private Sub AñadirResumenesADatatableLocal()
        Dim dSourceTable As DataTable
        Dim drLocalNew As DataRow
        Dim i As Integer
        Try

            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables("Resumenes_Generados")) Then
                If m_dSetResumenes.Tables("Resumenes_Generados").Rows.Count > 0 Then
                    dSourceTable = m_dSetResumenes.Tables("Resumenes_Generados")

                    With dSourceTable
                        For i = 0 To .Rows.Count - 1

                            ' Column 1 is Id_Entidad_Colegiado; a value already in the list is
                            ' skipped, so searching the same member twice does not duplicate its
                            ' rows.
                            If Not m_ArrayEntidadesEnCobro.Contains(.Rows(i).Item(1)) Then
                                m_ArrayEntidadesEnCobro.Add(.Rows(i).Item(1))
                                drLocalNew = m_dTableResumenesLocal.NewRow
                                drLocalNew.Item("Id_resumen") = .Rows(i).Item(iColumnsResumenes.id_Resumen)
                                drLocalNew.Item("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_Entidad_Colegiado)
                                drLocalNew.Item("Resumen_Num") = .Rows(i).Item(iColumnsResumenes.Resumen_Num)
                                drLocalNew.Item("Id_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_colegiado)
                                drLocalNew.Item("Nombre") = .Rows(i).Item(iColumnsResumenes.Nombre)
                                drLocalNew.Item("Importe") = .Rows(i).Item(iColumnsResumenes.Importe)
                                drLocalNew.Item("Fecha") = .Rows(i).Item(iColumnsResumenes.Fecha)
                                drLocalNew.Item("Estatus") = .Rows(i).Item(iColumnsResumenes.Estatus_Resumen)
                                drLocalNew.Item("id_canal") = .Rows(i).Item(iColumnsResumenes.id_canal)

                                m_dTableResumenesLocal.Rows.Add(drLocalNew)

                            End If
                        Next
                    End With
                End If

            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' After a charge, asks which documents with settled amounts should change state, and records
    ''' each chosen action. Outside the digital delegation the choices are stamp and withdraw;
    ''' inside it, only prepare for withdrawal.
    ''' </summary>
    Private Sub MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar()
        Dim dSet As DataSet
        Dim dTable As DataTable
        Dim i As Integer
        Dim oConceptoEconomico As ConceptosEconomicos
        Dim sTextoRetirar, sTextoSellar, sTextoPrepararParaRetirar, sMensaje As String
        Dim oSeleccionElementos As FormSeleccionElementos

        Try
            oConceptoEconomico = New ConceptosEconomicos
            ' The service receives the charged summaries and returns the documents; nothing is
            ' shown when the table is missing or empty.
            dSet = oConceptoEconomico.dSetResumenDocumentosCantidadesEconomicasSatisfechasSinRetirar(m_dTableResumenes)
            If Not dSet.Tables("Documentos_Cantidades_Satisfechas") Is Nothing AndAlso dSet.Tables("Documentos_Cantidades_Satisfechas").Rows.Count > 0 Then

                sTextoSellar = ResourcesPool.GetString("TextSellar")
                sTextoRetirar = ResourcesPool.GetString("TextRetirar")
                sTextoPrepararParaRetirar = ResourcesPool.GetString("TextPrepararParaRetirar")

                sMensaje = ResourcesPool.GetString("TextMessageDocumentosCantidadesSatisfechas")

                ' The delegation code is compared as text with the CodDelegacionDigital app
                ' setting to choose which action columns the dialog offers.
                If EstadoDeUsuario.CodigoDelegacion.ToString() <> ConfigurationSettings.AppSettings("CodDelegacionDigital") Then
                    oSeleccionElementos = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sMensaje, New String() {sTextoSellar, sTextoRetirar})
                Else
                    oSeleccionElementos = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sMensaje, New String() {sTextoPrepararParaRetirar})
                End If

                oSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)

                ' Cancelling the dialog leaves every document unchanged.
                If oSeleccionElementos.ShowDialog() = Windows.Forms.DialogResult.OK Then

                    dTable = oSeleccionElementos.dTableSeleccion
                    oSeleccionElementos.Dispose()

                    For i = 0 To dTable.Rows.Count - 1
                        ' The action columns are named with the localized texts, so the same
                        ' strings are used to find them; a row ticked in several columns gets each
                        ' action.
                        If dTable.Columns.Contains(sTextoSellar) AndAlso dTable.Rows(i).Item(sTextoSellar) = 1 Then
                            SellarDocumento(dTable.Rows(i).Item("id_Expediente"), dTable.Rows(i).Item("id_documento"))
                        End If

                        If dTable.Columns.Contains(sTextoRetirar) AndAlso dTable.Rows(i).Item(sTextoRetirar) = 1 Then
                            RetirarDocumento(dTable.Rows(i).Item("id_Expediente"), dTable.Rows(i).Item("id_documento"))
                        End If

                        If dTable.Columns.Contains(sTextoPrepararParaRetirar) AndAlso dTable.Rows(i).Item(sTextoPrepararParaRetirar) = 1 Then
                            PrepararParaRetirarDocumento(dTable.Rows(i).Item("id_Expediente"), dTable.Rows(i).Item("id_documento"))
                        End If
                    Next
                Else
                    oSeleccionElementos.Dispose()
                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            oConceptoEconomico = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets the screen up from the form's starting data. With a summary id it shows that summary
    ''' and its charge lines; without one it prepares a new charge for a member, a liquidaciones
    ''' table, an empty domiciliation start or a blank screen.
    ''' </summary>
    Private Sub Refrescar()
        Try

            m_oForm.dtPickerFechaFactura.Value = Now.ToShortDateString
            ' Invoice date starts as today; MostrarFechaFactura may replace it with the summary's
            ' invoice date.
            If Not m_iIdResumen = -1 Then
                m_bMultipleSeleccion = False
                DameCobrosResumen(m_iIdResumen)

                If Not m_bCobroExistente Then
                    ControlesModoEdicion()
                End If

                ' Requires the Cobros_Resumen table from DameCobrosResumen; a copy is bound, so
                ' the dataset stays as received.
                m_dTableLineasCobro = m_dSetResumenes.Tables("Cobros_Resumen").Copy

                If Not m_iIdColegiado = -1 Then
                    m_oForm.textboxEntidad.Text = m_iIdColegiado
                    m_oForm.textboxNombre.Text = m_sNombreColegiado
                End If

                MostrarResumenesPendientesEntidad()
                MostrarFechaFactura()
                RellenarGridLineasCobro(m_dTableLineasCobro)
                OperacionesTotalizado()
                If m_bCobroExistente Then
                    ModoConsulta()
                End If
            Else
                ' New-charge branch: fresh empty tables, with the lines grid bound before any
                ' search.
                m_bMultipleSeleccion = True
                ModoEdicion()
                CreaTablaLineasCobro()
                CreaTablaResumenes()
                RellenarGridLineasCobro(m_dTableLineasCobro)
                If Not m_iIdColegiado = -1 Then
                    m_oForm.textboxEntidad.Text = m_iIdColegiado
                    Call BuscarYMostrarResumenesEntidadPendientes()
                Else
                    ' A passed liquidaciones table becomes both the candidates and the selection,
                    ' so totals start from all of its rows.
                    If Not m_oForm.dTableLiquidaciones Is Nothing Then
                        m_bMultipleSeleccion = True
                        m_dTableResumenesLocal = m_oForm.dTableLiquidaciones.Copy
                        m_dTableResumenes = m_oForm.dTableLiquidaciones.Copy
                        RellenarGridResumenesLiq(m_dTableResumenesLocal, m_bMultipleSeleccion)
                        OperacionesTotalizado()
                        ModoDomiciliacion()
                    Else
                        ' Empty start: the grid is bound to the still-empty selection table,
                        ' waiting for a domiciliation search.
                        If m_iIdColegiado = -1 And m_sNombreColegiado = "" And m_iIdResumen = -1 Then
                            m_bMultipleSeleccion = True
                            RellenarGridResumenesLiq(m_dTableResumenes, m_bMultipleSeleccion)
                            ModoDomiciliacion()
                        Else
                            ' Remaining case, a member name with member -1: the grid is bound to
                            ' the empty selection and totals are shown.
                            RellenarGridResumenesLiq(m_dTableResumenes, m_bMultipleSeleccion)
                            OperacionesTotalizado()
                        End If
                    End If

                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the date of the summary's first invoice when one exists and is not null; otherwise the
    ''' picker keeps its value.
    ''' </summary>
    Private Sub MostrarFechaFactura()
        Try
            If Not m_dSetResumenes Is Nothing AndAlso _
                Not m_dSetResumenes.Tables("Factura_Resumen") Is Nothing AndAlso _
                m_dSetResumenes.Tables("Factura_Resumen").Rows.Count > 0 AndAlso _
                m_dSetResumenes.Tables("Factura_Resumen").Rows(0)("fecha") Is DBNull.Value = False Then

                m_oForm.dtPickerFechaFactura.Value = m_dSetResumenes.Tables("Factura_Resumen").Rows(0)("fecha")
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Two-argument form, used when the caller decides whether the checkbox column is shown.
    ''' </summary>
    Private Sub RellenarGridResumenes(ByVal dSourceTable As DataTable, ByVal bMultiSeleccion As Boolean)
        Try

            RellenarGridResumenesLiq(dSourceTable, bMultiSeleccion)

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows summaries without the checkbox column; used after a charge, when the selection is
    ''' fixed.
    ''' </summary>
    Private Sub RellenarGridResumenes(ByVal dSourceTable As DataTable)
        Try

            RellenarGridResumenes(dSourceTable, False)

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Single entry point for rebuilding the selection before a charge or a recount.
    ''' </summary>
    Private Sub CompruebaResumenesSeleccionados()
        Try

            CompruebaResumenesLiqSeleccionados()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Posts the charge with the invoice date, lines and ticked summaries. Type 4 is sent in
    ''' domiciliation mode and 1 otherwise; the service's dataset replaces m_dSetResumenes.
    ''' </summary>
    Private Sub CobrarResumen()
        Dim bsCobrosPagos As CobrosPagos
        Dim iTipoCobro As Integer
        Try
            bsCobrosPagos = New CobrosPagos

            If m_bModoDomiciliacion Then
                iTipoCobro = 4


            Else
                iTipoCobro = 1
            End If

            ' The returned dataset must contain PodemosCobrar, Resumenes_Generados and
            ' Cobros_Resumen, which MenuCobrar reads next.
            m_dSetResumenes = bsCobrosPagos.CobrarResumenesLiquidacion(m_oForm.dtPickerFechaFactura.Value.ToShortDateString, m_dTableLineasCobro, m_dTableResumenes, EstadoDeUsuario.CodigoDelegacion, iTipoCobro, EstadoDeUsuario.UsuarioConectado)
            If m_bModoDomiciliacion Then
                ' In domiciliation mode the debit list is reloaded for the invoice date alone, so
                ' the new charge appears in it.
                BuscarDomiciliaciones("", m_oForm.dtPickerFechaFactura.Value, m_oForm.dtPickerFechaFactura.Value)

            End If

        Catch excepcionNegocio As BusinessException
            Throw excepcionNegocio
        Catch excp As LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        Finally
            bsCobrosPagos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the summaries grid from the last search. For a member, rows are appended to the local
    ''' table; in domiciliation mode the local table and entity list are rebuilt, so results replace
    ''' the previous ones.
    ''' </summary>
    Private Sub MostrarResumenesPendientesEntidad()
        Try

            ' Member rows accumulate: searching member 12 and then member 30 shows both sets in
            ' one grid.
            If Not m_iIdColegiado = -1 Then
                AñadirResumenesADatatableLocal()
                RellenarGridResumenesLiq(m_dTableResumenesLocal, m_bMultipleSeleccion)
            End If

            ' A fresh table here replaces the reference the grid was bound to, so only the current
            ' results appear.
            If m_bModoDomiciliacion Then
                Call CreaTablaResumenesLocal()
                m_ArrayEntidadesEnCobro.Clear()
                AñadirResumenesADatatableLocal()
                RellenarGridResumenesLiq(m_dTableResumenesLocal, m_bMultipleSeleccion)
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads domiciliation candidates of payment type 4 and status "Z" for the summary-number
    ''' filter and date range, and binds them to the domiciliations grid.
    ''' </summary>
    Private Sub BuscarDomiciliaciones(ByVal sNumLiq As String, ByVal dtFechaInicial As DateTime, ByVal dtfechafinal As DateTime)
        Dim bsCobros As CobrosPagos
        Dim iTipoCobroPago As Integer
        Try
            bsCobros = New CobrosPagos
            'Buscaremos los cobros pagos de cargo de tipo resumen generados
            'Buscamos los que no estén domiciliados ni cobrados
            iTipoCobroPago = 4
            m_dSetDomiciliaciones = bsCobros.dSetGetResumenesBusquedaGeneralCuentasBancariasParaDomiciliacion(sNumLiq, dtFechaInicial, dtfechafinal, "Z", iTipoCobroPago, EstadoDeUsuario.CodigoDelegacion)
            RellenarGridDomiciliaciones(m_dSetDomiciliaciones.Tables("Resumenes_Cuentas"))

        Catch excp As Generic.Log.LogSavedException
            ' Errors are shown here and not rethrown, so CobrarResumen and GenerarCSB carry on
            ' even when this reload fails.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            bsCobros = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the entity name from the first Nombre_Entidad row, or clears the box when no row came
    ''' back; without a member the box is left alone.
    ''' </summary>
    Private Sub MostrarNombreEntidad()
        Try

            If Not m_iIdColegiado = -1 Then
                If m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows.Count > 0 Then
                    m_oForm.textboxNombre.Text = m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows(0).Item(NOMBRE)
                Else
                    m_oForm.textboxNombre.Text = ""
                End If
            End If

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most one summary ticked in domiciliation mode: on every other grid row ticked with
    ''' 1, while the chosen row is also 1, the tick is set to 0.
    ''' </summary>
    Private Sub CompruebaUnSoloResumenSeleccion(ByVal iFilaSeleccionada As Integer)
        Dim i As Integer
        Try
            ' Repaint totalling is paused while checkbox texts are rewritten, and then re-enabled.
            m_bLanzarEvento = False
            With m_oForm.GridResumenes
                For i = 1 To .Binder.RecordCount

                    If Not iFilaSeleccionada = i Then
                        ' Rows 1 to RecordCount are data rows (row 0 is the header), and the
                        ' checkbox is grid column 10. If the chosen row was just unticked, nothing
                        ' else changes.
                        If CDbl(.Item(i, iColumnsResumenes.seleccion + 1).Text) = 1 AndAlso .Item(i, iColumnsResumenes.seleccion + 1).Text = .Item(iFilaSeleccionada, iColumnsResumenes.seleccion + 1).Text Then
                            .Item(i, iColumnsResumenes.seleccion + 1).Text = 0
                        End If
                    End If
                Next
            End With
            m_bLanzarEvento = True

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Warns once per search when the member's Id_Estatus_Pagos value is 2; each part of the
    ''' condition guards the next read.
    ''' </summary>
    Private Sub AvisarMorosidad()
        Try
            If Not m_iIdColegiado = -1 AndAlso _
                Not m_dSetResumenes Is Nothing AndAlso _
                Not m_dSetResumenes.Tables(NOMBRE_ENTIDAD) Is Nothing AndAlso _
                m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows.Count > 0 AndAlso _
                m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows(0).Item(COLUMNA_ESTATUS_PAGOS) = 2 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMensajeColegiadoMoroso"))
            End If
        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the domiciliation candidates with a checkbox column. All columns are read-only except
    ''' the tick, ids and bank details are hidden, and the Csb column is shown.
    ''' </summary>
    Private Sub RellenarGridDomiciliaciones(ByVal dTable As DataTable)
        Dim gGrid As WinDataGrid
        Dim dColumn As DataColumn
        Dim info As GridStyleInfo

        Try

            gGrid = m_oForm.gridDomiciliaciones

            gGrid.SuspendLayout()
            gGrid.EnableAddNew = False
            gGrid.EnableEdit = True
            gGrid.EnableRemove = False

            ' Adds the tick column before binding so it appears at data position 21
            ' (iColumnsDom.Seleccion).
            Call AñadirColumnaSeleccion(dTable)
            gGrid.Bind(dTable)

            gGrid.SetColumnCellType(iColumnsDom.id_Resumen, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Id_colegiado, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Resumen_Num, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Nombre, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Canal, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Fecha, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Importe, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Seleccion, WinDataGrid.CellTypes.CheckBox)
            gGrid.SetColumnCellType(iColumnsDom.CuentaPago, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Estatus_Resumen, WinDataGrid.CellTypes.[Static])
            gGrid.SetColumnCellType(iColumnsDom.Csb, WinDataGrid.CellTypes.[Static])

            gGrid.Binder.InternalColumns.Item(iColumnsDom.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            gGrid.Binder.InternalColumns.Item(iColumnsDom.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE

            ' Grid columns use the +1 offset: this hides grid columns 1 to 3 (the three ids), and
            ' the later call hides Nif_Colegiado through Oficina.
            gGrid.SetColHidden(iColumnsDom.id_cobro_pago + 1, iColumnsDom.Id_Entidad_Colegiado + 1, True)
            gGrid.SetColHidden(iColumnsDom.Csb + 1, iColumnsDom.Csb + 1, False)
            gGrid.SetColHidden(iColumnsDom.CuentaPago + 1, iColumnsDom.CuentaPago + 1, True)
            gGrid.SetColHidden(iColumnsDom.Nif_Colegiado + 1, iColumnsDom.Oficina + 1, True)

            gGrid.AllowResizeToFit = False

            gGrid.SetColWidth(iColumnsDom.Id_colegiado + 1, iColumnsDom.Id_colegiado + 1, iColumnsDomWidth.id_Colegiado)
            gGrid.SetColWidth(iColumnsDom.Resumen_Num + 1, iColumnsDom.Resumen_Num + 1, iColumnsDomWidth.Resumen_Num)
            gGrid.SetColWidth(iColumnsDom.Importe + 1, iColumnsDom.Importe + 1, iColumnsDomWidth.importe)
            gGrid.SetColWidth(iColumnsDom.Nombre + 1, iColumnsDom.Nombre + 1, iColumnsDomWidth.Nombre)
            gGrid.SetColWidth(iColumnsDom.Canal + 1, iColumnsDom.Canal + 1, iColumnsDomWidth.Canal)
            gGrid.SetColWidth(iColumnsDom.Fecha + 1, iColumnsDom.Fecha + 1, iColumnsDomWidth.Fecha)
            gGrid.SetColWidth(iColumnsDom.Estatus_Resumen + 1, iColumnsDom.Estatus_Resumen + 1, iColumnsDomWidth.Estatus_Resumen)
            gGrid.SetColWidth(iColumnsDom.Seleccion + 1, iColumnsDom.Seleccion + 1, iColumnsDomWidth.Seleccion)
            gGrid.SetColWidth(iColumnsDom.Csb + 1, iColumnsDom.Csb + 1, iColumnsDomWidth.Csb)
            gGrid.SetColWidth(iColumnsDom.CuentaPago + 1, iColumnsDom.CuentaPago + 1, iColumnsDomWidth.CuentaPago)
            gGrid.SetColWidth(iColumnsDom.Documento + 1, iColumnsDom.Documento + 1, iColumnsDomWidth.Documento)
            ' The invoice number column reuses the document column width.
            gGrid.SetColWidth(iColumnsDom.Num_factura + 1, iColumnsDom.Num_factura + 1, iColumnsDomWidth.Documento)

            gGrid.Properties.RowHeaders = True

            gGrid.Refresh()

            gGrid.ResumeLayout()
            gGrid = Nothing


        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Sets the controls for an open charge. Amount boxes stay display-only, search is on, charging
    ''' waits for HabilitarCobro, and the posted-charge actions in group 1 are off.
    ''' </summary>
    Private Sub ControlesModoEdicion()
        Try

            If m_bModoDomiciliacion Then
                ModoDomiciliacion()
            End If

            m_oForm.textboxNombre.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textBoxImporteTotal.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxImporteAnticipos.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxPendiente.ChangeDisplayMode(DisplayModes.View)
            m_oForm.TextBoxImporteCobro.ChangeDisplayMode(DisplayModes.View)
            ' The New charge item exists only outside domiciliation mode.
            If Not m_bModoDomiciliacion Then
                WinMenuNuevoCobro.Enabled = True
            End If
            WinMenuBuscarResumenes.Enabled = True
            WinMenuCobrar.Enabled = False
            ' Group 1 is the charges menu; the items are reached by position, as listed in
            ' iItemsMenuCobros.
            m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.VerAsiento).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirResumen).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirFactura).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.EditarCuentaCobroColegiado).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.BorrarCobroColegiado).Enabled = False

            m_oForm.labelImporteAnticipos.Visible = False
            m_oForm.textboxImporteAnticipos.Visible = False

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Switches the whole form to edit mode and then adjusts the individual controls, inside one
    ''' layout suspension.
    ''' </summary>
    Private Sub ModoEdicion()
        Try

            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(DisplayModes.Edit)
            ControlesModoEdicion()
            m_oForm.ResumeLayout()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to view mode and then sets the menus for a posted or empty charge, inside
    ''' one layout suspension.
    ''' </summary>
    Private Sub ModoConsulta()
        Try

            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(DisplayModes.View)
            ControlesModoConsulta()
            m_oForm.ResumeLayout()

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Hides the member entry and name controls, since domiciliation searches do not use them.
    ''' </summary>
    Private Sub ModoDomiciliacion()
        Try

            m_oForm.labelEntidad.Visible = False
            m_oForm.textboxEntidad.Visible = False
            m_oForm.labelNombre.Visible = False
            m_oForm.textboxNombre.Visible = False

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clears the domiciliation results and resets the number filter and both dates to today.
    ''' </summary>
    Private Sub ResetDomiciliacionesRealizadas()
        Try

            If Not IsNothing(m_oForm.gridDomiciliaciones.Binder) AndAlso m_oForm.gridDomiciliaciones.Binder.RecordCount > 0 Then
                m_oForm.gridDomiciliaciones.Binder.RemoveRecords(0, m_oForm.gridDomiciliaciones.Binder.RecordCount - 1)
                ' The selection table is dropped only when the grid had records, so it is rebuilt
                ' on the next check.
                m_dTableDom = Nothing
            End If

            m_oForm.gridDomiciliaciones.Refresh()
            m_oForm.textboxLiq.Text = ""
            m_oForm.dtFechaInicial.Value = Now
            m_oForm.dtFechaFinal.Value = Now

        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the controls for a read-only charge: the lines grid becomes view-only, and the entries,
    ''' print, invoice and channel-edit items are enabled when a charge exists.
    ''' </summary>
    Private Sub ControlesModoConsulta()
        Try

            m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.View)
            If m_bModoDomiciliacion Then
                WinMenuBuscarResumenes.Enabled = True
            Else
                WinMenuBuscarResumenes.Enabled = False
                WinMenuNuevoCobro.Enabled = True
            End If

            WinMenuCobrar.Enabled = False
            ' In both branches the cancel item (position 4) is disabled.
            If m_bCobroExistente Then

                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.VerAsiento).Enabled = True
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirResumen).Enabled = True
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirFactura).Enabled = True

                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.EditarCuentaCobroColegiado).Enabled = True
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.BorrarCobroColegiado).Enabled = False


            Else
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.VerAsiento).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirResumen).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.ImprimirFactura).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.EditarCuentaCobroColegiado).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenuCobros.BorrarCobroColegiado).Enabled = False
            End If
            m_oForm.labelImporteAnticipos.Visible = False
            m_oForm.textboxImporteAnticipos.Visible = False


        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds a CSB file from the ticked domiciliations that pass the Csb filter. When the dialog
    ''' reports success, the summaries are marked with the yearly CSB counter and the list is
    ''' reloaded.
    ''' </summary>
    Private Sub GenerarCSB()
        Dim m_dSetCsb As DataSet
        Dim verificado As Integer
        Dim bsCobros As CobrosPagos
        Dim bsCobrosBus As CobrosPagos
        Dim oFormCsb As FormGeneracionCSB


        Try

            ' The filter builds a new m_dTableDom, which is why it can be added to the header
            ' dataset below without a copy.
            CompruebaCsbDomiciliacionesSeleccionadas()
            If Not m_dTableDom Is Nothing AndAlso m_dTableDom.Rows.Count > 0 Then
                bsCobrosBus = New CobrosPagos
                m_dSetCsb = bsCobrosBus.dSetGetNombeNifDireccionesEntidad(EstadoDeUsuario.CodigoDelegacion)
                ' The CSB form receives the entity's name, NIF and address tables together with
                ' the selected debits.
                m_dSetCsb.Tables.Add(m_dTableDom)

                oFormCsb = New FormGeneracionCSB(m_dSetCsb)
                oFormCsb.ChangeLanguage(ResourcesPool.Manager)
                oFormCsb.TipoCsb = FormGeneracionCSB.tiposCsb.Domiciliaciones
                oFormCsb.ShowDialog()

                ' sExito must be set and not -1 for the generation to count; anything else leaves
                ' the summaries unmarked.
                If Not oFormCsb.sExito Is Nothing AndAlso oFormCsb.sExito <> -1 Then
                    m_oForm.Cursor = Cursors.WaitCursor
                    verificado = oFormCsb.ContadorAnualCsb
                    m_oForm.Refresh()

                    bsCobros = New CobrosPagos
                    ' The counter reported by the dialog is stored on every selected summary by
                    ' the service.
                    bsCobros.ActualizaResumensEstatusCSBGenerado(m_dTableDom, verificado, EstadoDeUsuario.UsuarioConectado)
                    m_oForm.Refresh()
                    ' Reloads with the same filters, so the marked debits show their new state.
                    BuscarDomiciliaciones(m_oForm.textboxLiq.Text.Trim, m_oForm.dtFechaInicial.Value, m_oForm.dtFechaFinal.Value)
                    m_oForm.Refresh()
                    m_oForm.Cursor = Cursors.Default

                End If

                ' Disposed only after its results have been read.
                oFormCsb.Dispose()
            End If

        Catch excp As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excp.Message)
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_oForm.Cursor = Cursors.Default
            oFormCsb = Nothing
            bsCobros = Nothing
            bsCobrosBus = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Reapplies the localized tab title after a language change; the grids are relocalized when
    ''' they are refilled.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Dim pos As Integer

        Try
            EstableceTituloSolapa()
        Catch excp As Generic.Log.LogSavedException
            Throw excp
        Catch excp As Exception
            LogClient.SaveErrorInRemoteLogFile(excp)
            Throw New LogSavedException
        End Try
    End Sub

End Class
