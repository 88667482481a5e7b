' Drives a form for searching, generating, printing, confirming and collecting economic summaries
' (resúmenes, also called liquidaciones). It keeps a reference to the form, reacts to the form's
' events and to a three-group context menu that it builds itself. Searches run through
' ConsultarMostrarResumenes: ConsultarResumenes turns the filter controls into a call on
' ResumenesEconomicos, helper checks adjust the radio buttons, checkboxes and status combo from a
' one-row result, a selection column is appended, and the grid is bound. Actions first call
' CompruebaResumenesSeleccionados to copy the chosen rows into m_dTableResumenes, then pass that
' table or a grid row to a server component or to a child form raised through FormShow.
' ControlesModoEdicion then works out which controls and menu items apply, from the status combo
' and m_iIdColegiado. ChangeLanguage must load the lookup tables before the grid is filled, and
' m_bLanzarEvento mutes the status-combo handler while code sets the combo.
Imports Generic
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServicio
Imports Gui.Forms
Imports Generic.UtilityForms

Public Class FormGestionResumenesCode

#Region "Declaraciones"

    ''' <summary>
    ''' The form whose controls this class reads and writes; every handler and helper here works
    ''' through it rather than holding its own copy of the filter values.
    ''' </summary>
    Private m_oForm As FormGestionResumenes

#Region "Propiedades del menú contextual"
    ''' <summary>
    ''' Group of three context menus: Item(0) is search, Item(1) is print and view, Item(2) is
    ''' collect, confirm and pay. ControlesModoEdicion enables entries by position, so the order of
    ''' AddContextMenu and AddMenuItem calls in InitWinXPContextMenu must stay in step with the
    ''' itemsMenu enums below.
    ''' </summary>
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Exposes the menu group typed as a WinPanel. It returns whichever group InitWinXPContextMenu
    ''' created last, because that method replaces the instance assigned in the constructor.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Positions of the entries inside menu Item(0), in the order InitWinXPContextMenu adds them:
    ''' search, automatic generation, select all.
    ''' </summary>
    Private Enum itemsMenu0
        BuscarResumenes = 0
        GeneracionAutomaticaResumenes = 1
        SeleccionarResumenes = 2
    End Enum

    ''' <summary>
    ''' Positions inside menu Item(1): print summaries, discount invoice
    ''' (ResumenesFacturaDescuentos), view accounting entries (VerAsientos), view collection
    ''' (VerCobro).
    ''' </summary>
    Private Enum itemsMenu1
        ImprimirResumenes = 0
        ImprimirFactura = 1
        VerAsiento = 2
        VerCobro = 3
    End Enum

    ''' <summary>
    ''' Positions inside menu Item(2). Index 0 is wired to CobrarResumen and index 1 to
    ''' ConfirmarResumen. Index 2, named AbonarResumenes here, is the entry wired to
    ''' TransferirResumen. ControlesModoEdicion uses the literal indices 0 and 1 alongside this
    ''' enum.
    ''' </summary>
    Private Enum itemsMenu2
        CobrarResumen = 0
        ConfirmarResumenes = 1
        AbonarResumenes = 2
    End Enum

#End Region

    ''' <summary>
    ''' Lives only during CargarTablasTipos; its Finally block sets it back to Nothing once the
    ''' lookup tables are copied into m_dsetTipos.
    ''' </summary>
    Private m_oCache As CacheBDCliente
    ''' <summary>
    ''' Language-dependent lookup tables for summary statuses and operation channels, rebuilt by
    ''' CargarTablasTipos. CargarCombos binds the status combo to one of them and
    ''' RellenarGridResumenes binds the channel column to the other, so both fail if ChangeLanguage
    ''' has not run first.
    ''' </summary>
    Private m_dsetTipos As Data.DataSet
    ''' <summary>
    ''' Working table of the summaries chosen for an action. CreaTablaResumenes rebuilds it empty
    ''' each time CompruebaResumenesSeleccionados runs, and it is then handed to FormPago,
    ''' FormCobro, ConfirmarResumenesLiquidacion and the print loops. Form_Load also binds an empty
    ''' instance to the grid when no launch parameters are given.
    ''' </summary>
    Private m_dTableResumenes As Data.DataTable
    ''' <summary>
    ''' Result of the last search or automatic generation. Its table Resumenes_Generados is what the
    ''' grid is bound to, and the selection column the grid shows is read back from here by
    ''' CompruebaResumenesSeleccionados.
    ''' </summary>
    Friend m_dSetResumenes As Data.DataSet

    Private m_WXPContextMenuGroup As Gui.Forms.WinPanel

    ''' <summary>
    ''' -1 means no colegiado filter. ConsultarResumenes resets it to -1 on every search and fills
    ''' it from textboxColegiado only when that text is numeric. A search by summary number forces
    ''' it back to -1, which changes the branch ControlesModoEdicion takes.
    ''' </summary>
    Private m_iIdColegiado As Integer
    ''' <summary>
    ''' Launch parameters copied from the form in Form_Load; iTipoCobroPago decides which radio
    ''' button starts checked when the form opens for one colegiado.
    ''' </summary>
    Private m_iTipoCobroPago As Integer
    Private m_sNumLiquidacion As String
    Private m_sEstatusLiquidacion As String
    ''' <summary>
    ''' True: actions take every ticked row of the result. False: they take only the grid's current
    ''' row. ControlesModoEdicion sets it to False only for provisional status with a colegiado
    ''' filter.
    ''' </summary>
    Private m_bSeleccionMultiple As Boolean
    ''' <summary>
    ''' Set at the end of Form_Load. ChangeLanguage uses it to keep the status the user had chosen
    ''' instead of falling back to provisional when the combo is rebound.
    ''' </summary>
    Private m_bFormLoad As Boolean
    ''' <summary>
    ''' When False, comboEstatus_SelectedValueChanged does nothing. Form_Load and ChangeLanguage
    ''' clear it while they set the combo themselves, so that intermediate values do not toggle the
    ''' radio buttons and checkboxes.
    ''' </summary>
    Private m_bLanzarEvento As Boolean

    ''' <summary>
    ''' Language the lookup tables were last loaded in. ChangeLanguage compares it with the current
    ''' language to decide whether to reload.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Child forms (print preview, FormCobro, FormPago) are not shown here. They are handed to
    ''' whoever handles this event, with bTieneHijos passed as True in every raise below.
    ''' </summary>
    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    Public Event FormShow As FormShowEventHandler

    ' Constantes para dataset de resultados
    Private Const CONCEPTOS_ECONOMICOS_ENTIDAD As String = "Conceptos_Economicos_Entidad"
    ''' <summary>
    ''' Name of the table inside every dataset returned by the server calls; all row and column
    ''' access on m_dSetResumenes goes through it.
    ''' </summary>
    Private Const RESUMENES_GENERADOS As String = "Resumenes_Generados"
    Private Const NOMBRE As String = "Nombre"
    Private Const TIPOS_CONCEPTOS_ECONOMICOS As String = "Tipos_Conceptos_Economicos"
    Private Const TIPOS_RESUMENES_ECONOMICOS_ESTATUS As String = "Tipos_Resumenes_Economicos_Estatus"
    Private Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"
    Private Const ID_ESTATUS_RESUMEN As String = "Id_Estatus"
    Private Const TIPOS_CANAL As String = "Tipos_Canales_Operaciones"
    Private Const ID_CANAL As String = "Id_Canal"

    Private Const ID_ENTIDAD_TORTAFEN As String = "0"
    ''' <summary>
    ''' Display format for the Importe column: a value of 1234.5 is shown as 1,234.50, with
    ''' separators following the current culture.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    Private Const FORMATO_GRID_CELDA_DATE As String = "dd-MM-yy"

    ' Códigos de estatus del resumen
    Private Const CODIGO_ESTATUS_RESUMEN_PROVISIONAL As String = "P"
    ''' <summary>
    ''' These codes are compared with comboEstatus.SelectedValue and with the Estatus_Resumen
    ''' column. Form_Load, ConfirmarResumen and ActualizaControlesBusquedaPorCodigoLiquidacion also
    ''' use the literals "P", "C", "Z" and "T", which must stay equal to these constants.
    ''' </summary>
    Private Const CODIGO_ESTATUS_RESUMEN_CONFIRMADO As String = "C"
    Private Const CODIGO_ESTATUS_RESUMEN_COBRADO As String = "Z"
    Private Const CODIGO_ESTATUS_RESUMEN_TRANSFERIDO As String = "T"

    ' Enumeradores y constantes
    Private Enum iTipoCobroPago
        ''' <summary>
        ''' Cobro is passed to the server as the iCoaRele filter. The transfer case in
        ''' ConsultarResumenes sends -1 rather than Pago, and Pago is only compared in Form_Load.
        ''' </summary>
        Cobro = 1
        Pago = 2
    End Enum

    Private Const COLEGIADO As Integer = 1
    Private Const ENCARGANTE As Integer = 2
    ''' <summary>
    ''' Resource keys, not message text; each handler passes one to ResourcesPool.GetString to pick
    ''' the error caption it shows.
    ''' </summary>
    Private Const m_MESSAGE_CONFIRMAR_ERROR As String = "TextConfirmarResumenError"
    Private Const m_MESSAGE_VERASIENTOS_ERROR As String = "TextVerAsientosError"
    Private Const m_MESSAGE_IMPRIMIRLIQUIDACION_ERROR As String = "TextImprimirLiquidacionError"
    Private Const m_MESSAGE_IMPRIMIRFACTURA_ERROR As String = "TextImprimirFacturaError"

    ''' <summary>
    ''' Ordinal positions of the columns in Resumenes_Generados, with Seleccion at 9 being the
    ''' column AñadirColumnaSeleccion appends after the nine server columns. Grid columns are these
    ''' values plus one. For example Id_Resumen (0) is grid column 1, which is why VerAsientos and
    ''' VerCobro read column 1 for the summary id and column 4 for the colegiado.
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
        id_canal = 8
        Seleccion = 9
    End Enum

    ''' <summary>
    ''' Pixel widths applied by RellenarGridResumenes to the visible grid columns; Seleccion gets
    ''' its width only in multiple-selection mode.
    ''' </summary>
    Private Enum iColumnsResumenesWidth
        Resumen_Num = 80
        id_Colegiado = 50
        Nombre = 180
        importe = 80
        Descripcion = 180
        Fecha = 80
        Seleccion = 20
        Estatus_Resumen = 20
        canal = 100
    End Enum

#End Region

#Region " Funciones Públicas "

    ''' <summary>
    ''' Stores the form, builds the context menus and records the language in force. The language
    ''' lookup tables are not loaded here but in ChangeLanguage, which runs the first time
    ''' regardless of this value because m_bLenguajeCargado starts False.
    ''' </summary>
    Sub New(ByRef frmForm As FormGestionResumenes)
        Try
            m_oForm = frmForm

            m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

            InitWinXPContextMenu()

            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

        Catch Exc As Generic.Log.LogSavedException
            ' Error convention used throughout: a LogSavedException has already been written to
            ' the remote log and is rethrown as is. Any other exception is logged once here and
            ' replaced by a bare LogSavedException, so callers up the chain do not log it again.
            ' Menu handlers end the chain by showing a message instead of rethrowing.
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the summary-number box runs the same search as the menu's search entry. The query
    ''' must run before ControlesModoEdicion, because that method reads the m_iIdColegiado value
    ''' ConsultarResumenes has just set.
    ''' </summary>
    Friend Sub textboxNumliq_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                ConsultarMostrarResumenes()
                ' Personalizar contenido de contenextual en funcion del botón pulsado(cobrar/pagar)
                ControlesModoEdicion()
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same Enter-to-search behaviour for the entity box: query first, then refresh the controls
    ''' and menu entries for the resulting status and colegiado.
    ''' </summary>
    Friend Sub textboxEntidad_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                ConsultarMostrarResumenes()
                ' Personalizar contenido de contenextual en funcion del botón pulsado(cobrar/pagar)
                ControlesModoEdicion()
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same Enter-to-search behaviour for the colegiado box. A non-numeric entry is ignored by
    ''' ConsultarResumenes, so the search then runs without a colegiado filter.
    ''' </summary>
    Friend Sub textboxColegiado_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                ConsultarMostrarResumenes()
                ' Personalizar contenido de contenextual en funcion del botón pulsado(cobrar/pagar)
                ControlesModoEdicion()
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the invoice-number checkbox only when a summary number is typed and the status is
    ''' transferred, confirmed or collected. For example, typing a number while the combo is on
    ''' provisional hides it. ConsultarResumenes only honours that checkbox in number searches.
    ''' </summary>
    Friend Sub textboxNumLiquidacion_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If m_oForm.textboxNumLiquidacion.Text.Trim <> "" Then
                If (m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_TRANSFERIDO Or m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_CONFIRMADO Or m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_COBRADO) Then
                    m_oForm.CheckBoxNumFactura.Visible = True
                Else
                    m_oForm.CheckBoxNumFactura.Visible = False
                End If
            Else
                m_oForm.CheckBoxNumFactura.Visible = False
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to status changes only while m_bLanzarEvento is True. Provisional shows the
    ''' collect/transfer radio buttons and hides the invoice checkbox. Any other status hides the
    ''' radio buttons and shows the invoice checkbox when a number is typed, otherwise leaving it as
    ''' it was.
    ''' </summary>
    Friend Sub comboEstatus_SelectedValueChanged()
        Try
            If m_bLanzarEvento = True Then

                If m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL Then
                    m_oForm.radioCobrar.Visible = True
                    m_oForm.radioTransferir.Visible = True
                    m_oForm.CheckBoxNumFactura.Visible = False
                Else
                    m_oForm.radioCobrar.Visible = False
                    m_oForm.radioTransferir.Visible = False
                    'EXT200709
                    If (m_oForm.textboxNumLiquidacion.Text.Trim <> "") Then
                        m_oForm.CheckBoxNumFactura.Visible = True
                    End If

                End If

                ' The domiciliation checkbox is offered only for provisional and collected
                ' summaries. ConsultarResumenes ignores its ticked state whenever it is hidden.
                If (m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL Or m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_COBRADO) Then
                    m_oForm.CheckBoxDomiciliado.Visible = True
                Else
                    m_oForm.CheckBoxDomiciliado.Visible = False
                End If
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the form in one of three launch modes: no colegiado and no number shows an empty
    ''' grid; a summary number shows that summary; a colegiado shows its provisional summaries.
    ''' m_bLanzarEvento is cleared first, so the status ResetForm sets does not run the combo
    ''' handler.
    ''' </summary>
    Friend Sub Form_Load()
        Try
            m_bLanzarEvento = False

            ' Establecer el estado incial del formulario
            ResetForm()
            ' Read after ResetForm because ResetForm sets m_iIdColegiado to -1; reading first
            ' would lose the launch colegiado.
            m_iIdColegiado = m_oForm.IdColegiado
            m_iTipoCobroPago = m_oForm.iTipoCobroPago
            m_sNumLiquidacion = m_oForm.sNumLiquidacion
            m_sEstatusLiquidacion = m_oForm.EstatusLiquidacion
            ' Si parámetros de lanzamiento -> Visualización predefinida
            If (m_iIdColegiado = -1 And m_sNumLiquidacion = "") Then
                ' Consultar todos los resúmenes (fondo gris)
                ' Recupera los resúmenes de la BBDD
                CreaTablaResumenes()
                ' Añade una columna de selección en la tabla de resúmenes
                AñadirColumnaSeleccion(m_dTableResumenes)
                ' Rellena el grid de resúmenes
                RellenarGridResumenes(m_dTableResumenes)
            ElseIf m_sNumLiquidacion <> "" Then
                ' Acceder desde buscar liquidacion
                m_oForm.textboxNumLiquidacion.Text = m_sNumLiquidacion
                ' Events are switched on before setting the launch status, so
                ' comboEstatus_SelectedValueChanged applies the radio-button and invoice-checkbox
                ' visibility for that status. Dates are then turned off so the number alone
                ' selects the summary.
                m_bLanzarEvento = True
                m_oForm.comboEstatus.SelectedValue = m_sEstatusLiquidacion
                m_oForm.checkboxFechas.Checked = False
                ' Consultar y mostrar los resúmenes
                ConsultarMostrarResumenes()
            Else
                ' Acceder desde Colegiado
                ' Si viene informado el id_colegiado -> Presentar los resúmenes provisionales del mismo
                ' Estableer el colegiado y el estado
                If (m_iIdColegiado <> -1) Then
                    ' The integer goes into the text box so ConsultarResumenes reads it back as
                    ' the colegiado filter. Status is forced to provisional, and the radio button
                    ' follows the launch type: 1 ticks collect, 2 ticks transfer, and any other
                    ' value leaves both as they are.
                    m_oForm.textboxColegiado.Text = m_iIdColegiado
                    m_oForm.comboEstatus.SelectedValue = "P"
                    If m_iTipoCobroPago = iTipoCobroPago.Cobro Then
                        ' Radiobuttons
                        m_oForm.radioCobrar.Checked = True
                    ElseIf m_iTipoCobroPago = iTipoCobroPago.Pago Then
                        m_oForm.radioTransferir.Checked = True
                    End If
                    m_oForm.checkboxFechas.Checked = False
                End If
                ' Consultar y mostrar los resúmenes
                ConsultarMostrarResumenes()
            End If

            ' Runs for all three launch modes. It switches the form to edit mode and applies
            ' ControlesModoEdicion for whatever status and colegiado the load left in place.
            ModoEdicion()

            ' Both flags are set only after the load succeeds. If an exception escapes earlier
            ' they stay False, and ChangeLanguage keeps treating the form as not loaded.
            m_bLanzarEvento = True
            m_bFormLoad = True

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region " Métodos privados de los eventos de las propiedades menus contextuales "

    ''' <summary>
    ''' Asks for the period and summary date, generates summaries on the server and shows the
    ''' generated set preselected. With radioMinutas checked, it calls
    ''' GeneracionAutomaticaResumenesConMinutaTortafen and keeps rows with Importe of zero or
    ''' less. Otherwise it calls GeneracionAutomaticaResumenesDomiciliacion and keeps rows of
    ''' zero or more.
    ''' </summary>
    Private Sub GeneracionAutomaticaResumenes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The dialog's values are read into locals before Dispose, because the date pickers and
        ' radio buttons belong to the disposed dialog.
        Dim bMinutas As Boolean
        Dim dFechaFinal, dFechaInicial, dFechaResumen As Date
        Dim oFormGeneracion As FormGeneracionAutomatica
        Dim oResumenesEconomicos As ResumenesEconomicos

        Try
            oFormGeneracion = New FormGeneracionAutomatica

            If oFormGeneracion.ShowDialog = DialogResult.OK Then
                m_oForm.Refresh()

                ' Recuperar los datos introducidos
                dFechaInicial = oFormGeneracion.dtFechaInicial.Value
                dFechaFinal = oFormGeneracion.dtFechaFinal.Value
                dFechaResumen = oFormGeneracion.dtFechaResumen.Value
                bMinutas = oFormGeneracion.radioMinutas.Checked
                oFormGeneracion.Dispose()

                ' Establecer los filtros del formulario
                m_oForm.dtFechaInicial.Value = dFechaResumen
                m_oForm.dtFechaFinal.Value = dFechaResumen
                m_oForm.checkboxFechas.Checked = True
                m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
                m_oForm.Refresh()

                oResumenesEconomicos = New ResumenesEconomicos

                ' The radio button is set before ControlesModoEdicion runs at the end. Transfer
                ' mode enables the confirm entry and the select-all entry, while collect mode,
                ' with domiciliation ticked, enables the collect entry instead.
                If bMinutas Then
                    m_oForm.radioTransferir.Checked = True
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageProcesoGeneracionAutomatica"))
                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()
                    m_dSetResumenes = oResumenesEconomicos.GeneracionAutomaticaResumenesConMinutaTortafen(dFechaInicial, dFechaFinal, EstadoDeUsuario.CodigoDelegacion, dFechaResumen, EstadoDeUsuario.UsuarioConectado)
                    ' The selection column must exist before SeleccionarResumenesTransferir or
                    ' SeleccionarResumenesDomiciliar writes to index 9. The grid is then bound to
                    ' this generated set rather than to a fresh query.
                    AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
                    SeleccionarResumenesTransferir()
                Else
                    m_oForm.radioCobrar.Checked = True
                    m_oForm.CheckBoxDomiciliado.Checked = True
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageProcesoGeneracionAutomaticaDomiciliaciones"))
                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()
                    m_dSetResumenes = oResumenesEconomicos.GeneracionAutomaticaResumenesDomiciliacion(dFechaInicial, dFechaFinal, EstadoDeUsuario.CodigoDelegacion, dFechaResumen, EstadoDeUsuario.UsuarioConectado)
                    AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
                    SeleccionarResumenesDomiciliar()
                End If

                ' Rellena el grid de resúmenes
                RellenarGridResumenes(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
                ControlesModoEdicion()
                m_oForm.Cursor = Cursors.Default
            Else
                oFormGeneracion.Dispose()
            End If

        Catch Exc As Generic.Log.LogSavedException
            ' Both handlers reset the cursor because the wait cursor is set partway through;
            ' errors end here as messages and are not rethrown.
            m_oForm.Cursor = Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Ticks the selection column of every row of the current result that is not marked Deleted.
    ''' Deleted rows are skipped because reading or writing a field of a deleted DataRow throws.
    ''' With no result yet, it does nothing.
    ''' </summary>
    Private Sub SeleccionarResumenes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer

        Try
            If Not IsNothing(m_dSetResumenes) Then
                For i = 0 To m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count - 1
                    ' Marcar como seleccionados los resúmenes no borrados
                    If Not m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).RowState = DataRowState.Deleted Then
                        m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(iColumnsResumenes.Seleccion) = 1
                    End If
                Next
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry for searching. Unlike the key handlers, it ends the error chain here by showing
    ''' the message.
    ''' </summary>
    Private Sub MenuBuscarResumenes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Llamada al método para consultar y mostrar los resúmenes
            ConsultarMostrarResumenes()
            ' Personalizar contenido de contenextual en funcion del botón pulsado(cobrar/pagar)
            ControlesModoEdicion()

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the accounting entries of the grid's current summary in a modal FormAsientos. When the
    ''' current row index is -1 or the header row 0, the current cell is moved to row 1, so with
    ''' nothing selected the first summary is used. The id is parsed from grid column 1, which is
    ''' Id_Resumen.
    ''' </summary>
    Private Sub VerAsientos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim dSet As Data.DataSet
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim oformAsientos As FormAsientos

        Try
            oResumenesEconomicos = New ResumenesEconomicos

            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Or m_oForm.GridResumenes.CurrentCell.RowIndex = 0 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                dSet = oResumenesEconomicos.dsetGetResumenAsientos(CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 1).Text))
                oformAsientos = New FormAsientos(dSet)
                oformAsientos.ShowDialog()
                oformAsientos.Dispose()
            End If

        Catch Exc As Generic.Log.LogSavedException
            ' The caption comes from the view-entries resource key, so the user sees which action
            ' failed rather than the generic error.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_VERASIENTOS_ERROR), Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_VERASIENTOS_ERROR))
        Finally
            oResumenesEconomicos = Nothing
            oformAsientos = Nothing
            dSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry for printing summaries. It delegates to VerResumenes, which rethrows, and turns
    ''' any failure into the print-liquidation error message.
    ''' </summary>
    Private Sub ImprimirResumenes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            VerResumenes()
        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_IMPRIMIRLIQUIDACION_ERROR), Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_IMPRIMIRLIQUIDACION_ERROR))
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Procedimiento para imprimir las facturas de los resumenes 
    ''' seleccionados
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub ResumenesFacturaDescuentos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' One server call per selected summary. Summaries whose Facturas table comes back empty
        ' are left out, so three selected summaries with one invoice produce a preview of one
        ' document.
        Dim dSet As Data.DataSet
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim oContenidoFactura As ContenidoInformesImpresion
        Dim oIP As InformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim alResumenes As ArrayList
        Dim i As Integer

        Try
            alResumenes = New ArrayList
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                ' Rebuilds m_dTableResumenes from the ticked rows, or from the current row in
                ' single-selection mode, before the loop reads Id_Resumen from it.
                CompruebaResumenesSeleccionados()

                If m_dTableResumenes.Rows.Count > 0 Then

                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()

                    For i = 0 To m_dTableResumenes.Rows.Count - 1
                        oResumenesEconomicos = New ResumenesEconomicos
                        dSet = oResumenesEconomicos.dSetGetResumenFacturaImpresionInfo(CInt(m_dTableResumenes.Rows(i).Item("Id_Resumen")), _
                                                             EstadoDeUsuario.CodigoDelegacion, Generic.Resources.ResourcesPool.ActualLanguage, EstadoDeUsuario.UsuarioConectado)
                        If dSet.Tables("Facturas").Rows.Count > 0 Then
                            dSet.DataSetName = "FACTURA DE DESCUENTOS"
                            oContenidoFactura = New ContenidoInformesImpresion(dSet)
                            alResumenes.Add(oContenidoFactura)
                        End If
                    Next

                    ' The preview is built from the InformesImpresion printer settings and handed
                    ' out through FormShow. After the raise returns, the preview's
                    ' OldPrinterSettings are copied back onto the document.
                    If (alResumenes.Count > 0) Then
                        oIP = New InformesImpresion(alResumenes)

                        With oIP

                            oFormPrintPreview = New FormPrintPreviewEvlaRex(.PrinterSettings, True, True, True, True)
                            With oFormPrintPreview
                                .Document = oIP

                                RaiseEvent FormShow(oFormPrintPreview, True)

                            End With

                            oIP.PrinterSettings = oFormPrintPreview.OldPrinterSettings
                        End With
                    Else
                        ' No selected summary had an invoice, so no preview is opened and the user
                        ' is told instead.
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNoHayFacturas"))
                    End If

                    m_oForm.Cursor = Cursors.Default
                    m_oForm.Refresh()

                Else
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            m_oForm.Cursor = Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_IMPRIMIRFACTURA_ERROR), Exc.Message)
        Catch Exc As Exception
            m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_IMPRIMIRFACTURA_ERROR))
        Finally
            oResumenesEconomicos = Nothing
            alResumenes = Nothing
            oContenidoFactura = Nothing
            oIP = Nothing
            oFormPrintPreview = Nothing
            dSet = Nothing
        End Try

    End Sub

    Private Sub ResumenesSobres(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try


        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens FormCobro for the grid's current summary, passing the id (grid column 1), the
    ''' colegiado (column 4) and the name text (column 5). As elsewhere, a current row of -1 is
    ''' moved to the first data row first.
    ''' </summary>
    Private Sub VerCobro(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oFormCobro As FormCobro
        Try
            ' Comprobar que existen resúmenes a cobrar
            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' The constructor gets values parsed from displayed cell text. For example, a
                ' current row showing id 12 and colegiado 340 passes 12, 340 and that row's Nombre
                ' text.
                oFormCobro = New FormCobro(CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 1).Text), CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 4).Text), m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 5).Text)
                RaiseEvent FormShow(oFormCobro, True)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub AnularPagoLiquidacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iIdResumen As Integer
        Dim sNumResumen As String
        Dim oResumenesEconomicos As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Try

            ' Si no existen liquidaciones salir
            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' Recuperar el id del resumen sobre el que se ha pulsado
                iIdResumen = CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 1).Text)
                sNumResumen = m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 3).Text
                If WinMsgForm.ShowQuestion("Liq. " & sNumResumen & ": " & Generic.Resources.ResourcesPool.GetString("TextMessagePreguntarAnularPagoLiquidacion"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    oResumenesEconomicos = New ResumenesEconomicos

                    If oResumenesEconomicos.BorrarLiquidacion(iIdResumen, EstadoDeUsuario.UsuarioConectado) Then
                        WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessagePagoLiquidacionAnulado"))
                    End If

                    'Se vuelven a Consultar:
                    ConsultarMostrarResumenes()
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            oResumenesEconomicos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Collects the selection and hands m_dTableResumenes to FormPago through FormShow. The table
    ''' holds whatever CompruebaResumenesSeleccionados put in it, including zero rows when nothing
    ''' is ticked.
    ''' </summary>
    Private Sub TransferirResumen(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oFormpago As FormPago
        Try
            CompruebaResumenesSeleccionados()

            oFormpago = New FormPago(m_dTableResumenes)
            RaiseEvent FormShow(oFormpago, True)

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Confirms the selected summaries on the server with a date typed by the user. On success it
    ''' switches the status filter to confirmed and searches again, so the grid shows the summaries
    ''' just confirmed.
    ''' </summary>
    Private Sub ConfirmarResumen(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim oCobrosPagos As SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos
        Dim fecha As String
        Dim dFechaCx As Date
        Try
            Try
                dFechaCx = System.Configuration.ConfigurationSettings.AppSettings("FechaMaximaCobroCX")
            Catch ex As Exception
                dFechaCx = CDate("01/01/2008")
            End Try

            ' Comprobar que existen resúmenes a confirmar
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                CompruebaResumenesSeleccionados()

                ' Pedir la fecha para la confirmación
                fecha = PedirFecha()
                If IsDate(fecha) Then
                    oCobrosPagos = New ComponentesDeServidor.GestionEconomica.CobrosPagos
                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()
                    ' The typed date is parsed and reformatted as a short date string before being
                    ' sent. Setting the combo to confirmed with events on also runs
                    ' comboEstatus_SelectedValueChanged, and then ConsultarMostrarResumenes and
                    ' ControlesModoEdicion refresh the grid and menu for the new status.
                    If oCobrosPagos.ConfirmarResumenesLiquidacion(m_dTableResumenes, CDate(fecha).ToShortDateString, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado) Then
                        m_oForm.comboEstatus.SelectedValue = "C"
                        ConsultarMostrarResumenes()
                        ControlesModoEdicion()
                    Else
                        'Fecha no superior a la última fecha de factura confirmada para algún resumen
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageFechaAnteriorUltimaFactura"))

                    End If
                    m_oForm.Cursor = Cursors.Default
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            m_oForm.Cursor = Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_ERROR), Exc.Message)
        Catch Exc As Exception
            m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_ERROR), Exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Two collection modes. Without domiciliation, FormCobro is built from the colegiado in grid
    ''' column 4 of the current row. With domiciliation ticked, it receives the whole selected
    ''' table. The selection is rebuilt in both cases before the form is raised.
    ''' </summary>
    Private Sub CobrarResumen(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oFormCobro As FormCobro
        Try

            ' Comprobar que existen resúmenes a cobrar
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                CompruebaResumenesSeleccionados()

                If Not m_oForm.CheckBoxDomiciliado.Checked Then
                    oFormCobro = New FormCobro(CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 4).Text))
                Else
                    oFormCobro = New FormCobro(m_dTableResumenes)
                End If

                RaiseEvent FormShow(oFormCobro, True)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos auxiliares para consultar, mostrar y rellenar con resúmenes"
    ''' <summary>
    ''' The order matters. The query fills m_dSetResumenes; the three checks read its single row to
    ''' align radio buttons, domiciliation and status; the selection column is appended before
    ''' binding, so the grid gets its check column at index 9. Each query returns a new dataset, so
    ''' the column is added once per table.
    ''' </summary>
    Private Sub ConsultarMostrarResumenes()
        Try
            ' Recupera los resúmenes de la BBDD
            ConsultarResumenes()

            ' Comprobar y establecer el imp pdte cobro/pagar de la liquidación provisional
            CompruebaSignoImporteLiquidacionProvisional()

            ' Comprobar canal
            CompruebaCanalLiquidacion()

            ' Comprueba si se ha realizado una búsqueda por código de liquidación
            ' para actualizar los controles en consecuencia
            ActualizaControlesBusquedaPorCodigoLiquidacion()

            ' Añade una columna de selección en la tabla de resúmenes
            If Not IsNothing(m_dSetResumenes) Then
                AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))

                ' Rellena el grid de resúmenes
                RellenarGridResumenes(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds one LIQUIDACION DE HONORARIOS document per selected summary and shows them together
    ''' in one preview. Unlike the invoice print, no summary is skipped. Errors reset the cursor and
    ''' are rethrown for ImprimirResumenes to report.
    ''' </summary>
    Private Sub VerResumenes()
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim alResumenes As ArrayList
        Dim oContenidoInforme As ContenidoInformesImpresion
        Dim dSet As Data.DataSet
        Dim oInformesImpresion As InformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim i As Integer

        Try
            alResumenes = New ArrayList

            ' Comprueba que existan liquidaciones
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then


                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    'no hay fila seleccionada
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                CompruebaResumenesSeleccionados()

                If m_dTableResumenes.Rows.Count > 0 Then

                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()

                    For i = 0 To m_dTableResumenes.Rows.Count - 1
                        oResumenesEconomicos = New ResumenesEconomicos

                        ' Obtiene el dataset de impresión para una liquidación seleccionada
                        dSet = oResumenesEconomicos.dSetGetResumenImpresionInfo(CInt(m_dTableResumenes.Rows(i).Item("Id_Resumen")), _
                              EstadoDeUsuario.CodigoDelegacion, Generic.Resources.ResourcesPool.ActualLanguage)

                        dSet.DataSetName = "LIQUIDACION DE HONORARIOS"

                        oContenidoInforme = New ContenidoInformesImpresion(dSet)

                        alResumenes.Add(oContenidoInforme)

                    Next

                    oInformesImpresion = New InformesImpresion(alResumenes)

                    With oInformesImpresion

                        oFormPrintPreview = New FormPrintPreviewEvlaRex(.PrinterSettings, True, True, True, True)
                        With oFormPrintPreview
                            .Document = oInformesImpresion

                            RaiseEvent FormShow(oFormPrintPreview, True)
                        End With

                        oInformesImpresion.PrinterSettings = oFormPrintPreview.OldPrinterSettings

                    End With

                Else
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))
                End If

                m_oForm.Cursor = Cursors.Default
                m_oForm.Refresh()


            End If

        Catch Exc As Generic.Log.LogSavedException
            m_oForm.Cursor = Cursors.Default
            Throw Exc
        Catch Exc As Exception
            m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oResumenesEconomicos = Nothing
            alResumenes = Nothing
            oContenidoInforme = Nothing
            oInformesImpresion = Nothing
            oFormPrintPreview = Nothing
            dSet = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Translates the filter controls into a server query. A search by summary number overrides
    ''' every other filter; the collect/transfer radio buttons only filter provisional searches
    ''' without colegiado or number. When the status combo has no selected value, a shorter overload
    ''' is called with only colegiado, delegation and dates.
    ''' </summary>
    Private Sub ConsultarResumenes()
        Dim blnFechas As Boolean
        Dim dFechaInicial, dFechaFinal As DateTime
        Dim iIdColegiado As Integer
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim sEstado As String
        Dim iCoaRele As Integer
        Dim bDomiciliado As Boolean
        Dim bPagCheckNumFactura As Boolean

        Try
            ' Start with no colegiado, any status and iCoaRele 0 (no collect/transfer filter), so
            ' each search begins clean and leftovers from the previous one do not apply.
            oResumenesEconomicos = New ResumenesEconomicos

            ' Consultar las liquidaciones
            iIdColegiado = -1
            sEstado = ""
            m_iIdColegiado = -1
            iCoaRele = 0
            ' Comprobar si es necesario consultar por fecha
            If m_oForm.checkboxFechas.Checked Then
                dFechaInicial = m_oForm.dtFechaInicial.Value
                dFechaFinal = m_oForm.dtFechaFinal.Value
            End If
            ' Obtiene el idcolegiado
            If m_oForm.textboxColegiado.Text.Trim <> "" AndAlso IsNumeric(m_oForm.textboxColegiado.Text.Trim) Then
                iIdColegiado = m_oForm.textboxColegiado.Text.Trim
                m_iIdColegiado = iIdColegiado
            End If

            ' Estado del resumen
            If m_oForm.comboEstatus.Text <> "" Then
                sEstado = m_oForm.comboEstatus.SelectedValue
            Else
                If iIdColegiado = -1 Then
                    m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL

                Else
                    m_oForm.checkboxFechas.Checked = True
                    m_oForm.textboxNumLiquidacion.Text = ""
                End If
            End If

            If Not m_oForm.checkboxFechas.Checked Then
                blnFechas = False
            Else
                blnFechas = True
            End If

            ' Consultar las domiciliaciones bancarias
            If m_oForm.CheckBoxDomiciliado.Visible = True AndAlso m_oForm.CheckBoxDomiciliado.Checked Then
                bDomiciliado = True
            End If

            ' Hay condiciones con las que se especifica que solo queremos
            ' los resumenenes provisionales a cobrar o a pagar.
            If (m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL) Then

                ' Se cumple si accedemos desde el Menu-Gestión de resumenes-Botón derecho
                If m_iIdColegiado = -1 And m_oForm.textboxNumLiquidacion.Text.Trim = "" Then

                    If m_oForm.radioCobrar.Checked Then
                        iCoaRele = iTipoCobroPago.Cobro
                    ElseIf m_oForm.radioTransferir.Checked Then
                        iCoaRele = -1
                    End If
                End If

                ' Se cumple si se realiza una búsqueda por código de resumen
                If m_oForm.textboxNumLiquidacion.Text.Trim <> "" Then
                    iCoaRele = 0
                End If

                ' Se cumple si se ha lanzado el form desde un colegiado en concreto
                If m_iIdColegiado <> -1 Then
                    iCoaRele = 0
                End If

            End If

            ' Si se realiza una búsqueda por código de resumen - no se considera 
            ' ninguna condición de busqueda - > para obtener el resúmen independientemente 
            ' de su estado o fecha
            If m_oForm.textboxNumLiquidacion.Text.Trim <> "" Then
                iCoaRele = 0
                iIdColegiado = -1
                sEstado = ""
                m_iIdColegiado = -1
                blnFechas = False
                bDomiciliado = False
                If m_oForm.CheckBoxNumFactura.Checked Then
                    bPagCheckNumFactura = True
                End If
            End If

            '**************************************************************
            ' Consultar BBDD
            '**************************************************************
            ' Consultar resúmenes - > Llamada a la lógica de negocio
            If Not m_oForm.comboEstatus.SelectedValue Is Nothing Then
                ' The date pickers' values are sent even when blnFechas is False; the server is
                ' told through blnFechas whether to use them.
                m_dSetResumenes = oResumenesEconomicos.dSetGetResumenesTortafenBusquedaGeneral(iIdColegiado, sEstado, m_oForm.textboxNumLiquidacion.Text.Trim, blnFechas, m_oForm.dtFechaInicial.Value.ToShortDateString, m_oForm.dtFechaFinal.Value.ToShortDateString, EstadoDeUsuario.CodigoDelegacion, iCoaRele, bDomiciliado, bPagCheckNumFactura)
            Else
                m_dSetResumenes = oResumenesEconomicos.dSetGetResumenesTortafenBusquedaGeneral(iIdColegiado, EstadoDeUsuario.CodigoDelegacion, m_oForm.dtFechaInicial.Value.ToShortDateString, m_oForm.dtFechaFinal.Value.ToShortDateString)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Default filters: provisional status, dates from one month ago to now, dates on, multiple
    ''' selection. m_iIdColegiado goes back to -1, which is why Form_Load reads the launch colegiado
    ''' only after calling this.
    ''' </summary>
    Private Sub ResetForm()
        Try
            ' Estableber el estado del formulario
            m_iIdColegiado = -1
            m_bSeleccionMultiple = True

            ' Establecer el estado "Provisional"
            m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
            ' Establecer las fechas por defecto el último mes 
            m_oForm.dtFechaInicial.Value = Now.AddMonths(-1)
            m_oForm.dtFechaFinal.Value = Now
            m_oForm.checkboxFechas.Checked = True

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds a table to the summaries grid and sets cell types, visibility, widths and formats.
    ''' Layout and painting are suspended during the changes and resumed at the end. The channel
    ''' column needs the lookup tables loaded by ChangeLanguage.
    ''' </summary>
    Private Sub RellenarGridResumenes(ByVal dTable As Data.DataTable)
        Try
            'EXT200712
            With m_oForm.GridResumenes
                .SuspendLayout()
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                .Bind(dTable)

                .ChangeDisplayMode(Gui.DisplayModes.View)

                ' Display columns are static text, the selection column is a checkbox, and the
                ' channel column is a combo that shows the channel name for the stored id.
                .SetColumnCellType(iColumnsResumenes.Id_colegiado, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Resumen_Num, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Importe, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Nombre, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Fecha, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Estatus_Resumen, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(iColumnsResumenes.Seleccion, Gui.Forms.WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(iColumnsResumenes.id_canal, Gui.Forms.WinDataGrid.CellTypes.ComboBox)

                ' Ocultar todas las columnas menos nº resumen, colegiado, nombre, importe, fecha, estatus y canal
                .SetColHidden(iColumnsResumenes.Id_Entidad_Colegiado, .Binder.InternalColumns.Count, True)
                .SetColHidden(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.id_canal + 1, False)

                ' Hacer que la columna canal no sea clickable ni editable
                .Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.ReadOnly = True

                ' tratar estatus canal
                .Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.DataSource = m_dsetTipos.Tables(TIPOS_CANAL)
                .Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.DisplayMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnsResumenes.id_canal).StyleInfo.ValueMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns("Tipos_Canales_Operaciones.Id_Canal").ColumnName

                .AllowResizeToFit = False

                ' Establecer el ancho de las columnas
                .SetColWidth(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.Resumen_Num + 1, iColumnsResumenesWidth.Resumen_Num)
                .SetColWidth(iColumnsResumenes.Id_colegiado + 1, iColumnsResumenes.Id_colegiado + 1, iColumnsResumenesWidth.id_Colegiado)
                .SetColWidth(iColumnsResumenes.Nombre + 1, iColumnsResumenes.Nombre + 1, iColumnsResumenesWidth.Nombre)
                .SetColWidth(iColumnsResumenes.Importe + 1, iColumnsResumenes.Importe + 1, iColumnsResumenesWidth.importe)
                .SetColWidth(iColumnsResumenes.Fecha + 1, iColumnsResumenes.Fecha + 1, iColumnsResumenesWidth.Fecha)
                .SetColWidth(iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenesWidth.Estatus_Resumen)
                .SetColWidth(iColumnsResumenes.id_canal + 1, iColumnsResumenes.id_canal + 1, iColumnsResumenesWidth.canal)

                ' The selection column is sized only in multiple-selection mode. A lone record is
                ' ticked automatically through SeleccionarUnicoResumen, which ticks row 0 of
                ' m_dSetResumenes, the bound table in every call except Form_Load's empty one.
                If m_bSeleccionMultiple Then
                    .SetColWidth(iColumnsResumenes.Seleccion + 1, iColumnsResumenes.Seleccion + 1, iColumnsResumenesWidth.Seleccion)

                    ' Seleccionar el resumen si solo hay uno
                    If .Binder.RecordCount = 1 Then
                        SeleccionarUnicoResumen()
                    End If
                End If

                ' Indica el formato de visualización a las columnas de fecha y monetaria
                .Binder.InternalColumns(iColumnsResumenes.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(iColumnsResumenes.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE

                .ShowHandCursor = False

                .Refresh()

                ' End update
                .EndUpdate(True)
                .ResumeLayout()
            End With

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub AñadirColumnaSeleccion(ByVal dtable As Data.DataTable)
        Try
            ' Añade una columna de check box para en el proceso de selección 
            dtable.Columns.Add(" ", Type.GetType("System.Int16"))
            ' DefaultValue is set after the column is added, so rows already in the table get
            ' DBNull rather than 1 and start unticked. CompruebaResumenesSeleccionados treats
            ' DBNull as not selected.
            dtable.Columns(" ").DefaultValue = 1

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_dTableResumenes with a new empty table on every call, dropping the previous
    ''' selection. Its nine columns mirror the first nine of Resumenes_Generados in order; the
    ''' Estatus column here corresponds to Estatus_Resumen there.
    ''' </summary>
    Private Sub CreaTablaResumenes()
        Try
            ' Crea una tabla para los resúmenes
            m_dTableResumenes = New Data.DataTable
            m_dTableResumenes.TableName = "TablaConceptosEnResumen"
            m_dTableResumenes.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Id_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add(NOMBRE, Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumenes.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add(ID_CANAL, Type.GetType("System.Int16"))

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_dTableResumenes from the current result. In multiple mode it copies each row that is
    ''' not Deleted and has Seleccion equal to 1. For example, five rows with rows 1 and 3 ticked
    ''' and row 4 deleted yield two rows. When there is no result at all, the table is left as it
    ''' was.
    ''' </summary>
    Private Sub CompruebaResumenesSeleccionados()
        Dim i As Integer
        Dim drPos As Data.DataRow
        'EXT200712
        Dim grid As Gui.Forms.WinDataGrid

        Try
            ' Si no hay resumenes salir
            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) Then

                ' Crea una tabla de resumenes
                ' Si no está inicializada crea una nueva tabla de resúmenes
                ' En otro caso, la vacia
                CreaTablaResumenes()


                If m_bSeleccionMultiple Then
                    With m_dSetResumenes.Tables(RESUMENES_GENERADOS)
                        For i = 0 To .Rows.Count - 1
                            ' Añadir a tabla resúmenes si está seleccionado
                            If .Rows(i).RowState <> DataRowState.Deleted _
                               AndAlso Not IsDBNull(.Rows(i).Item(iColumnsResumenes.Seleccion)) _
                               AndAlso (.Rows(i).Item(iColumnsResumenes.Seleccion) = 1) Then
                                ' Añadir fila de resumen seleccionado a la tabla pasada como parámetro
                                drPos = m_dTableResumenes.NewRow
                                ' Rows are written by column name. "Id_resumen" and "id_canal"
                                ' reach the columns created as Id_Resumen and Id_Canal because
                                ' DataColumnCollection lookups by name ignore case when no exact
                                ' match exists.
                                drPos("Id_resumen") = .Rows(i).Item(iColumnsResumenes.id_Resumen)
                                drPos("Id_Entidad_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_Entidad_Colegiado)
                                drPos("Resumen_Num") = .Rows(i).Item(iColumnsResumenes.Resumen_Num)
                                drPos("Id_Colegiado") = .Rows(i).Item(iColumnsResumenes.Id_colegiado)
                                drPos(NOMBRE) = .Rows(i).Item(iColumnsResumenes.Nombre)
                                drPos("Importe") = .Rows(i).Item(iColumnsResumenes.Importe)
                                drPos("Fecha") = .Rows(i).Item(iColumnsResumenes.Fecha)
                                drPos("Estatus") = .Rows(i).Item(iColumnsResumenes.Estatus_Resumen)
                                drPos("id_canal") = .Rows(i).Item(iColumnsResumenes.id_canal)
                                m_dTableResumenes.Rows.Add(drPos)
                            End If
                        Next
                    End With
                Else
                    ' Single mode takes only the grid's current row and parses the displayed text
                    ' back with CInt, CDbl and CDate. The grid columns are read at enum index plus
                    ' one, matching the layout set in RellenarGridResumenes.
                    grid = m_oForm.GridResumenes
                    drPos = m_dTableResumenes.NewRow
                    drPos("Id_resumen") = CInt(grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.id_Resumen + 1).Text)
                    drPos("Id_Entidad_Colegiado") = CInt(grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Id_Entidad_Colegiado + 1).Text)
                    drPos("Id_Colegiado") = grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Id_colegiado + 1).Text
                    drPos("Resumen_Num") = grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Resumen_Num + 1).Text
                    drPos(NOMBRE) = grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Nombre + 1).Text
                    drPos("Importe") = CDbl(grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Importe + 1).Text)
                    drPos("Fecha") = CDate(grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Fecha + 1).Text)
                    drPos("Estatus") = grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.Estatus_Resumen + 1).Text
                    drPos("id_canal") = grid.Item(grid.CurrentCell.RowIndex, iColumnsResumenes.id_canal + 1).Text
                    m_dTableResumenes.Rows.Add(drPos)
                    'EXT200712
                    grid = Nothing
                End If
            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Applies only to a provisional search by number or colegiado that returns exactly one row. A
    ''' positive Importe ticks collect and anything else ticks transfer, so an amount of 0 or -15
    ''' selects transfer.
    ''' </summary>
    Private Sub CompruebaSignoImporteLiquidacionProvisional()
        Try
            ' Actualizar los radiobuttons en funcion del signo del importe
            ' Esto solo ocurre cuando se ha buscado por colegiado el estado provisional o por número de factura
            If (m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL And ((m_oForm.textboxNumLiquidacion.Text.Trim <> "") Or m_iIdColegiado <> -1)) And Not IsNothing(m_dSetResumenes) And m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count = 1 Then

                If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Importe) > 0 Then
                    m_oForm.radioCobrar.Checked = True
                    m_oForm.radioTransferir.Checked = False
                Else
                    m_oForm.radioTransferir.Checked = True
                    m_oForm.radioCobrar.Checked = False
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' For a number or colegiado search with exactly one row, ticks domiciliation only when the
    ''' row's channel equals the Domiciliacion channel constant. A DBNull or any other channel
    ''' clears the tick.
    ''' </summary>
    Private Sub CompruebaCanalLiquidacion()
        Try
            ' Actualizar el check domiciliado en funcion canal devuelto
            If ((m_oForm.textboxNumLiquidacion.Text.Trim <> "") Or m_iIdColegiado <> -1) And Not IsNothing(m_dSetResumenes) And m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count = 1 Then
                If Not m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.id_canal) Is System.DBNull.Value _
                   AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.id_canal) = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Domiciliacion Then
                    ' domiciliado
                    m_oForm.CheckBoxDomiciliado.Checked = True
                Else
                    ' no domiciliado
                    m_oForm.CheckBoxDomiciliado.Checked = False
                End If

            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' After a number search with a single row, aligns the status combo with the row's status and
    ''' reruns ControlesModoEdicion only when the value changes. The combo change also fires
    ''' comboEstatus_SelectedValueChanged when events are on. Dates are switched off so the form
    ''' reflects a search independent of date.
    ''' </summary>
    Private Sub ActualizaControlesBusquedaPorCodigoLiquidacion()
        Try

            ' Actualiza los radiobuttons, el combo de estados y el combo de colegiados
            ' si se ha buscado por código de liquidación
            If (m_oForm.textboxNumLiquidacion.Text.Trim <> "") And Not IsNothing(m_dSetResumenes) And m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count = 1 Then

                ' Actualizar combo Estatus
                If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Estatus_Resumen) = "P" Then
                    If m_oForm.comboEstatus.SelectedValue <> "P" Then
                        m_oForm.comboEstatus.SelectedValue = "P"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Estatus_Resumen) = "C" Then
                    If m_oForm.comboEstatus.SelectedValue <> "C" Then
                        m_oForm.comboEstatus.SelectedValue = "C"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Estatus_Resumen) = "Z" Then
                    If m_oForm.comboEstatus.SelectedValue <> "Z" Then
                        m_oForm.comboEstatus.SelectedValue = "Z"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Estatus_Resumen) = "T" Then
                    If m_oForm.comboEstatus.SelectedValue <> "T" Then
                        m_oForm.comboEstatus.SelectedValue = "T"
                        ControlesModoEdicion()
                    End If
                End If

                ' Actualizar el id del colegiado
                If CStr(m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Id_colegiado)) <> m_oForm.textboxColegiado.Text.Trim Then
                    If m_oForm.textboxColegiado.Text.Trim = "" Then
                        m_oForm.textboxColegiado.Text = ""
                    Else
                        m_oForm.textboxColegiado.Text = CStr(m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Id_colegiado))
                    End If
                End If

                m_oForm.checkboxFechas.Checked = False

            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only summaries with Importe (column 5) of zero or less, ticking them. Positive ones
    ''' are marked for deletion and listed for the user. Errors are shown here rather than rethrown.
    ''' </summary>
    Private Function SeleccionarResumenesTransferir() As Boolean
        Dim i As Integer
        Dim bHayProblemas As Boolean
        Dim respuesta As String

        Try
            bHayProblemas = False
            respuesta = "  "
            If Not IsNothing(m_dSetResumenes) Then
                For i = 0 To m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count - 1
                    If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(5) <= 0 Then
                        m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(iColumnsResumenes.Seleccion) = 1
                    Else
                        bHayProblemas = True
                        respuesta = respuesta & m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(iColumnsResumenes.Resumen_Num) & ", "
                        m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Delete()
                    End If
                Next
            End If

            If bHayProblemas = True Then
                ' The list starts with two spaces and gains "number, " per problem row. Removing
                ' the last two characters and trimming turns "  L1, L2, " into "L1, L2".
                respuesta = respuesta.Substring(0, respuesta.Length - 2).Trim
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageHayLiquidacionesPositivas") & vbCrLf & respuesta)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of SeleccionarResumenesTransferir for domiciliation: rows of zero or more are ticked
    ''' and negative ones are removed and listed, so a zero amount passes in both. Unlike that
    ''' method, errors are rethrown to GeneracionAutomaticaResumenes.
    ''' </summary>
    Private Function SeleccionarResumenesDomiciliar() As Boolean
        Dim i As Integer
        Dim bHayProblemas As Boolean
        Dim respuesta As String

        Try
            bHayProblemas = False
            respuesta = "  "
            If Not IsNothing(m_dSetResumenes) Then
                For i = 0 To m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count - 1
                    If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(5) >= 0 Then
                        m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(iColumnsResumenes.Seleccion) = 1
                    Else
                        bHayProblemas = True
                        respuesta = respuesta & m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(iColumnsResumenes.Resumen_Num) & ", "
                        m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Delete()
                    End If
                Next
            End If

            If bHayProblemas = True Then
                respuesta = respuesta.Substring(0, respuesta.Length - 2).Trim
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageHayLiquidacionesNegativas") & vbCrLf & respuesta)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Ticks the only row of the current result when it has exactly one row. It is called by
    ''' RellenarGridResumenes when the bound record count is 1 in multiple-selection mode.
    ''' </summary>
    Private Function SeleccionarUnicoResumen()
        Try
            If Not IsNothing(m_dSetResumenes) Then
                If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count = 1 Then
                    ' Seleccionar el único resumen generado automáticamente
                    m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(iColumnsResumenes.Seleccion) = 1
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Private Sub EliminarResumenesSeleccionados()
        Dim dTableResumenes As Data.DataTable
        Dim i As Integer
        Dim drPos As Data.DataRow

        Try
            ' Si no hay resumenes salir
            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) Then

                ' Crea una tabla de resumenes
                dTableResumenes = m_dSetResumenes.Tables(RESUMENES_GENERADOS)

                If m_bSeleccionMultiple Then
                    With dTableResumenes
                        For i = 0 To .Rows.Count - 1
                            ' Añadir a tabla resúmenes si está seleccionado
                            If Not IsDBNull(.Rows(i).Item(iColumnsResumenes.Seleccion)) AndAlso (.Rows(i).Item(iColumnsResumenes.Seleccion) = 1) Then
                                .Rows(i).Delete()
                            End If
                        Next
                    End With
                Else
                    dTableResumenes.Rows(m_oForm.GridResumenes.CurrentCell.RowIndex - 1).Delete()
                End If

                ' Elimina los resúmenes seleccionados que no tienen líneas de concepto y
                ' los resúmenes a 0 -> De resúmenes Pendientes a 0 se puede imprimir
                ' el resúmen completo pero no cobrarlo. Si este se cobra no aparecerá más 
                ' en el listado de liquidaciones provisionales -> Este código para solo
                ' té efecto en liquidaciones cobradas que aparecen en el grid con fondo
                ' azul
                ' Aceptamos los cambios con dataset
                dTableResumenes.AcceptChanges()

                ' Borrado del resumen + líneas asociadas se gestionara en el siguiente
                ' proceso de Cobro/Transferencia
                dTableResumenes = Nothing
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos para inicializar y establecer las propiedades del menú contextual"
    ''' <summary>
    ''' Builds the three menus and wires each entry to a handler. The resource keys become the menu
    ''' texts. The order of AddMenuItem calls fixes the positions named by the itemsMenu enums, and
    ''' the order of AddContextMenu calls fixes Item(0) to Item(2), which ControlesModoEdicion
    ''' toggles by index.
    ''' </summary>
    Private Sub InitWinXPContextMenu()

        Dim oWinXPContextMenu_0 As WinXPContextMenu     'ver imagen
        Dim oWinXPContextMenu_1 As WinXPContextMenu     'gestión
        Dim oWinXPContextMenu_2 As WinXPContextMenu     'cobrar

#Region "INICIALIZACIÓN"

        Try
            ' Inicializamos el grupo de menus contextuales
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' Gestión de resúmenes
            oWinXPContextMenu_0 = New WinXPContextMenu
            oWinXPContextMenu_0.ResourceKeyForText = "TextMenuGestionEconomicaGestionResumenes"
            oWinXPContextMenu_0.AddMenuItem("TextMenuGestionEconomicaBuscarResumenes", New System.EventHandler(AddressOf MenuBuscarResumenes))
            oWinXPContextMenu_0.AddMenuItem("TextMenuGestionEconomicaGeneracionAutomaticaResumenes", New System.EventHandler(AddressOf GeneracionAutomaticaResumenes))
            oWinXPContextMenu_0.AddMenuItem("TextMenuGestionEconomicaSeleccionarResumenes", New System.EventHandler(AddressOf SeleccionarResumenes))

            oWinXPContextMenu_1 = New WinXPContextMenu
            oWinXPContextMenu_1.ResourceKeyForText = "TextMenuGestionEconomicaGestionResumenesImpresion"
            oWinXPContextMenu_1.AddMenuItem("TextMenuGestionEconomicaImprimir", New System.EventHandler(AddressOf ImprimirResumenes))
            oWinXPContextMenu_1.AddMenuItem("TextMenuGestionEconomicaFacturaDescuentos", New System.EventHandler(AddressOf ResumenesFacturaDescuentos))
            oWinXPContextMenu_1.AddMenuItem("TextMenuVerAsientoCobro", New System.EventHandler(AddressOf VerAsientos))
            oWinXPContextMenu_1.AddMenuItem("TextMenuGestionEconomicaVerCobro", New System.EventHandler(AddressOf VerCobro))

            oWinXPContextMenu_2 = New WinXPContextMenu
            oWinXPContextMenu_2.ResourceKeyForText = "TextMenuGestionEconomicaCobrar"
            oWinXPContextMenu_2.AddMenuItem("TextMenuGestionEconomicaCobrarResumen", New System.EventHandler(AddressOf CobrarResumen))
            oWinXPContextMenu_2.AddMenuItem("TextMenuGestionEconomicaConfirmarResumen", New System.EventHandler(AddressOf ConfirmarResumen))
            oWinXPContextMenu_2.AddMenuItem("TextMenuGestionEconomicaPagarResumen", New System.EventHandler(AddressOf TransferirResumen))

            ' Asociamos los grupos de menus al identificador correspondiente
            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu_0)
            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu_1)
            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu_2)


        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try

#End Region


    End Sub
#End Region

#Region " Funciones privadas y auxiliares "
    ''' <summary>
    ''' Binds the status combo to the status lookup table, showing Nombre and storing the key from
    ''' the qualified Id_Estatus column, then restores the given status. It needs CargarTablasTipos
    ''' to have filled m_dsetTipos first.
    ''' </summary>
    Private Sub CargarCombos(ByVal sEstatusDefault As String)
        ' Título: CargarCombos
        Try
            With m_oForm
                .comboEstatus.DataSource = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS)
                .comboEstatus.DisplayMember = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS).Columns(NOMBRE).ColumnName
                .comboEstatus.ValueMember = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS).Columns("Tipos_Resumenes_Economicos_Estatus.Id_Estatus").ColumnName
                .comboEstatus.SelectedValue = sEstatusDefault
            End With

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_dsetTipos from scratch in the current language, loading the status table keyed by
    ''' Id_Estatus and the channel table keyed by Id_Canal, so no rows from a previous language
    ''' remain.
    ''' </summary>
    Private Sub CargarTablasTipos()
        ' Título: CargarTablasTipos
        Dim iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
        Try
            m_oCache = New CacheBDCliente
            m_dsetTipos = New Data.DataSet
            iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

            m_oCache.DameTablaEnIdioma(m_dsetTipos, TIPOS_RESUMENES_ECONOMICOS_ESTATUS, ID_ESTATUS_RESUMEN, iCurrentLanguage)
            m_oCache.DameTablaEnIdioma(m_dsetTipos, TIPOS_CANAL, ID_CANAL, iCurrentLanguage)

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        Finally
            m_oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a confirmation date in an input box prefilled with today. It returns the typed text
    ''' when it parses as a date, an empty string with a warning when it does not, and Nothing when
    ''' the dialog is not accepted with OK.
    ''' </summary>
    Private Function PedirFecha() As String
        ' Se inicializa para el retorno 
        Dim fecha As String
        Dim oInputBox As FormInputBox
        Try
            oInputBox = New FormInputBox
            With oInputBox
                ' Título: PedirFecha
                .ResourceKeyForQuestion = "TextFechaConfirmacion"
                .StartPosition = FormStartPosition.CenterParent
                .ApplyStyle(Constantes.oEstilo)
                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                ' Inicializar la fecha en el input box a la de hoy.
                .Respuesta = Now.ToShortDateString.ToString
            End With

            If oInputBox.ShowDialog = DialogResult.OK Then
                ' Cast de datatime asociado al campo a string
                fecha = oInputBox.Respuesta
                If IsDate(fecha) Then
                    ' Recupera la fecha
                    fecha = fecha.ToString
                Else
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDebeSerFecha"))
                    fecha = ""
                End If
            End If
            Return fecha

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oInputBox = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Grid column 10 is the selection column (enum index 9 plus one); showing or hiding it decides
    ''' whether the user can tick rows.
    ''' </summary>
    Private Sub ModoSeleccionGrid(ByVal bMostrarSeleccion As Boolean)
        Try
            If bMostrarSeleccion Then
                ' Columna de selección visible
                m_oForm.GridResumenes.SuspendLayout()
                m_oForm.GridResumenes.SetColHidden(10, 10, False)
                m_oForm.GridResumenes.ResumeLayout()
            Else
                ' Columna de selección no visible
                m_oForm.GridResumenes.SuspendLayout()
                m_oForm.GridResumenes.SetColHidden(10, 10, True)
                m_oForm.GridResumenes.ResumeLayout()
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ' Comprobación de si soy de modo edición */
    Private Sub ControlesModoEdicion()
        ' Derives controls and menu entries from status and colegiado. Provisional with a
        ' colegiado switches to single selection, hides ticks and enables collect or confirm
        ' according to the radio button. Provisional without colegiado keeps multiple selection,
        ' and select-all is enabled only when transfer is checked. Collected, confirmed and
        ' transferred enable the print and view entries, with only confirmed keeping menu Item(2)
        ' visible for entry 2. With no selected status only the invoice print is enabled, and any
        ' other value changes nothing.
        Try
            If m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL And Not m_iIdColegiado = -1 Then
                ' Mostrar pago o cobro
                m_oForm.radioTransferir.Visible = True
                m_oForm.radioCobrar.Visible = True
                ' Mostrar CheckBox de domiciliado
                m_oForm.CheckBoxDomiciliado.Visible = True
                ' Ocultar CheckBox de Con factura
                m_oForm.CheckBoxNumFactura.Visible = False
                m_oForm.CheckBoxNumFactura.Checked = False
                ' Establecer el grid de selección múltiple
                m_bSeleccionMultiple = False
                ' Validar la columna de selección
                ModoSeleccionGrid(False)

                'Quitar del menú contextual las opciones
                m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = False

                'Ponemos las dos opciones de transferir/cobrar sólo en modo cobrar
                If m_oForm.radioCobrar.Checked = True Then
                    ' Entry 0 (collect) and entry 1 (confirm) exclude each other here: collect
                    ' mode enables collect, transfer mode enables confirm.
                    m_WinXPcontextMenu.Item(2)(0).Enabled = True
                    m_WinXPcontextMenu.Item(2)(1).Enabled = False
                Else
                    m_WinXPcontextMenu.Item(2)(0).Enabled = False
                    m_WinXPcontextMenu.Item(2)(1).Enabled = True
                End If
                m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False
                m_WinXPcontextMenu.Item(2).Visible = True
            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL And m_iIdColegiado = -1 Then
                ' Mostrar pago o cobro
                m_oForm.radioTransferir.Visible = True
                m_oForm.radioCobrar.Visible = True
                ' Mostrar CheckBox de domiciliado
                m_oForm.CheckBoxDomiciliado.Visible = True
                ' Ocultar CheckBox de Con factura
                m_oForm.CheckBoxNumFactura.Visible = False
                m_oForm.CheckBoxNumFactura.Checked = False
                'Quitar del menú contextual las opciones
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = False
                ' Establecer el grid de selección múltiple
                If m_oForm.radioCobrar.Checked = True Then
                    m_bSeleccionMultiple = True
                    'Quitar del menú contextual las opciones
                    m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = False
                    ModoSeleccionGrid(True)
                    'Ponemos las dos opciones de transferir/cobrar sólo en modo cobrar
                    m_WinXPcontextMenu.Item(2)(0).Enabled = True
                    m_WinXPcontextMenu.Item(2)(1).Enabled = False
                    m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False
                Else
                    ' Establecer el grid de selección múltiple
                    m_bSeleccionMultiple = True
                    'Habilitar en el menú contextual las opciones
                    m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = True
                    ModoSeleccionGrid(True)

                    m_WinXPcontextMenu.Item(2)(0).Enabled = False
                    m_WinXPcontextMenu.Item(2)(1).Enabled = True
                    m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False

                End If
                m_WinXPcontextMenu.Item(2).Visible = True
            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_COBRADO Then
                ' Mostrar pago o ocbro
                m_oForm.radioTransferir.Visible = False
                m_oForm.radioCobrar.Visible = False
                ' Establecer el grid de selección múltiple
                m_bSeleccionMultiple = True
                ' Validar la columna de selección
                ModoSeleccionGrid(True)

                ' Menú contextual
                m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = True


                ' Visualizar Opciones
                m_WinXPcontextMenu.Item(2)(0).Enabled = False
                m_WinXPcontextMenu.Item(2)(1).Enabled = False
                m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False
                m_WinXPcontextMenu.Item(2).Visible = False


            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_CONFIRMADO Then

                ' Mostrar cobro
                m_oForm.radioTransferir.Visible = False
                m_oForm.radioCobrar.Visible = False
                'no mostrar CheckBox de domiciliado
                m_oForm.CheckBoxDomiciliado.Visible = False
                ' Establecer el grid de selección múltiple
                m_bSeleccionMultiple = True
                ' Validar la columna de selección
                ModoSeleccionGrid(True)

                ' Menú contextual
                m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = False


                ' Visualizar Opcion agregada
                m_WinXPcontextMenu.Item(2)(0).Enabled = False
                m_WinXPcontextMenu.Item(2)(1).Enabled = False
                ' For confirmed summaries, the only active entry of menu Item(2) is position 2,
                ' the one wired to TransferirResumen.
                m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = True
                m_WinXPcontextMenu.Item(2).Visible = True
            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_TRANSFERIDO Then
                ' Mostrar cobro
                m_oForm.radioTransferir.Visible = False
                m_oForm.radioCobrar.Visible = False
                'no mostrar CheckBox de domiciliado
                m_oForm.CheckBoxDomiciliado.Visible = False

                ' Establecer el grid de selección múltiple
                m_bSeleccionMultiple = True
                ' Validar la columna de selección
                ModoSeleccionGrid(True)

                ' Menú contextual
                m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = False
                'EXT200709
                'Deshabilitar las opciones de cobro/transferencia
                m_WinXPcontextMenu.Item(2)(0).Enabled = False
                m_WinXPcontextMenu.Item(2)(1).Enabled = False
                m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False
                m_WinXPcontextMenu.Item(2).Visible = False

            ElseIf m_oForm.comboEstatus.SelectedValue Is Nothing Then

                m_oForm.radioTransferir.Visible = False
                m_oForm.radioCobrar.Visible = False
                m_oForm.CheckBoxDomiciliado.Visible = False

                ' Establecer el grid de selección múltiple
                m_bSeleccionMultiple = True
                ' Validar la columna de selección
                ModoSeleccionGrid(True)

                ' Menú contextual
                m_WinXPcontextMenu.Item(0)(itemsMenu0.SeleccionarResumenes).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.ImprimirFactura).Enabled = True
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerAsiento).Enabled = False
                m_WinXPcontextMenu.Item(1)(itemsMenu1.VerCobro).Enabled = False

                ' Visualizar Opciones
                m_WinXPcontextMenu.Item(2)(0).Enabled = False
                m_WinXPcontextMenu.Item(2)(1).Enabled = False
                m_WinXPcontextMenu.Item(2)(itemsMenu2.AbonarResumenes).Enabled = False
                m_WinXPcontextMenu.Item(2).Visible = False

            End If
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ' Establece el modo edición
    Private Sub ModoEdicion()
        ' Switches the whole form to edit mode before applying ControlesModoEdicion, with layout
        ' suspended so the control changes show at once.
        Try
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ControlesModoEdicion()
            m_oForm.ResumeLayout()

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ' Establece el modo consulta
    Private Sub ModoConsulta()
        Try
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oForm.ResumeLayout()
        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reloads lookup tables and rebinds the status combo when the language differs from the one
    ''' loaded, or on the first call. Events are muted during the rebind. Before Form_Load finishes,
    ''' the combo falls back to provisional; afterwards it keeps the status the user had. The tab
    ''' title is refreshed on every call.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Dim sEstatus As String
        Try
            If Me.m_iCurrentLanguage <> Generic.Resources.ResourcesPool.ActualLanguage OrElse Me.m_bLenguajeCargado = False Then
                m_bLanzarEvento = False
                ' Carga las tablas tipo asociadas a idioma
                CargarTablasTipos()
                If m_bFormLoad Then
                    sEstatus = m_oForm.comboEstatus.SelectedValue
                Else
                    sEstatus = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
                End If
                ' Carga los combos
                CargarCombos(sEstatus)
                Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
                m_bLenguajeCargado = True
                m_bLanzarEvento = True
            End If

            EstableceTituloSolapa()

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The tab title is the resource text, followed by the colegiado id when the form was opened
    ''' for one, or by the summary number when that was also given. For example, colegiado 42
    ''' without a number gives the text followed by " 42". Without a colegiado the title is the
    ''' plain text.
    ''' </summary>
    Private Sub EstableceTituloSolapa()
        Try
            If m_oForm.IdColegiado <> -1 Then

                If m_oForm.sNumLiquidacion = "" Then
                    m_oForm.Text = Generic.Resources.ResourcesPool.GetString("TextMenuGestionEconomicaGestionResumenes") & " " & m_oForm.IdColegiado.ToString
                Else
                    m_oForm.Text = Generic.Resources.ResourcesPool.GetString("TextMenuGestionEconomicaGestionResumenes") & " " & m_oForm.sNumLiquidacion.ToString
                End If

            Else
                m_oForm.Text = Generic.Resources.ResourcesPool.GetString("TextMenuGestionEconomicaGestionResumenes")
            End If

        Catch Exc As Generic.Log.LogSavedException
            Throw Exc
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

End Class
