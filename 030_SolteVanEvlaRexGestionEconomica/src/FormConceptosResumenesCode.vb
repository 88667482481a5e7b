' Runs the liquidation screen for one colegiado. It loads the colegiado's pending economic
' concepts, lets the user tick which ones go into the liquidation, totals them, has the
' ResumenesEconomicos server component generate the summaries, and then prints, collects or
' manages them. Form_Load and the entity textbox fill m_dSetResumenConceptos,
' CompruebaConceptosSeleccionados copies the ticked rows into m_dTableConceptosEnResumen, and
' TotalizarImportesResumen works out the totals and the cobro or pago kind from that copy.
' Generating replaces m_dSetResumenConceptos with the server's result and switches to
' ModoConsulta; NuevoResumen, EliminarResumen and loading return to ModoEdicion. Helpers log
' unexpected errors and rethrow LogSavedException, and menu handlers turn those into message
' boxes.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports System.Configuration

Public Class FormConceptosResumenesCode
    ''' <summary>
    ''' Column positions shared by the server's concepts table and the local selected-concepts
    ''' table. SetColumnCellType and Binder.InternalColumns take these values as they are, but
    ''' SetColHidden, SetColWidth and grid Item take value + 1, because the grid counts its columns
    ''' from 1. For example, Seleccion (17) is grid column 18.
    ''' </summary>
    Private Enum iColumnsConceptos
        Id_Concepto = 0
        Id_Entidad_Emisora = 1
        Id_Entidad_Destino = 2
        Emite = 3
        Recibe = 4
        Descripcion = 5
        Importe = 6
        ImporteIRPF = 7
        Iva = 8
        Fecha = 9
        Estatus_Concepto = 10
        id_tipo_concepto = 11
        identificador = 12
        id_Expediente = 13
        id_Documento = 14
        id_canal = 15
        resena = 16
        Seleccion = 17
    End Enum

    ''' <summary>
    ''' Widths passed to SetColWidth for the concepts grid. Emite and Recibe are 0, so those columns
    ''' collapse even if they are shown.
    ''' </summary>
    Private Enum iColumnsConceptosWidth
        Emite = 0
        Recibe = 0
        Importe = 80
        Iva = 60
        Descripcion = 300
        Fecha = 80
        Canal = 100
        Seleccion = 20
    End Enum

    ''' <summary>
    ''' Column positions in the Resumenes_Generados table and in the local empty summary table. The
    ''' same + 1 offset applies on the grid. Position 2, Liquidacion_Num, is the column
    ''' GestionarResumen reads by index.
    ''' </summary>
    Private Enum iColumnsResumen
        id_Resumen = 0
        Id_Entidad_Destino = 1
        Liquidacion_Num = 2
        Id_colegiado = 3
        Nombre = 4
        Importe = 5
        Fecha = 6
        Estatus_Resumen = 7
        id_canal = 8
    End Enum

    Private Enum iColumnsResumenWidth
        Liquidacion_Num = 80
        Nombre = 180
        importe = 80
        Iva = 60
        Descripcion = 180
        Fecha = 80
        Estatus = 20
        Canal = 100
    End Enum

    ''' <summary>
    ''' Item positions inside the first context menu group. They must follow the order of the
    ''' AddMenuItem calls in InitWinXPContextMenu, because ModoEdicion and ModoConsulta enable the
    ''' items by these indexes.
    ''' </summary>
    Private Enum iItemsMenu0
        NuevaLiquidacion = 0
        BuscarConceptos = 1
        GenerarLiquidacion = 2
    End Enum

    ''' <summary>
    ''' Item positions inside the second context menu group, in the same order as its AddMenuItem
    ''' calls.
    ''' </summary>
    Private Enum iItemsMenu1
        GestionarLiquidacion = 0
        ImprimirLiquidacion = 1
        CobrarLiquidacion = 2
        EliminarLiquidacion = 3
    End Enum

    ''' <summary>
    ''' Set by TotalizarImportesResumen from the sign of the grand total. Cobro gates both the
    ''' CobrarLiquidacion menu item and CobrarResumen itself.
    ''' </summary>
    Private Enum iTipoCobroPago
        Cobro = 1
        Pago = 2
    End Enum

    ''' <summary>
    ''' Owned form. Every grid, textbox and id read or written here goes through this reference.
    ''' </summary>
    Private m_oForm As FormConceptosResumenes
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    Private m_oCache As CacheBDCliente
    Private m_dsetTipos As DataSet
    ''' <summary>
    ''' Holds the server DataSet. The concept fetch fills its Nombre_Entidad and
    ''' Conceptos_Economicos_Entidad tables. GenerarResumen then replaces it with a dataset that has
    ''' Conceptos_Economicos_Entidad and Resumenes_Generados. Each fetch gives a new instance.
    ''' </summary>
    Private m_dSetResumenConceptos As DataSet
    Private m_WXPContextMenuGroup As WinPanel
    ''' <summary>
    ''' Colegiado number. -1 means none is chosen. Several actions run only when it is greater than
    ''' 0.
    ''' </summary>
    Private m_iIdcolegiado As Integer
    ''' <summary>
    ''' Entity id passed in by the form. BuscaConceptosPendientes prefers it over m_iIdcolegiado
    ''' while it is not -1, and BuscarMostrarConceptos sets it back to -1 after the first successful
    ''' lookup.
    ''' </summary>
    Private m_iIdEntidadcolegiado As Integer
    ''' <summary>
    ''' Expedient id passed in by the form. A value above -1 makes Form_Load pre-tick only the
    ''' concepts of that expedient.
    ''' </summary>
    Private m_iIdexpediente As Integer
    Private m_iIddocumento As Integer
    ''' <summary>
    ''' The ticked concepts, rebuilt from scratch by CompruebaConceptosSeleccionados. Totals, the
    ''' canal choice and generation all read this table, not the grid.
    ''' </summary>
    Private m_dTableConceptosEnResumen As DataTable
    Private m_dTableResumen As DataTable
    Private m_dTableLiquidacion As DataTable
    ''' <summary>
    ''' Holds an iTipoCobroPago value. It is only updated when totals are recalculated, so ResetForm
    ''' leaves the previous value in place.
    ''' </summary>
    Private m_iTipoCobroPago As Integer
    ''' <summary>
    ''' True only between a successful GenerarResumen and a reset or elimination. Printing,
    ''' collecting and the enabling of summary menu items depend on it.
    ''' </summary>
    Private m_bResumenGenerado As Boolean
    ''' <summary>
    ''' Stays False until Form_Load finishes, and is False again while
    ''' CompruebaConceptosSolidariosSeleccion changes cells. This stops
    ''' GridConceptos_CurrentCellChanged from reacting to changes the code makes itself.
    ''' </summary>
    Private m_bLanzarEvento As Boolean

    ''' <summary>
    ''' Raised with each child form (print preview, collection, summary management) so the listener
    ''' can show it. bTieneHijos is passed as True in every case.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    Const NOMBRE As String = "Nombre"

    Const TIPOS_CONCEPTOS_ECONOMICOS As String = "Tipos_Conceptos_Economicos"
    Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"

    Const COLUMNA_ESTATUS_PAGOS As String = "Id_Estatus_Pagos"

    Const TIPOS_CANAL As String = "Tipos_Canales_Operaciones"
    Const ID_CANAL As String = "Id_Canal"

    ''' <summary>
    ''' Numeric format with thousands grouping and two decimals, applied to the amount columns of
    ''' both grids.
    ''' </summary>
    Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"

    Const m_MESSAGE_INDICAR_COLEGIADO As String = "TextMensajeIndicarColegiado"

    ''' <summary>
    ''' Builds the context menu before EstableceFormId, which reads IdColegiado from the form that
    ''' has just been stored. Errors are logged once and rethrown as LogSavedException.
    ''' </summary>
    Sub New(ByRef frmForm As FormConceptosResumenes)
        MyBase.New()

        Try
            ' Guardar el formulario sobre el que vamos a trabajar
            m_oForm = frmForm
            m_WinXPcontextMenu = New WinXPContextMenuGroup
            InitWinXPContextMenu()
            EstableceFormId()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public ReadOnly Property WinContextMenu() As WinPanel
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds three menu groups. Their positions (0, 1, 2) and the order of items in each one are
    ''' what ModoEdicion and ModoConsulta index into. Each item is bound to a handler in this class.
    ''' </summary>
    Private Sub InitWinXPContextMenu()

        Try

            ' Inicializar ContextMenu
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            Dim oContextMenu0 As WinXPContextMenu
            oContextMenu0 = New WinXPContextMenu
            oContextMenu0.ResourceKeyForText = "TextMenuBuscarConceptosEntidad"
            oContextMenu0.AddMenuItem("TextEditarNumeroColegiado", AddressOf NuevoResumen)
            oContextMenu0.AddMenuItem("TextMenuBuscarConceptosEntidad", AddressOf BuscarConceptosEntidad)
            oContextMenu0.AddMenuItem("TextMenuGenerarResumen", AddressOf GenerarResumen)
            m_WinXPcontextMenu.AddContextMenu(oContextMenu0)

            oContextMenu0 = New WinXPContextMenu
            oContextMenu0.ResourceKeyForText = "TextResumenes"
            oContextMenu0.AddMenuItem("TextMenuGestionarLiquidacion", AddressOf GestionarResumen)
            oContextMenu0.AddMenuItem("TextMenuGestionEconomicaImprimir", AddressOf ImprimirResumen)
            oContextMenu0.AddMenuItem("TextMenuGestionEconomicaCobrarResumen", AddressOf CobrarResumen)
            oContextMenu0.AddMenuItem("TextMenuEliminarLiquidacionProvisional", AddressOf EliminarResumen)
            m_WinXPcontextMenu.AddContextMenu(oContextMenu0)

            oContextMenu0 = New WinXPContextMenu
            oContextMenu0.ResourceKeyForText = "TextVacio"
            oContextMenu0.AddMenuItem("TextImportarCargosAbonos", AddressOf ImportarCargosAbonos)
            ' The import group is only visible when the user's permissions include Cargos_Abonos.
            ' Visibility is decided once, when the menu is built.
            oContextMenu0.Visible = PermisosUsuario.TienePermisosPara(Funcionalidades.Cargos_Abonos)
            m_WinXPcontextMenu.AddContextMenu(oContextMenu0)


        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Generates the liquidation summaries for the ticked concepts. It does nothing when no
    ''' concepts are ticked. It refuses a date in dtFecha that is earlier than the minimum
    ''' collection date.
    ''' </summary>
    Private Sub GenerarResumen(ByVal sender As Object, ByVal e As EventArgs)

        Dim dFechaConstanteCobro As DateTime
        Dim oNegocioConceptos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try


            ' Reads the minimum date from the FechaMinimaCobro app setting. A missing or non-date
            ' setting falls back to a fixed floor in code, so in practice any date passes.
            If IsDate(ConfigurationSettings.AppSettings("FechaMinimaCobro")) Then
                dFechaConstanteCobro = CDate(ConfigurationSettings.AppSettings("FechaMinimaCobro"))
            Else
                dFechaConstanteCobro = CDate("1/1/1900")
            End If

            ' The check uses the selection as of the last recalculation. An empty selection leaves
            ' the method without any message.
            If Not m_dTableConceptosEnResumen Is Nothing AndAlso m_dTableConceptosEnResumen.Rows.Count > 0 Then
                If m_oForm.dtFecha.Value >= dFechaConstanteCobro Then
                    ' The selection is rebuilt again just before the server call, so that ticks
                    ' changed in the grid since the last total are included.
                    oNegocioConceptos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
                    'comprueba conceptos solidarios
                    CompruebaConceptosSeleccionados()

                    m_dSetResumenConceptos = oNegocioConceptos.GeneracionResumenEntidad(m_dTableConceptosEnResumen, _
                                                                                    False, _
                                                                                    EstadoDeUsuario.CodigoDelegacion, _
                                                                                    m_oForm.dtFecha.Value, _
                                                                                    DameCanalParaResumen, _
                                                                                    EstadoDeUsuario.UsuarioConectado, _
                                                                                    "")

                    ' The flag has to be set before ModoConsulta, which reads it to enable the
                    ' summary menu items.
                    m_bResumenGenerado = True

                    ' The returned dataset is a new instance without a selection column, so the
                    ' column is added here before the grid is rebound to it.
                    AñadirColumnaSeleccion()
                    ' Recomputes m_iTipoCobroPago, which ModoConsulta below uses to enable or
                    ' disable CobrarLiquidacion.
                    TotalizarImportesResumen()
                    RellenarGridConceptos(m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad"))
                    RellenarGridResumen(m_dSetResumenConceptos.Tables("Resumenes_Generados"))

                    ' Locks the form into view mode and switches the menu over to the summary
                    ' actions.
                    ModoConsulta()
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMsgFechaLiquidacionAnterior") & " " & CStr(dFechaConstanteCobro))
                End If
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the canal sent with the summary. It takes id_canal from the first selected concept,
    ''' and falls back to 1 when that value is null or no concept is selected. For example, a first
    ''' selected row with id_canal 4 returns 4. The other rows are not looked at.
    ''' m_dTableConceptosEnResumen must not be Nothing.
    ''' </summary>
    Private Function DameCanalParaResumen() As Integer

        Dim iIdCanal As Integer

        Try
            'TEMPORAL HASTA QUE SE IMPLEMENTE EL CANAL EN LA ENTRADA
            iIdCanal = 1

            'Cogemos el canal del primer concepto de la lista
            If m_dTableConceptosEnResumen.Rows.Count > 0 AndAlso m_dTableConceptosEnResumen.Rows(0)("id_canal") IsNot DBNull.Value Then
                ' The column here is named "id_canal" while the table creates "Id_Canal".
                ' DataTable column lookup ignores case, so both names refer to the same column.
                iIdCanal = CInt(m_dTableConceptosEnResumen.Rows(0)("id_canal"))
            End If

            Return iIdCanal

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Validates the colegiado number in the entity textbox the same way BuscarConceptosEntidad
    ''' does. It then has DriverDBLogic push that colegiado's charges and credits, and reloads the
    ''' screen. Text that is not numeric resets the form with no message.
    ''' </summary>
    Private Sub ImportarCargosAbonos(ByVal sender As Object, ByVal e As EventArgs)

        Dim driverLogic As DriverDBLogic

        Try
            If m_oForm.textboxEntidad.Text.Trim <> "" Then
                If IsNumeric(m_oForm.textboxEntidad.Text) Then
                    m_iIdcolegiado = CInt(m_oForm.textboxEntidad.Text)
                    driverLogic = New DriverDBLogic
                    ' The import runs before the reload, so the concepts that follow include
                    ' whatever it brought in.
                    driverLogic.CargosAbonosLogicToServidorCentral(m_iIdcolegiado)

                    m_oForm.IdColegiado = m_iIdcolegiado
                    ' Reuses the menu handler so the title and FormId are refreshed and errors are
                    ' shown rather than rethrown.
                    BuscarConceptosEntidad(sender, e)
                Else
                    ResetForm()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_INDICAR_COLEGIADO))
                ResetForm()
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Returns to editing after a summary was generated. It reloads the colegiado's pending
    ''' concepts, which clears Resumenes_Generados, lowers m_bResumenGenerado and re-enables
    ''' selection. It needs a colegiado above 0.
    ''' </summary>
    Private Sub EliminarResumen(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If m_iIdcolegiado > 0 Then
                BuscarMostrarConceptos()

                ''ojo, esto solo debe ser provisional!!!!!

                m_bResumenGenerado = False


                'Vamos a eliminar las acciones del menu contextual de Resumen ¿Cobrar?

                ModoEdicion()
            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one print content per row of Resumenes_Generados, whatever the grid selection is, and
    ''' combines them into a single document shown in a preview. It shows a message instead when no
    ''' summary has been generated or the table is empty.
    ''' </summary>
    Private Sub ImprimirResumen(ByVal sender As Object, ByVal e As EventArgs)

        Dim aAux As ArrayList
        Dim iBucle As Integer
        Dim dSetAux As DataSet
        Dim contenidoInformeImpresion As SolteVan.ComponentesDeServicio.ContenidoInformesImpresion
        Dim oFormPrintPreview As FormPrintPreviewEvlaRex
        Dim oInformeImpresion As SolteVan.ComponentesDeServicio.InformesImpresion
        Dim oNegocioConceptos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try
            aAux = New ArrayList

            'Si hay liquidaciones generadas
            If (m_bResumenGenerado) AndAlso (Not m_dSetResumenConceptos.Tables("Resumenes_Generados") Is Nothing) AndAlso m_dSetResumenConceptos.Tables("Resumenes_Generados").Rows.Count > 0 Then

                '------------------------------------
                'Bucle para cada resumen seleccionado
                '------------------------------------

                If m_oForm.GridResumen.CurrentCell.RowIndex = -1 Then
                    ' When the summary grid has no current row, row 1, column 0 is made current
                    ' without activating the cell.
                    m_oForm.GridResumen.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                ' A new server component is created for each summary, and it returns that
                ' summary's print data for the user's delegation and current language.
                For iBucle = 0 To m_dSetResumenConceptos.Tables("Resumenes_Generados").Rows.Count - 1
                    oNegocioConceptos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

                    'Informes de Gestión Económica
                    dSetAux = oNegocioConceptos.dSetGetResumenImpresionInfo(CInt(m_dSetResumenConceptos.Tables("Resumenes_Generados").Rows(iBucle)("Id_Resumen")), _
                                                            EstadoDeUsuario.CodigoDelegacion, _
                                                            ResourcesPool.ActualLanguage)

                    ' Every dataset gets the same fixed name before it is wrapped in
                    ' ContenidoInformesImpresion.
                    dSetAux.DataSetName = "LIQUIDACION DE HONORARIOS"
                    contenidoInformeImpresion = New SolteVan.ComponentesDeServicio.ContenidoInformesImpresion(dSetAux)
                    aAux.Add(contenidoInformeImpresion)
                Next

                ' The report is built from the list in order, so the pages follow the row order of
                ' Resumenes_Generados.
                oInformeImpresion = New SolteVan.ComponentesDeServicio.InformesImpresion(aAux)

                oFormPrintPreview = New FormPrintPreviewEvlaRex(oInformeImpresion.PrinterSettings, _
                                                                       True, True, True, True)

                ' The preview is created with the report's printer settings. After the FormShow
                ' listener returns, the preview's OldPrinterSettings are copied back onto the
                ' report.
                oFormPrintPreview.Document = oInformeImpresion
                RaiseEvent FormShow(oFormPrintPreview, True)
                oInformeImpresion.PrinterSettings = oFormPrintPreview.OldPrinterSettings

            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the collection form. It only runs when a summary has been generated, a colegiado is
    ''' set and the total is a collection (zero or positive). It does nothing otherwise.
    ''' DameCanalParaResumen decides which FormCobro constructor is used.
    ''' </summary>
    Private Sub CobrarResumen(ByVal sender As Object, ByVal e As EventArgs)

        Dim oFormCobro As FormCobro

        Try
            ' The And operators evaluate all three conditions. None of them can throw, so this
            ' behaves like AndAlso.
            If m_bResumenGenerado And (m_iIdcolegiado > 0) And m_iTipoCobroPago = iTipoCobroPago.Cobro Then

                'Con el canal "4" (offLine) entramos por la vía offline
                If DameCanalParaResumen() = 4 Then
                    oFormCobro = New FormCobro(m_dSetResumenConceptos.Tables("Resumenes_Generados"))
                    RaiseEvent FormShow(oFormCobro, True)
                Else
                    'En otro caso entramos por la vía online, ejecutando las
                    'liquidaciones contra el servidor central.
                    oFormCobro = New FormCobro(m_iIdcolegiado)
                    RaiseEvent FormShow(oFormCobro, True)
                End If
            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Menu entry for searching. It wraps the shared search, updates the tab title and FormId, and
    ''' shows errors as messages instead of rethrowing them.
    ''' </summary>
    Private Sub BuscarConceptosEntidad(ByVal sender As Object, ByVal e As EventArgs)

        Try
            BuscarConceptosEntidad()
            EstableceTituloSolapa()
            EstableceFormId()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' An empty textbox shows the "indicate colegiado" error and resets. Non-numeric text resets
    ''' silently. A number is stored in m_iIdcolegiado before the load. If m_iIdEntidadcolegiado is
    ''' still set, BuscaConceptosPendientes searches by that entity instead of the typed number.
    ''' </summary>
    Private Sub BuscarConceptosEntidad()

        'Método compartido por el menú de contexto y por el keydown del colegiado

        Try

            If m_oForm.textboxEntidad.Text.Trim <> "" Then
                If IsNumeric(m_oForm.textboxEntidad.Text) Then
                    m_iIdcolegiado = CInt(m_oForm.textboxEntidad.Text)
                    BuscarMostrarConceptos()
                    ' The form's IdColegiado is written after the load, because
                    ' EstableceTituloSolapa and EstableceFormId read it from the form.
                    m_oForm.IdColegiado = m_iIdcolegiado
                Else
                    ResetForm()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_INDICAR_COLEGIADO))
                ResetForm()
            End If

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Starts a new liquidation. ResetForm puts -1 into the form's IdColegiado, so the title and
    ''' FormId that follow show no colegiado.
    ''' </summary>
    Private Sub NuevoResumen(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ResetForm()
            ModoEdicion()
            EstableceTituloSolapa()
            EstableceFormId()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub CerrarForm(ByVal sender As Object, ByVal e As EventArgs)

        Try
            m_oForm.Close()
            m_oForm.Dispose()
            m_oForm = Nothing
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Opens summary management for the first generated summary only, even when Resumenes_Generados
    ''' holds several rows. It does nothing when no summary exists.
    ''' </summary>
    Private Sub GestionarResumen(ByVal sender As Object, ByVal e As EventArgs)

        Dim oFormGestionResumen As FormGestionResumenes
        Dim sResumenNum As String

        Try
            If Not m_dSetResumenConceptos Is Nothing AndAlso (Not m_dSetResumenConceptos.Tables("Resumenes_Generados") Is Nothing) AndAlso m_dSetResumenConceptos.Tables("Resumenes_Generados").Rows.Count > 0 Then
                ' Index 2 is iColumnsResumen.Liquidacion_Num, the summary number passed to the
                ' management form.
                sResumenNum = CStr(m_dSetResumenConceptos.Tables("Resumenes_Generados").Rows(0).Item(2))

                oFormGestionResumen = New FormGestionResumenes(m_iIdcolegiado, sResumenNum, "P")
                RaiseEvent FormShow(oFormGestionResumen, True)
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub PasarConceptosResumen(ByVal sender As Object, ByVal e As EventArgs)

        Try
            'comprueba conceptos solidarios
            CompruebaConceptosSeleccionados()
            TotalizarImportesResumen()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the ids from the form, creates the local tables, and loads either empty grids or the
    ''' pending concepts. It may pre-tick an expedient's concepts, then sets edit mode, the date,
    ''' the FormId and the title. m_bLanzarEvento is raised last, so grid changes made during
    ''' loading do not run the selection logic.
    ''' </summary>
    Friend Sub Form_Load()

        Try
            m_iIdcolegiado = m_oForm.IdColegiado
            m_iIdEntidadcolegiado = m_oForm.IdEntidadColegiado
            m_iIdexpediente = m_oForm.IdExpediente
            m_iIddocumento = m_oForm.IdDocumento

            'Creamos las tablas para trabajar en local
            CreaTablaConceptosEnResumen()
            ' The local summary table is only filled here, as an empty table bound to the summary
            ' grid until a summary is generated.
            CreaTablaResumen()

            'Si el form vuelve desde gestión resúmenes, no refrescamos los grids
            If m_iIdcolegiado = -1 And m_iIdEntidadcolegiado = -1 Then
                ' Both ids at -1 binds the empty local tables, so no server call is made.
                RellenarGridConceptos(m_dTableConceptosEnResumen)
                RellenarGridResumen(m_dTableResumen)
            Else
                BuscarMostrarConceptos()
                RellenarGridResumen(m_dTableResumen)

            End If

            ' Only expedients greater than -1 count. SeleccionaExpedienteDocumento sets the ticks
            ' directly on the grid, and the two calls that follow bring the local selection and
            ' the totals into line with them.
            If m_iIdexpediente > -1 Then
                'si viene del workflow de detalle de expediente marcamos directamente como seleccionado au cliente al que entronca el documento
                SeleccionaExpedienteDocumento()
                'comprueba conceptos solidarios
                CompruebaConceptosSeleccionados()
                TotalizarImportesResumen()
            Else
                'Cuando es desde el menú directamente, no totaliza porque no hay conceptos seleccionados todavía    
            End If

            ' Edit mode is set after the data, because binding a grid inside RellenarGridConceptos
            ' sets that grid's own display mode.
            ModoEdicion()

            m_oForm.dtFecha.Value = Now

            EstableceFormId()

            EstableceTituloSolapa()

            ' From this point on, clicks on the selection column recalculate the selection and the
            ' totals.
            m_bLanzarEvento = True
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Pressing Enter runs the search. Any other key only refreshes the title and FormId from the
    ''' form's IdColegiado.
    ''' </summary>
    Friend Sub textboxEntidad_KeyDown( _
            ByVal sender As Object, _
            ByVal e As KeyEventArgs)

        Try

            If e.KeyCode = Keys.Enter Then
                BuscarConceptosEntidad()
            End If

            EstableceTituloSolapa()
            EstableceFormId()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    '''     Detecta la pulsación sobre un concepto desde donde
    '''     está ubicado el usuario y así buscamos todos los 
    '''     conceptos y/o resúmenes a los que afecta
    '''  </summary>
    Friend Sub GridConceptos_CurrentCellChanged()

        Dim oGrayedCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell

        Try

            oGrayedCell = m_oForm.GridConceptos.CurrentCell

            'La segunda condición evita problemas de loops cuando se pasa de un concepto solidario a otro que no lo es
            If m_bLanzarEvento Then
                ' Only clicks on the selection column (grid column 18) start solidary propagation,
                ' selection rebuild and totals, in that order. The rebuild has to read the grid
                ' after propagation has changed it.
                If oGrayedCell.ColIndex = iColumnsConceptos.Seleccion + 1 Then
                    CompruebaConceptosSolidariosSeleccion(oGrayedCell.RowIndex)
                    CompruebaConceptosSeleccionados()
                    TotalizarImportesResumen()
                End If
            End If


        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns the screen to its empty state. It clears the textboxes and totals, sets both ids to
    ''' -1, drops the generated flag, and empties the rows of the bound server tables while the
    ''' grids stay bound to them.
    ''' </summary>
    Private Sub ResetForm()

        Try
            m_oForm.textboxEntidad.Text = ""
            m_oForm.textboxNombre.Text = ""
            m_oForm.TextboxImporte.DecimalNumber = 0
            m_oForm.TextboxIva.DecimalNumber = 0
            m_oForm.textboxTotal.DecimalNumber = 0
            m_oForm.dtFecha.Value = Now
            ' -1 is the "no colegiado" marker that BuscaConceptosPendientes, EstableceTituloSolapa
            ' and EstableceFormId rely on.
            m_iIdcolegiado = -1
            m_iIdEntidadcolegiado = -1
            m_bResumenGenerado = False

            ResetGridConceptos()
            ResetGridResumen()

            m_oForm.Refresh()

            'creamos las tablas de nuevo para que queden limpias
            m_dTableConceptosEnResumen = Nothing

            ' Writing -1 back to the form makes later title and FormId calls drop the colegiado
            ' number.
            m_oForm.textboxEntidad.Focus()
            m_oForm.IdColegiado = m_iIdcolegiado

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub BuscarMostrarConceptosold()

        Try

            If m_oForm.textboxEntidad.Text.Trim <> "" Then
                If IsNumeric(m_oForm.textboxEntidad.Text) Then
                    m_oForm.dtFecha.Value = Now

                    ResetGridResumen()

                    BuscaConceptosPendientesColegiado(CInt(m_oForm.textboxEntidad.Text))
                    m_iIdcolegiado = CInt(m_oForm.textboxEntidad.Text)

                    If m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows.Count > 0 Then
                        m_oForm.textboxNombre.Text = CStr(m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item(NOMBRE))

                        'Si el colegiado está moroso
                        If m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item("Id_Estatus_pagos") = 2 Then

                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMensajeColegiadoMoroso"))

                        End If

                    End If

                    AñadirColumnaSeleccion()
                    RellenarGridConceptos(m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad"))
                    'comprueba conceptos solidarios
                    CompruebaConceptosSeleccionados()
                    TotalizarImportesResumen()

                    m_oForm.IdColegiado = m_iIdcolegiado

                Else
                    ResetForm()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_INDICAR_COLEGIADO))
                ResetForm()
            End If

            EstableceTituloSolapa()
            EstableceFormId()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Loads the pending concepts for the current id. It fills the name and number from the first
    ''' Nombre_Entidad row, warns when that row's payment status is 2, and then binds and totals the
    ''' concepts. A Nombre_Entidad table with no rows leaves the name fields and ids unchanged.
    ''' </summary>
    Private Sub BuscarMostrarConceptos()

        Try
            m_oForm.dtFecha.Value = Now
            ResetGridResumen()

            ' When both ids are -1, no fetch is made and m_dSetResumenConceptos keeps its previous
            ' content.
            BuscaConceptosPendientes()

            ' The colegiado number comes from the server row, not from the textbox. A lookup by
            ' entity id still ends with the textbox and m_iIdcolegiado showing the colegiado
            ' number.
            If m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows.Count > 0 Then
                m_oForm.textboxNombre.Text = CStr(m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item(NOMBRE))
                m_oForm.textboxEntidad.Text = CStr(m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item("id_colegiado"))
                m_iIdcolegiado = CInt(m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item("id_colegiado"))
                m_oForm.IdColegiado = CInt(m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item("id_colegiado"))

                'Si el colegiado está moroso
                If m_dSetResumenConceptos.Tables("Nombre_Entidad").Rows(0).Item("Id_Estatus_pagos") = 2 Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMensajeColegiadoMoroso"))
                End If

                'Ponemos a -1 pues ya hemos buscado y no vamos a hacerlo más
                m_iIdEntidadcolegiado = -1
            End If

            ' Each fetch returns a new dataset, so the selection column is added once to each
            ' Conceptos_Economicos_Entidad table before binding.
            AñadirColumnaSeleccion()
            RellenarGridConceptos(m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad"))
            'comprueba conceptos solidarios
            CompruebaConceptosSeleccionados()
            TotalizarImportesResumen()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Empties the rows of Resumenes_Generados in place. A grid bound to that table shows no rows
    ''' afterwards, without being rebound. If the table or dataset is missing, only the grid is
    ''' refreshed.
    ''' </summary>
    Private Sub ResetGridResumen()

        Try
            If Not m_dSetResumenConceptos Is Nothing AndAlso Not m_dSetResumenConceptos.Tables("Resumenes_Generados") Is Nothing Then
                m_dSetResumenConceptos.Tables("Resumenes_Generados").Clear()
            End If
            m_oForm.GridResumen.Refresh()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Empties the rows of Conceptos_Economicos_Entidad in place, in the same way as
    ''' ResetGridResumen.
    ''' </summary>
    Private Sub ResetGridConceptos()

        Try
            If Not m_dSetResumenConceptos Is Nothing AndAlso Not m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad") Is Nothing Then
                m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad").Clear()
            End If
            m_oForm.GridConceptos.Refresh()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Adds up Importe and Iva over the selected concepts and shows Importe, Iva and their sum. It
    ''' sets Cobro when the sum is zero or positive and Pago when it is negative. For example,
    ''' amounts 100 and -30 with Iva 21 and 0 give 70 + 21 = 91, which is Cobro.
    ''' m_dTableConceptosEnResumen must exist.
    ''' </summary>
    Private Sub TotalizarImportesResumen()

        Dim iBucle As Integer
        Dim dTotalImporte As Double
        Dim dTotalIva As Double
        Dim dTable As DataTable

        Try

            dTotalImporte = 0
            dTotalIva = 0
            dTable = m_dTableConceptosEnResumen

            With dTable
                ' Columns are read by position. Positions 6 and 8 of the local table are Importe
                ' and Iva because CreaTablaConceptosEnResumen adds them in the enum's order.
                For iBucle = 0 To .Rows.Count - 1
                    dTotalImporte = dTotalImporte + .Rows(iBucle).Item(iColumnsConceptos.Importe)
                    dTotalIva = dTotalIva + .Rows(iBucle).Item(iColumnsConceptos.Iva)
                Next
            End With

            m_oForm.TextboxImporte.DecimalNumber = dTotalImporte
            m_oForm.TextboxIva.DecimalNumber = dTotalIva
            m_oForm.textboxTotal.DecimalNumber = dTotalImporte + dTotalIva

            If dTotalImporte + dTotalIva >= 0 Then
                m_iTipoCobroPago = iTipoCobroPago.Cobro
            Else
                m_iTipoCobroPago = iTipoCobroPago.Pago
            End If


        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Adds an Int16 column named with a single space that holds each concept's tick. The code
    ''' reads it at position iColumnsConceptos.Seleccion (17). Adding it a second time to the same
    ''' table makes Columns.Add throw.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()

        Try
            ' The table's own columns have to fill positions 0 to 16 in the order of
            ' iColumnsConceptos so that this column lands at 17.
            m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad").Columns.Add(" ", Type.GetType("System.Int16"))
            ' The default of 1 means ticked for rows added later. CompruebaConceptosSeleccionados
            ' treats null or any other value as not ticked.
            m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad").Columns(" ").DefaultValue = 1
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Loads the concept-type and canal lookup tables into a new m_dsetTipos in the current
    ''' language. This is the only place m_dsetTipos is assigned, so it has to run, through
    ''' ChangeLanguage, before either grid is filled.
    ''' </summary>
    Private Sub CargarTablasTipos()

        Dim oLanguage As Generic.Resources.LanguagesClass.Languages

        Try

            m_oCache = New CacheBDCliente
            m_dsetTipos = New DataSet
            oLanguage = ResourcesPool.ActualLanguage

            ' Each lookup table exposes a Nombre column and an id column named table name + "." +
            ' id column. The grids later use these as combo display and value members.
            m_oCache.DameTablaEnIdioma(m_dsetTipos, TIPOS_CONCEPTOS_ECONOMICOS, ID_TIPO_CONCEPTO, oLanguage)
            m_oCache.DameTablaEnIdioma(m_dsetTipos, TIPOS_CANAL, ID_CANAL, oLanguage)

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The cache object is only needed during loading and is released even when loading
            ' fails.
            m_oCache = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets the tab text from the form's IdColegiado, not from m_iIdcolegiado. For example,
    ''' colegiado 1234 gives the resource text followed by " (Col. 1234)". A value of 0 or less
    ''' gives the text alone.
    ''' </summary>
    Private Sub EstableceTituloSolapa()

        Try

            If m_oForm.IdColegiado > 0 Then
                m_oForm.Text = ResourcesPool.GetString("TextNuevoResumen") & " (Col. " & m_oForm.IdColegiado & ")"

            Else
                m_oForm.Text = ResourcesPool.GetString("TextNuevoResumen")
            End If

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds m_dTableConceptosEnResumen from every row of Conceptos_Economicos_Entidad whose
    ''' selection value is 1. For example, three rows ticked 1, 0 and null yield one row.
    ''' </summary>
    Private Sub CompruebaConceptosSeleccionados()

        Dim iBucle As Integer
        Dim drNuevo As DataRow
        Dim dTable As DataTable

        Try
            'creamos la tabla de nuevo para que quede limpia
            CreaTablaConceptosEnResumen()

            ' The source is the server table behind the concepts grid. Ticks set on the grid are
            ' read here, through the binding.
            dTable = m_dSetResumenConceptos.Tables("Conceptos_Economicos_Entidad")

            With dTable
                'recorremos la tabla para ver cuales están seleccionados
                For iBucle = 0 To .Rows.Count - 1
                    'Si están seleccionados EL VALOR POR DEFECTO ES UNO = SELECCIONADO
                    If Not IsDBNull(.Rows(iBucle).Item(iColumnsConceptos.Seleccion)) AndAlso .Rows(iBucle).Item(iColumnsConceptos.Seleccion) = 1 Then
                        ' Only the copied fields are filled. Estatus_Concepto, Id_Tipo_Concepto,
                        ' Id_Expediente, Id_Documento, Resena and the selection column stay null
                        ' in the copy.
                        drNuevo = m_dTableConceptosEnResumen.NewRow
                        drNuevo.Item("Id_Concepto") = .Rows(iBucle).Item(iColumnsConceptos.Id_Concepto)
                        drNuevo.Item("Id_Entidad_Emisora") = .Rows(iBucle).Item(iColumnsConceptos.Id_Entidad_Emisora)
                        drNuevo.Item("Id_Entidad_Destino") = .Rows(iBucle).Item(iColumnsConceptos.Id_Entidad_Destino)
                        drNuevo.Item("Emite") = .Rows(iBucle).Item(iColumnsConceptos.Emite)
                        drNuevo.Item("Recibe") = .Rows(iBucle).Item(iColumnsConceptos.Recibe)
                        drNuevo.Item("Descripcion") = .Rows(iBucle).Item(iColumnsConceptos.Descripcion)
                        drNuevo.Item("Importe") = .Rows(iBucle).Item(iColumnsConceptos.Importe)
                        drNuevo.Item("Irpf") = .Rows(iBucle).Item(iColumnsConceptos.ImporteIRPF)
                        drNuevo.Item("Iva") = .Rows(iBucle).Item(iColumnsConceptos.Iva)
                        drNuevo.Item("Fecha") = .Rows(iBucle).Item(iColumnsConceptos.Fecha)
                        drNuevo.Item("Identificador") = .Rows(iBucle).Item(iColumnsConceptos.identificador)

                        ' The canal is copied so that DameCanalParaResumen can read it from the
                        ' first selected row.
                        drNuevo.Item(ID_CANAL) = .Rows(iBucle).Item(iColumnsConceptos.id_canal)
                        m_dTableConceptosEnResumen.Rows.Add(drNuevo)
                    End If
                Next
            End With


        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Ticks exactly the concept rows whose expedient cell equals m_iIdexpediente and unticks all
    ''' the others, including rows with an empty expedient. Grid rows are counted from 1 to
    ''' RecordCount. For example, with expedient 57, a row showing "57" becomes 1 and a row showing
    ''' "" becomes 0.
    ''' </summary>
    Private Sub SeleccionaExpedienteDocumento()

        Dim iBucle As Integer

        Try

            With m_oForm.GridConceptos
                'recorremos la tabla para ver cuales corresponden al selecionado

                For iBucle = 1 To .Binder.RecordCount
                    'Si están seleccionados EL VALOR POR DEFECTO ES UNO = SELECCIONADO
                    If .Item(iBucle, iColumnsConceptos.id_Expediente + 1).Text <> "" AndAlso CDbl(.Item(iBucle, iColumnsConceptos.id_Expediente + 1).Text) = m_iIdexpediente Then
                        ' It writes CellValue on the grid, so the bound table is updated and
                        ' CompruebaConceptosSeleccionados can pick the change up.
                        .Item(iBucle, iColumnsConceptos.Seleccion + 1).CellValue = 1
                    Else
                        .Item(iBucle, iColumnsConceptos.Seleccion + 1).CellValue = 0
                    End If
                Next
            End With

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Creates an empty local concepts table. Its column order follows iColumnsConceptos, so the
    ''' positional reads in TotalizarImportesResumen and the grid's column indexes work on it too.
    ''' Each call discards the previous table.
    ''' </summary>
    Private Sub CreaTablaConceptosEnResumen()

        Try

            m_dTableConceptosEnResumen = New DataTable
            m_dTableConceptosEnResumen.TableName = "TablaConceptosEnResumen"
            m_dTableConceptosEnResumen.Columns.Add("Id_Concepto", Type.GetType("System.Int32"))
            m_dTableConceptosEnResumen.Columns.Add("Id_Entidad_Emisora", Type.GetType("System.Int32"))
            m_dTableConceptosEnResumen.Columns.Add("Id_Entidad_Destino", Type.GetType("System.Int32"))
            m_dTableConceptosEnResumen.Columns.Add("Emite", Type.GetType("System.String"))
            m_dTableConceptosEnResumen.Columns.Add("Recibe", Type.GetType("System.String"))
            m_dTableConceptosEnResumen.Columns.Add("Descripcion", Type.GetType("System.String"))
            m_dTableConceptosEnResumen.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableConceptosEnResumen.Columns.Add("Irpf", Type.GetType("System.Double"))
            m_dTableConceptosEnResumen.Columns.Add("Iva", Type.GetType("System.Double"))
            m_dTableConceptosEnResumen.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableConceptosEnResumen.Columns.Add("Estatus_Concepto", Type.GetType("System.String"))
            m_dTableConceptosEnResumen.Columns.Add(ID_TIPO_CONCEPTO, Type.GetType("System.Int16"))
            m_dTableConceptosEnResumen.Columns.Add("Identificador", Type.GetType("System.Int16"))
            m_dTableConceptosEnResumen.Columns.Add("Id_Expediente", Type.GetType("System.Int32"))
            m_dTableConceptosEnResumen.Columns.Add("Id_Documento", Type.GetType("System.Int32"))
            m_dTableConceptosEnResumen.Columns.Add(ID_CANAL, Type.GetType("System.Int16"))
            m_dTableConceptosEnResumen.Columns.Add("Resena", Type.GetType("System.String"))
            ' The final single-space column is at position 17, the selection position, matching
            ' the column AñadirColumnaSeleccion adds to the server table.
            m_dTableConceptosEnResumen.Columns.Add(" ", Type.GetType("System.Int16"))
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Creates the empty summary table bound at load time. Its column order follows
    ''' iColumnsResumen, so RellenarGridResumen formats it the same way as Resumenes_Generados.
    ''' </summary>
    Private Sub CreaTablaResumen()

        Try

            m_dTableResumen = New DataTable
            m_dTableResumen.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumen.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumen.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumen.Columns.Add("Entidad", Type.GetType("System.Int32"))
            m_dTableResumen.Columns.Add(NOMBRE, Type.GetType("System.String"))
            m_dTableResumen.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumen.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumen.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableResumen.Columns.Add(ID_CANAL, Type.GetType("System.Int16"))

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Points the description column's combo at the concept-type lookup just reloaded in the new
    ''' language. This only happens once the grid has a data source, and it is followed by a refresh
    ''' so the shown names change.
    ''' </summary>
    Private Sub CambiarIdiomaDescripcionesGrid()

        Try
            With m_oForm.GridConceptos

                ' Before any binding, nothing needs to change. The next RellenarGridConceptos call
                ' uses the reloaded lookups anyway.
                If Not IsNothing(.Binder.DataSource) Then
                    .Binder.InternalColumns(iColumnsConceptos.Descripcion).StyleInfo.DataSource = m_dsetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS)
                    .Binder.InternalColumns(iColumnsConceptos.Descripcion).StyleInfo.DisplayMember = m_dsetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(NOMBRE).ColumnName
                    .Binder.InternalColumns(iColumnsConceptos.Descripcion).StyleInfo.ValueMember = m_dsetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(TIPOS_CONCEPTOS_ECONOMICOS & "." & ID_TIPO_CONCEPTO).ColumnName

                    .Refresh()
                End If
            End With

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the given concepts table and sets it up: no adding or removing rows, static text for
    ''' the data columns, a checkbox for selection and a read-only canal combo. It hides every
    ''' column except those that are shown again below.
    ''' </summary>
    Private Sub RellenarGridConceptos(ByVal dTable As DataTable)

        Try

            With m_oForm.GridConceptos
                .SuspendLayout()
                'Deshabilitamos la posibilidad de crear nuevas filas
                .EnableAddNew = False
                'Habilitamos la edición de filas y columnas
                .EnableEdit = True
                'Deshabilitamos la posibilidad de borrar filas y columnas
                .EnableRemove = False

                ' Binding comes first, because the cell types, hidden ranges and styles below act
                ' on the bound columns.
                .Bind(dTable)

                'hay que darle el formato a las columnas
                .SetColumnCellType(iColumnsConceptos.Descripcion, WinDataGrid.CellTypes.[Static])
                ' Emite and Recibe are made static but are not in any range shown below, so they
                ' remain hidden.
                .SetColumnCellType(iColumnsConceptos.Recibe, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsConceptos.Emite, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsConceptos.Importe, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsConceptos.Iva, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsConceptos.Fecha, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsConceptos.id_canal, WinDataGrid.CellTypes.Combobox)
                .SetColumnCellType(iColumnsConceptos.Seleccion, WinDataGrid.CellTypes.CheckBox)


                'Ocultamos columnas ocultas
                .SetColHidden(iColumnsConceptos.Id_Concepto + 1, .Binder.InternalColumns.Count, True)

                'Mostramos las necesarias
                .SetColHidden(iColumnsConceptos.Descripcion + 1, iColumnsConceptos.Fecha + 1, False)

                'Activamos columna de Selección
                .SetColHidden(iColumnsConceptos.Seleccion + 1, iColumnsConceptos.Seleccion + 1, False)

                'ocultamos la columna de IRPF
                .SetColHidden(iColumnsConceptos.ImporteIRPF + 1, iColumnsConceptos.ImporteIRPF + 1, True)
                ' After the hide-all and show-range steps, the visible columns are Descripcion,
                ' Importe, Iva, Fecha, Seleccion and id_canal. IRPF sits inside the shown range,
                ' so it is hidden again above, and resena is hidden here.
                .SetColHidden(iColumnsConceptos.resena + 1, iColumnsConceptos.resena + 1, True)

                'Mostramos el canal
                .SetColHidden(iColumnsConceptos.id_canal + 1, iColumnsConceptos.id_canal + 1, False)

                ' Binder.InternalColumns is indexed from 0, without the grid's + 1 offset.
                .Binder.InternalColumns(iColumnsConceptos.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(iColumnsConceptos.Iva).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                ' The canal combo cannot be clicked or edited. It only turns the stored id into
                ' the localized name from the canal lookup, which must already be loaded.
                .Binder.InternalColumns(iColumnsConceptos.id_canal).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnsConceptos.id_canal).StyleInfo.ReadOnly = True
                .Binder.InternalColumns(iColumnsConceptos.id_canal).StyleInfo.DataSource = m_dsetTipos.Tables(TIPOS_CANAL)
                .Binder.InternalColumns(iColumnsConceptos.id_canal).StyleInfo.DisplayMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnsConceptos.id_canal).StyleInfo.ValueMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(TIPOS_CANAL & "." & ID_CANAL).ColumnName

                .AllowResizeToFit = False

                'Ajustamos las columnas
                .SetColWidth(iColumnsConceptos.Recibe + 1, iColumnsConceptos.Recibe + 1, iColumnsConceptosWidth.Recibe)
                ' A width of 0 collapses these columns.
                .SetColWidth(iColumnsConceptos.Emite + 1, iColumnsConceptos.Emite + 1, iColumnsConceptosWidth.Emite)
                .SetColWidth(iColumnsConceptos.Importe + 1, iColumnsConceptos.Importe + 1, iColumnsConceptosWidth.Importe)
                .SetColWidth(iColumnsConceptos.Iva + 1, iColumnsConceptos.Iva + 1, iColumnsConceptosWidth.Iva)
                .SetColWidth(iColumnsConceptos.Descripcion + 1, iColumnsConceptos.Descripcion + 1, iColumnsConceptosWidth.Descripcion)
                .SetColWidth(iColumnsConceptos.Fecha + 1, iColumnsConceptos.Fecha + 1, iColumnsConceptosWidth.Fecha)
                .SetColWidth(iColumnsConceptos.Seleccion + 1, iColumnsConceptos.Seleccion + 1, iColumnsConceptosWidth.Seleccion)
                .SetColWidth(iColumnsConceptos.id_canal + 1, iColumnsConceptos.id_canal + 1, iColumnsConceptosWidth.Canal)

                .Properties.RowHeaders = True

                .Refresh()

                ' Puts this grid into edit mode so the selection checkbox can be clicked even when
                ' the form itself is in view mode.
                m_oForm.GridConceptos.ChangeDisplayMode(DisplayModes.Edit)
                .ResumeLayout()
            End With

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds a summary table and sets all its columns read-only. The visible range runs from
    ''' Liquidacion_Num to id_canal, which also includes Id_colegiado, for which no width is set.
    ''' </summary>
    Private Sub RellenarGridResumen(ByVal dTable As DataTable)

        Try

            With m_oForm.GridResumen
                .SuspendLayout()
                'Deshabilitamos la posibilidad de crear nuevas filas
                .EnableAddNew = False
                'Habilitamos la edición de filas y columnas
                .EnableEdit = True
                'Deshabilitamos la posibilidad de borrar filas y columnas
                .EnableRemove = False

                .Bind(dTable)

                'hay que darle el formato a las columnas
                .SetColumnCellType(iColumnsResumen.Id_colegiado, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.Liquidacion_Num, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.Importe, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.Nombre, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.Fecha, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.Estatus_Resumen, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumen.id_canal, WinDataGrid.CellTypes.Combobox)

                'Ocultamos columnas ocultas
                .SetColHidden(iColumnsResumen.id_Resumen + 1, .Binder.InternalColumns.Count, True)

                'Mostramos las necesarias
                .SetColHidden(iColumnsResumen.Liquidacion_Num + 1, iColumnsResumen.id_canal + 1, False)

                'Formateamos casillas
                .Binder.InternalColumns(iColumnsResumen.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                .AllowResizeToFit = False
                ' As in the concepts grid, the canal combo is read-only and only displays the
                ' localized canal name.
                .Binder.InternalColumns(iColumnsResumen.id_canal).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnsResumen.id_canal).StyleInfo.ReadOnly = True

                .Binder.InternalColumns(iColumnsResumen.id_canal).StyleInfo.DataSource = m_dsetTipos.Tables(TIPOS_CANAL)
                .Binder.InternalColumns(iColumnsResumen.id_canal).StyleInfo.DisplayMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnsResumen.id_canal).StyleInfo.ValueMember = m_dsetTipos.Tables(TIPOS_CANAL).Columns(TIPOS_CANAL & "." & ID_CANAL).ColumnName

                ' Widths use grid indexes (enum + 1), while the cell types and formats above use
                ' indexes from 0.
                .SetColWidth(iColumnsResumen.Nombre + 1, iColumnsResumen.Nombre + 1, iColumnsResumenWidth.Nombre)
                .SetColWidth(iColumnsResumen.Liquidacion_Num + 1, iColumnsResumen.Liquidacion_Num + 1, iColumnsResumenWidth.Liquidacion_Num)
                .SetColWidth(iColumnsResumen.Fecha + 1, iColumnsResumen.Fecha + 1, iColumnsResumenWidth.Fecha)
                .SetColWidth(iColumnsResumen.Importe + 1, iColumnsResumen.Importe + 1, iColumnsResumenWidth.importe)
                .SetColWidth(iColumnsResumen.Estatus_Resumen + 1, iColumnsResumen.Estatus_Resumen + 1, iColumnsResumenWidth.Estatus)
                .SetColWidth(iColumnsResumen.id_canal + 1, iColumnsResumen.id_canal + 1, iColumnsResumenWidth.Canal)

                .Properties.RowHeaders = True

                .Refresh()
                .ResumeLayout()
            End With


        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Spreads the tick of the clicked row to its solidary concepts. Rows that share the clicked
    ''' row's expedient and document cells take its selection value. Then every ticked row whose
    ''' resena or canal differs from the clicked row's is unticked. Nothing happens when either the
    ''' expedient or the document cell is empty, or when the identificador cell is 6.
    ''' </summary>
    Private Sub CompruebaConceptosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)

        Dim iBucle As Integer
        Dim sIdExpediente As String

        Dim sEmite As String
        Dim sEstatusConcepto As String
        Dim sResena As String

        Try
            ' Turns off the cell-change handler so the cells changed below do not call this method
            ' again.
            m_bLanzarEvento = False

            With m_oForm.GridConceptos
                'cogemos el IdExpediente, el de la entidad emisora y el estatus concepto
                sIdExpediente = .Item(iFilaSeleccionada, iColumnsConceptos.id_Expediente + 1).Text
                ' Despite the variable names, the values kept are the document, resena and canal
                ' cells. The comparisons below use those columns.
                sEmite = .Item(iFilaSeleccionada, iColumnsConceptos.id_Documento + 1).Text
                sEstatusConcepto = .Item(iFilaSeleccionada, iColumnsConceptos.resena + 1).Text
                sResena = .Item(iFilaSeleccionada, iColumnsConceptos.id_canal + 1).Text

                'si el exoediente es diferente de vacío
                If sIdExpediente <> "" And sEmite <> "" Then
                    '  Y el concepto no es de prima (Tipo_concepto = 6 = importe del seguro)
                    If .Item(iFilaSeleccionada, iColumnsConceptos.identificador + 1).Text <> 6 Then

                        'buscamos los que corresponden al solidario
                        For iBucle = 1 To .Binder.RecordCount
                            ' Example: the clicked row has expedient 10, document 3 and tick 1.
                            ' Every row with expedient 10 and document 3 is ticked, including the
                            ' clicked row itself.
                            If .Item(iBucle, iColumnsConceptos.id_Expediente + 1).Text = sIdExpediente And .Item(iBucle, iColumnsConceptos.id_Documento + 1).Text = sEmite Then
                                .Item(iBucle, iColumnsConceptos.Seleccion + 1).Text = .Item(iFilaSeleccionada, iColumnsConceptos.Seleccion + 1).Text
                            End If
                        Next

                        'y mal que nos pese (si están seleccionados, pues bailan) debemos comprobar que no se quede un concepto solidario activo aún teniendo el padre desactivado
                        'sEstatusConcepto y sResena
                        For iBucle = 1 To .Binder.RecordCount
                            ' This pass runs over all rows, not only the matched ones. A ticked
                            ' concept with another resena or canal is unticked even if it belongs
                            ' to a different expedient.
                            If .Item(iBucle, iColumnsConceptos.Seleccion + 1).Text = "1" And .Item(iBucle, iColumnsConceptos.resena + 1).Text <> sEstatusConcepto Then
                                .Item(iBucle, iColumnsConceptos.Seleccion + 1).Text = "0"
                            End If
                            If .Item(iBucle, iColumnsConceptos.Seleccion + 1).Text = "1" And .Item(iBucle, iColumnsConceptos.id_canal + 1).Text <> sResena Then
                                .Item(iBucle, iColumnsConceptos.Seleccion + 1).Text = "0"
                            End If
                        Next
                    End If
                End If
            End With

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Events come back on even when the propagation fails, so later clicks are still
            ' handled.
            m_bLanzarEvento = True
        End Try

    End Sub

    ''' <summary>
    ''' Sets the form's identifier from the form's IdColegiado. For example, 1234 gives "NuevaLiq.
    ''' Col. 1234", and 0 or less gives "NuevaLiq.".
    ''' </summary>
    Private Sub EstableceFormId()

        Try

            If m_oForm.IdColegiado > 0 Then
                m_oForm.FormId = "NuevaLiq. Col. " & m_oForm.IdColegiado
            Else
                m_oForm.FormId = "NuevaLiq."
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the lookup. A set entity id wins over the colegiado number, and when both are -1
    ''' nothing is fetched.
    ''' </summary>
    Private Sub BuscaConceptosPendientes()

        Try
            If Not m_iIdEntidadcolegiado = -1 Then
                BuscaConceptosPendientesColegiadoEntidad(m_iIdEntidadcolegiado)
            ElseIf Not m_iIdcolegiado = -1 Then
                BuscaConceptosPendientesColegiado(m_iIdcolegiado)
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Replaces m_dSetResumenConceptos with the server's pending concepts for a colegiado number,
    ''' scoped to the user's delegation and connected user.
    ''' </summary>
    Private Sub BuscaConceptosPendientesColegiado(ByVal iIdColegiado As Integer)

        Dim oNegocioConceptos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try
            oNegocioConceptos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
            m_dSetResumenConceptos = oNegocioConceptos.dSetGetConceptosEconomicosPendientesColegiado(iIdColegiado, _
                                                                 EstadoDeUsuario.CodigoDelegacion, _
                                                                 EstadoDeUsuario.UsuarioConectado)
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Same as BuscaConceptosPendientesColegiado, but looked up by entity id.
    ''' </summary>
    Private Sub BuscaConceptosPendientesColegiadoEntidad(ByVal iIdEntidadColegiado As Integer)

        Dim oNegocioConceptos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try
            oNegocioConceptos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
            m_dSetResumenConceptos = oNegocioConceptos.dSetGetConceptosEconomicosPendientesColegiadoEntidad(iIdEntidadColegiado, _
                                                                EstadoDeUsuario.CodigoDelegacion, _
                                                                EstadoDeUsuario.UsuarioConectado)
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Edit state. The whole form becomes editable, then the name, the totals and the summary grid
    ''' are put back to view. All items of the first menu group are enabled and all items of the
    ''' second are disabled.
    ''' </summary>
    Private Sub ModoEdicion()

        'Ajustamos el modo modo consulta o modo edición
        Try
            m_oForm.SuspendLayout()
            'Ponemos los controles despues de resumen en modo edición
            m_oForm.ChangeDisplayMode(DisplayModes.Edit)
            m_oForm.textboxNombre.ChangeDisplayMode(DisplayModes.View)
            m_oForm.TextboxImporte.ChangeDisplayMode(DisplayModes.View)
            m_oForm.GridResumen.ChangeDisplayMode(DisplayModes.View)
            m_oForm.TextboxIva.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxTotal.ChangeDisplayMode(DisplayModes.View)

            ' Item(0) and Item(1) are the first two groups added in InitWinXPContextMenu. The
            ' import group, at position 2, is not changed here.
            m_WinXPcontextMenu.Item(0)(iItemsMenu0.NuevaLiquidacion).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenu0.BuscarConceptos).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenu0.GenerarLiquidacion).Enabled = True

            m_WinXPcontextMenu.Item(1)(iItemsMenu1.ImprimirLiquidacion).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenu1.CobrarLiquidacion).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenu1.EliminarLiquidacion).Enabled = False
            m_WinXPcontextMenu.Item(1)(iItemsMenu1.GestionarLiquidacion).Enabled = False

            m_oForm.ResumeLayout()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Read-only state after generation. Only NuevaLiquidacion stays enabled in the first group.
    ''' The summary actions are enabled only once a summary exists, with CobrarLiquidacion also
    ''' requiring a collection total.
    ''' </summary>
    Private Sub ModoConsulta()

        'Ajustamos el modo modo consulta o modo edición

        Try

            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(DisplayModes.View)
            m_oForm.GridResumen.ChangeDisplayMode(DisplayModes.View)

            m_WinXPcontextMenu.Item(0)(iItemsMenu0.NuevaLiquidacion).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenu0.GenerarLiquidacion).Enabled = False
            m_WinXPcontextMenu.Item(0)(iItemsMenu0.BuscarConceptos).Enabled = False
            ' m_bResumenGenerado and m_iTipoCobroPago must already be up to date. GenerarResumen
            ' sets both before calling this method.
            If m_bResumenGenerado Then
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.ImprimirLiquidacion).Enabled = True
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.EliminarLiquidacion).Enabled = True

                If m_iTipoCobroPago = iTipoCobroPago.Cobro Then
                    m_WinXPcontextMenu.Item(1)(iItemsMenu1.CobrarLiquidacion).Enabled = True
                Else
                    m_WinXPcontextMenu.Item(1)(iItemsMenu1.CobrarLiquidacion).Enabled = False
                End If

                m_WinXPcontextMenu.Item(1)(iItemsMenu1.GestionarLiquidacion).Enabled = True

            Else
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.ImprimirLiquidacion).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.CobrarLiquidacion).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.EliminarLiquidacion).Enabled = False
                m_WinXPcontextMenu.Item(1)(iItemsMenu1.GestionarLiquidacion).Enabled = False
            End If

            m_oForm.ResumeLayout()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the lookups in the new language, points the description combo at them and retitles
    ''' the tab. The lookups have to load before the grid update because the grid reads m_dsetTipos.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try

            CargarTablasTipos()

            CambiarIdiomaDescripcionesGrid()

            EstableceTituloSolapa()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
