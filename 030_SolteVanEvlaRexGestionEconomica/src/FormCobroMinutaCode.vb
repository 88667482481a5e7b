Imports SolteVan.EvlaRex.Seguridad
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Log
Imports Gui
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Syncfusion.Windows.Forms.Grid

Public Class FormCobroMinutaCode

#Region "Declaraciones Nivel Módulo"
    ' Formulario con el que trabajamos
    Private m_oForm As FormCobroMinuta

    ' Menus a implementar
    Dim m_WinXPcontextMenu As WinXPContextMenuGroup
    Dim m_dsetTipos As DataSet
    Dim m_dTableCanales As DataTable
    Dim m_dSetResumenes As DataSet
    ' Tabla en la que tenemos los resumenes/minutas a mostrar al generar el cobro
    Private m_dTableMinutas As DataTable
    Private m_WXPContextMenuGroup As WinPanel

    Private m_dTableResumenes As DataTable
    Private m_dTableLineasCobro As DataTable
    Private m_iIdcobro As Integer
    Private m_iIdResumen As Integer
    Private m_sNifEncargante As String
    Private m_sNombreEncargante As String
    Private m_iIdEntidadEncargante As Integer
    Private m_dImporteResumenes As Double
    Private m_dImporteResumenesAnticipos As Double
    Private m_dImportePendiente As Double
    Private m_dImporteCobro As Double
    Private m_bCobroExistente As Boolean
    Private m_bLanzarEvento As Boolean
    Private m_bMultipleSeleccion As Boolean

    Private Enum iItemsMenuResumenes
        NuevoCobro = 0
        BuscarResumenes = 1
        Cobrar = 2
    End Enum
    Private Enum iItemsMenuCobros
        VerAsiento = 0
        ImprimirResumen = 1
        ImprimirFactura = 2
        EditarCuentaCobroEncargante = 2
        BorrarCobroEncargante = 3
        EditarCuentaCobroColegiado = 3
        BorrarCobroColegiado = 4
    End Enum
    Private Enum iItemsMenuAnticipos
        Anticipos = 0
    End Enum
    Private Enum iColumnsResumenesMinutas
        id_Resumen = 0
        Id_Entidad_Colegiado
        Resumen_Num
        Id_colegiado
        Nombre
        Importe
        Anticipos
        Fecha
        Estatus_Resumen
        seleccion
    End Enum
    Private Enum iColumnsResumenesWidth
        Resumen_Num = 80
        Nombre = 175
        importe = 80
        Iva = 60
        Descripcion = 180
        Fecha = 70
        Anticipos = 50
        Estatus_Resumen = 20
        Seleccion = 20
        canal = 100
    End Enum
    Private Enum iColumnsLineasCobro
        id_cobro = 0
        id_resumen = 1
        id_cobro_pago_Linea = 2
        Canal = 3
        Fecha = 4
        importe = 5
    End Enum
    Private Enum iColumnsLineasCobroWidth
        Canal = 180
        Fecha = 80
        importe = 80
    End Enum

    Private Const NOMBRE_ENTIDAD As String = "Nombre_Entidad"
    Private Const COLUMNA_ESTATUS_PAGOS As String = "Id_Estatus_Pagos"
    Private Const TIPOS_CANAL As String = "Tipos_Canales_Operaciones"
    Private Const ID_CANAL As String = "Id_Canal"
    Private Const NOMBRE As String = "Nombre"

    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    Private Const CODIGOCUENTA As String = "CodigoCuenta"
    Private Const CUENTA As String = "Cuenta"
    Private m_MESSAGE_COBRO_ERROR As String = "TextMensajeCobroError"
    Private m_MESSAGE_COLEGIADO_MOROSO As String = "TextMensajeColegiadoMoroso"
    Private Const m_MESSAGE_VERASIENTOS_ERROR As String = "TextVerAsientosError"

    Private Const m_MESSAGE_IMPRIMIRLIQUIDACION_ERROR As String = "TextImprimirLiquidacionError"
    Private Const m_MESSAGE_IMPRIMIRFACTURA_ERROR As String = "TextImprimirFacturaError"

    ' Menus
    Private WithEvents WinMenuNuevoCobro As WinXPContextMenuItem
    Private WithEvents WinMenuBuscarResumenes As WinXPContextMenuItem
    Private WithEvents WinMenuCobrar As WinXPContextMenuItem

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Métodos Públicos de la clase"
    Public Sub New(ByRef frmForm As FormCobroMinuta)
        MyBase.New()

        Try
            ' Asignanos los objetos de los que disponemos
            m_oForm = frmForm

            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' Asignanos las propiedades heredadas de los objetos del unicel

            m_iIdResumen = frmForm.idResumen
            m_iIdEntidadEncargante = frmForm.IdEntidad
            m_sNifEncargante = frmForm.NifEncargante

            ' Cargamos los menus con las opciones del formulario
            InitWinXPContextMenu()

            EstableceFormId()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Public ReadOnly Property WinContextMenu() As WinPanel
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

#End Region

#Region "Métodos Privados de la clase"

#Region "Establecer Menus del Formulario"
    ' Método que llena el WinXPContextMenuGroup del formulario con todos los submenus
    Private Sub InitWinXPContextMenu()
        Try
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            Dim oWinXpContextMenuBase As New WinXPContextMenu()

            oWinXpContextMenuBase.ResourceKeyForText = "TextMinutas"

            ' Nuevo Cobro
            WinMenuNuevoCobro = oWinXpContextMenuBase.AddMenuItem("TextMenuNuevoCobroPago", AddressOf MenuNuevoCobro)

            ' Buscar Resúmenes Entidad Pendientes
            WinMenuBuscarResumenes = oWinXpContextMenuBase.AddMenuItem("TextMenuGestionEconomicaBuscarMinutas", AddressOf MenuBuscarResumenesEntidadPendientes)

            ' Cobrar Resumen
            WinMenuCobrar = oWinXpContextMenuBase.AddMenuItem("TextMenuCobrar", AddressOf MenuCobrar)

            m_WinXPcontextMenu.AddContextMenu(oWinXpContextMenuBase)

            oWinXpContextMenuBase = New WinXPContextMenu()
            oWinXpContextMenuBase.ResourceKeyForText = "TextMenuGestionEconomicaCobro"

            ' Ver Asientos
            oWinXpContextMenuBase.AddMenuItem("TextMenuVerAsientoCobro", AddressOf MenuVerAsientoCobro)

            ' Imprimir Resúmen
            oWinXpContextMenuBase.AddMenuItem("TextMenuGestionEconomicaImprimirMinutasCobro", AddressOf ImprimirResumenes)

            ' Editar el Canal de Cobro de la Línea de Cobro/Pago
            oWinXpContextMenuBase.AddMenuItem("TextEditarGuardarCanalCobro", AddressOf EditarCanalCobroLineaCobroPago)

            ' Añadir la opción de anular cobro al menú de cobro
            oWinXpContextMenuBase.AddMenuItem("TextAnularCobro", AddressOf AnularCobro)

            m_WinXPcontextMenu.AddContextMenu(oWinXpContextMenuBase)

            oWinXpContextMenuBase = New WinXPContextMenu()
            oWinXpContextMenuBase.ResourceKeyForText = "TextAnticipos"

            ' Opción en el menú
            oWinXpContextMenuBase.AddMenuItem("TextMenuGestionEconomicaAnticipos", AddressOf MenuAnticipos)

            m_WinXPcontextMenu.AddContextMenu(oWinXpContextMenuBase)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

#Region "Comportamiento del Formulario - Llamadas y Funciones Públicas y de Inicio"

    ' Manejador del evento Load
    Friend Sub FormCobro_Load()
        Try
            CargarTipos()

            ' Refrescamos con los datos de la tabla
            Refrescar()

            ' Permitimos que se lance el evento de totalizar importe
            m_bLanzarEvento = True

            EstableceFormId()

            EstableceTituloSolapa()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub BuscarYMostrarResumenesEntidadPendientes()
        Try
            ' buscamos los resúmenes de la entidad que tengan el estatus de pendiente de cobro
            BuscarResumenesEntidadPendientes(m_oForm.textboxEntidad.Text.Trim)

            ' Si hay datos rellenamos el nombre de la entidad, para ello, en el DS tenemos guardada la razón social de la entidad
            MostrarNombreEntidad()

            ' Si hay datos, rellenamos el Grid de resúmenes
            MostrarResumenesPendientesEntidad()

            ' Totalizamos
            OperacionesTotalizado()

            m_oForm.NifEncargante = m_sNifEncargante

            ' Ya no debemos buscar más
            m_iIdEntidadEncargante = -1

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ' Manejador del menu Buscar Resumenes
    Private Sub MenuBuscarResumenesEntidadPendientes( _
                ByVal sender As Object, ByVal e As EventArgs)
        Try

            ResetGridLineasCobro()

            BuscarYMostrarResumenesEntidadPendientes()

            EstableceTituloSolapa()

            EstableceFormId()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Manejador del menu Cobrar
    Private Sub MenuCobrar(ByVal sender As Object, ByVal e As EventArgs)
        Dim dtMinDate As Date
        Dim oResumenesEconomicosDal As CobrosPagos
        Dim sFechaMax As String
        Dim sFechaMin As String
        Try
            oResumenesEconomicosDal = New CobrosPagos
            sFechaMin = System.Configuration.ConfigurationSettings.AppSettings("FechaMinimaCobro")
            sFechaMax = System.Configuration.ConfigurationSettings.AppSettings("FechaMaximaCobroCX")

            ' Si no es una fecha cogemos la inicial para comprobación por defecto
            If Not IsDate(sFechaMin) Then
                sFechaMin = "1/1/1900"
            End If

            If Not IsDate(sFechaMax) Then
                sFechaMax = "1/1/2008"
            End If

            dtMinDate = CDate(sFechaMin)

            If CompruebaFechaCobroPosterior(CDate(sFechaMin)) Then

                If Me.CompruebaFechaCobroPosterior(CDate(m_oForm.dtPickerFechaFactura.Value.ToShortDateString)) Then

                    ' Comprobamos que hayamos seleccionado un resumen
                    CompruebaResumenesSeleccionados()

                    ' Cobramos el resumen
                    CobrarResumen()

                    ' Comprobamos si podemos cobrar bien
                    If CBool(m_dSetResumenes.Tables("PodemosCobrar").Rows(0)("PodemosCobrar")) Then
                        m_bCobroExistente = True
                        ' Rellenamos el grid de resúmenes
                        RellenarGridResumenes(m_dSetResumenes.Tables("Resumenes_Generados"))

                        ' Asignamos la tabla de líneas de cobro
                        m_dTableLineasCobro = m_dSetResumenes.Tables("Cobros_Resumen").Copy

                        ' Rellenamos el grid de cobros de línea
                        RellenarGridLineasCobro(m_dTableLineasCobro)

                        ' Una vez que hemos cobrado nos pasamos a modo consulta
                        ModoConsulta()

                        EstableceFormId()

                        m_oForm.Refresh()

                        ' Comprobamos si hay documentos a sellar
                        MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFechaAnteriorUltimaFactura"))
                    End If

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageMenuFechaCobroPosteriorFechaFactura"))
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMsgFechaCobroAnterior") & " " & dtMinDate)
            End If

        Catch ex As Generic.Log.LogSavedException
            ' Comprobamos si es por cobro existente para devolver el mensaje asociado o el del codigo
            If Not m_bCobroExistente Then
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_COBRO_ERROR), ex.Message)
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            End If
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Comprobamos si es por cobro existente para devolver el mensaje asociado o el del codigo
            If Not m_bCobroExistente Then
                WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_COBRO_ERROR))
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End If
        Finally
            oResumenesEconomicosDal = Nothing
        End Try
    End Sub
    ' Manejador del Menu VerAsiento
    Private Sub MenuVerAsientoCobro( _
                ByVal sender As Object, ByVal e As EventArgs)
        Dim dSetResumenAsientos As DataSet
        Dim frmAsientos As FormAsientos
        Dim oResumenesEconomicosDal As ResumenesEconomicos
        Try

            oResumenesEconomicosDal = New ResumenesEconomicos()

            ' Miramos que tengamos datos que mostrar
            If Not IsNothing(m_dTableResumenes) AndAlso m_dTableResumenes.Rows.Count > 0 Then

                ' Si no hay una celda seleccionada asignamos la primera
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Or _
                m_oForm.GridResumenes.CurrentCell.RowIndex = 0 Then

                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)

                End If

                ' Obtenemos los asientos a través de la base de datos
                dSetResumenAsientos = oResumenesEconomicosDal.dsetGetResumenAsientos(CInt(m_oForm.GridResumenes.Item(m_oForm.GridResumenes.CurrentCell.RowIndex, 1).Text))

                ' Cargamos el form de asientos y mostramos
                frmAsientos = New FormAsientos(dSetResumenAsientos)

                ' Mostramos
                frmAsientos.ShowDialog()
                frmAsientos.Dispose()

            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oResumenesEconomicosDal = Nothing
            dSetResumenAsientos = Nothing
            frmAsientos = Nothing
        End Try
    End Sub
    ' Manejador del menu Anticipos
    Private Sub MenuAnticipos(ByVal sender As Object, ByVal e As EventArgs)
        Dim frmDetalleAnticipos As FormAnticipos

        Try

            ' Miramos que tengamos datos que mostrar
            If Not IsNothing(m_dTableResumenes) AndAlso m_dTableResumenes.Rows.Count > 0 Then

                ' Si no hay una celda seleccionada asignamos la primera
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then

                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)

                End If

                ' Cargamos el formulario de detalle anticipos
                frmDetalleAnticipos = New FormAnticipos(CInt(m_oForm.GridResumenes.Item( _
                                                                            m_oForm.GridResumenes.CurrentCell.RowIndex, 1).Text), _
                                                                            m_oForm.GridResumenes.Item( _
                                                                            m_oForm.GridResumenes.CurrentCell.RowIndex, 3).Text, _
                                                                            m_oForm.GridResumenes.Item( _
                                                                            m_oForm.GridResumenes.CurrentCell.RowIndex, 9).Text)

                ' Mostramos el formulario
                frmDetalleAnticipos.ShowDialog()
                frmDetalleAnticipos.Dispose()

                ' Si estamos en modo edición recargamos la tabla de resúmenes que montamos con todos los resúmenes del colegiado encargante
                If Not m_bCobroExistente Then

                    ' actualizamos los datos
                    BuscarResumenesEntidadPendientes(m_sNifEncargante)

                    ' Si hay datos rellenamos el Grid de resúmenes
                    RellenarGridResumenesMinutas(m_dSetResumenes.Tables("Resumenes_Generados"), m_bMultipleSeleccion)

                    m_oForm.GridResumenes.Refresh()

                    OperacionesTotalizado()
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Manejadores del menu Contextual
    Private Sub MenuNuevoCobro( _
                ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Reseteamos controles de texto a un valor dado
            ResetForm()

            ' Cambiamos a modo edición el contenido de la página
            If m_oForm.DisplayMode = DisplayModes.View Then
                ModoEdicion()
            End If

            EstableceTituloSolapa()

            EstableceFormId()

            m_oForm.textboxEntidad.Focus()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Manejadores de Eventos de los controles del formulario"

    Friend Sub GridResumenes_CurrentCellChanged()
        Dim bTotalizar As Boolean
        Dim oCurrentCell As GridCurrentCell
        Try

            oCurrentCell = m_oForm.GridResumenes.CurrentCell
            If oCurrentCell.ColIndex = iColumnsResumenesMinutas.seleccion + 1 Then
                bTotalizar = True
            End If

            If bTotalizar Then
                CompruebaResumenesSeleccionados()
                TotalizarImportesResumenes()
            End If

            HabilitarGroupLineasCobro()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    Friend Sub GridLineasCobro_LostFocus()
        Try
            HabilitarCobro()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Friend Sub gridLineasCobro_PrepareViewStyleInfo( _
                    ByVal sender As Object, _
                    ByVal e As GridPrepareViewStyleInfoEventArgs)

        Try

            ' Totalizamos solo si NO es modo display
            If m_bLanzarEvento And Not (m_oForm.DisplayMode = DisplayModes.View) Then

                Dim oCurrentCell As GridCurrentCell = m_oForm.GridLineasCobro.CurrentCell

                TotalizarImportesLineasCobro()

                HabilitarCobro()

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    Friend Sub GridLineasCobro_RowInserting(ByVal sender As Object, _
                            ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try

            If m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_cobro + 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_cobro + 1).Text = "-1"
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_resumen + 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_resumen + 1).Text = "-1"
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_cobro_pago_Linea + 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.id_cobro_pago_Linea + 1).Text = "-1"
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.Fecha + 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.Fecha + 1).Text = Now.ToShortDateString
            End If

            If m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.importe + 1).Text = "" Then
                m_oForm.GridLineasCobro.Item(e.RowIndex, iColumnsLineasCobro.importe + 1).Text = m_oForm.textboxPendiente.Text
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub textboxEntidad_KeyDown( _
                    ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            If e.KeyCode = Keys.Enter Then

                m_bMultipleSeleccion = True
                MenuBuscarResumenesEntidadPendientes(sender, e)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


#End Region


    Private Sub RetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oDoc As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            oDoc = New ComponentesDeServidor.RegistroDocumental.Documento

            oDoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado, New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDoc = Nothing
        End Try

    End Sub
    Private Sub SellarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oDoc As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            oDoc = New ComponentesDeServidor.RegistroDocumental.Documento

            oDoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Sellado, New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDoc = Nothing
        End Try

    End Sub
    Private Sub PrepararParaRetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oDoc As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            oDoc = New ComponentesDeServidor.RegistroDocumental.Documento

            oDoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar, New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDoc = Nothing
        End Try

    End Sub


#Region "Generación de solapas"
    Private Sub EstableceFormId()
        Try
            If m_iIdResumen <= 0 Then
                If Not m_bCobroExistente Then
                    If Not m_oForm.NifEncargante = "" Then
                        m_oForm.FormId = "Cobro Enc. " & m_oForm.NifEncargante
                    Else
                        m_oForm.FormId = "Cobro Enc. "
                    End If
                Else
                    m_oForm.FormId = "Cobro Enc. "
                End If
            Else
                m_oForm.FormId = "Cobro " & m_iIdResumen
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

#Region "Comprobaciones sobre existencia/no existencia de un Cobro Generado"

    ' Accedemos por un idResumen para saber si ya existe un cobro
    Private Sub DameCobrosResumen(ByVal iIdResumen As Integer)
        Dim oCobrosPagosDal As SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos

        Try

            oCobrosPagosDal = New SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos()

            m_dSetResumenes = oCobrosPagosDal.dSetGetCobroPagosResumen(m_iIdResumen)

            ' Si tiene cobros es que ya existe un cobro generado para dicho resumen
            If m_dSetResumenes.Tables("Cobros_Resumen").Rows.Count > 0 Then
                m_bCobroExistente = True
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ' Comprobamos que ninguna línea de cobro tenga fecha anterior a la indicada
    Private Function CompruebaFechaCobroPosterior( _
                    ByVal dtFechaCobroMinima As Date) As Boolean
        Dim iContador As Integer
        Dim bEsPosterior As Boolean
        Try
            bEsPosterior = True

            For iContador = 0 To m_dTableLineasCobro.Rows.Count - 1
                If Not m_dTableLineasCobro.Rows(iContador).RowState = DataRowState.Deleted Then
                    If m_dTableLineasCobro.Rows(iContador).Item("Fecha") < dtFechaCobroMinima Then
                        bEsPosterior = False
                        Exit For
                    End If
                End If
            Next iContador

            Return bEsPosterior

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function

#End Region
#Region "Habilitar Menus"

    Private Sub MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar()
        Dim dSet As DataSet
        Dim dTable As DataTable
        Dim iContador As Integer
        Dim oConceptosEconomicos As SolteVan.ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
        Try

            oConceptosEconomicos = New SolteVan.ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos

            dSet = oConceptosEconomicos.dSetResumenDocumentosCantidadesEconomicasSatisfechasSinRetirar(m_dTableResumenes)

            If Not dSet.Tables("Documentos_Cantidades_Satisfechas") Is Nothing AndAlso _
                            dSet.Tables("Documentos_Cantidades_Satisfechas").Rows.Count > 0 Then

                ' Mostramos un formulario en el que se permite seleccionar los elementos.
                Dim frmSeleccion As FormSeleccionElementos
                Dim sSellar As String = ResourcesPool.GetString("TextSellar")
                Dim sRetirar As String = ResourcesPool.GetString("TextRetirar")
                Dim sPrepararParaRetirar As String = ResourcesPool.GetString("TextPrepararParaRetirar")
                Dim sTexto As String = ResourcesPool.GetString("TextMessageDocumentosCantidadesSatisfechas")
                If Not EstadoDeUsuario.CodigoDelegacion.ToString = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") Then
                    frmSeleccion = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sTexto, New String() {sSellar, sRetirar})
                Else
                    frmSeleccion = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sTexto, New String() {sPrepararParaRetirar})
                End If
                ' Forzamos el cambio de idioma
                frmSeleccion.ChangeLanguage(ResourcesPool.Manager)

                If frmSeleccion.ShowDialog = DialogResult.OK Then
                    dTable = frmSeleccion.dTableSeleccion
                    frmSeleccion.Dispose()

                    For iContador = 0 To dTable.Rows.Count - 1

                        ' Comprobamos si hay que sellar el documento.
                        If dTable.Columns.Contains(sSellar) AndAlso dTable.Rows(iContador).Item(sSellar) = 1 Then
                            ' Sellamos el documento.
                            SellarDocumento(CInt(dTable.Rows(iContador).Item("id_Expediente")), CInt(dTable.Rows(iContador).Item("id_documento")))
                        End If

                        ' Comprobamos si hay que retirar el documento
                        If dTable.Columns.Contains(sRetirar) AndAlso dTable.Rows(iContador).Item(sRetirar) = 1 Then
                            ' Retiramos el documento,
                            RetirarDocumento(CInt(dTable.Rows(iContador).Item("id_Expediente")), CInt(dTable.Rows(iContador).Item("id_documento")))
                        End If

                        ' Comprobamos si hay que preparar para retirar el documento
                        If dTable.Columns.Contains(sPrepararParaRetirar) AndAlso dTable.Rows(iContador).Item(sPrepararParaRetirar) = 1 Then
                            ' Preparamos el documento para retirarlo
                            PrepararParaRetirarDocumento(CInt(dTable.Rows(iContador).Item("id_Expediente")), CInt(dTable.Rows(iContador).Item("id_documento")))
                        End If
                    Next iContador

                Else
                    frmSeleccion.Dispose()
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oConceptosEconomicos = Nothing
        End Try

    End Sub

    ' Habilitamos la edición del grid de líneas de cobro según el importe total
    Private Sub HabilitarGroupLineasCobro()
        Try

            ' Comprobamos qué podemos hacer con el grid de lineas de cobro
            If Not m_bCobroExistente AndAlso IsNumeric(m_oForm.textBoxImporteTotal.Text) AndAlso m_oForm.textBoxImporteTotal.Text <> 0 Then
                m_oForm.GridLineasCobro.EnableAddNew = True
                m_oForm.GridLineasCobro.EnableRemove = True
                m_oForm.GridLineasCobro.EnableEdit = True
                m_oForm.GridLineasCobro.Enabled = True
            Else
                m_oForm.GridLineasCobro.EnableAddNew = False
                m_oForm.GridLineasCobro.EnableRemove = False
                m_oForm.GridLineasCobro.EnableEdit = False
                m_oForm.GridLineasCobro.Enabled = True
            End If
            m_oForm.GridLineasCobro.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Private Sub HabilitarCobro()
        Try

            ' Sólo se puede cobrar si no queda importe pendiente y hay importe total
            If (Utilities.Round(m_oForm.textboxPendiente.DecimalNumber, 2) = Utilities.Round(0, 2)) _
                                                AndAlso m_oForm.textBoxImporteTotal.DecimalNumber <> 0 Then
                m_WinXPcontextMenu.Item(0).Item(iItemsMenuResumenes.Cobrar).Enabled = True
            Else
                m_WinXPcontextMenu.Item(0).Item(iItemsMenuResumenes.Cobrar).Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub


#End Region

#Region "Métodos de Resetting"

    Private Sub ResetForm()
        Try

            ' Ponemos los contenidos de los controles a ""
            m_oForm.labelEntidad.Visible = True
            m_oForm.textboxEntidad.Visible = True
            m_oForm.labelNombre.Visible = True
            m_oForm.textboxNombre.Visible = True

            m_oForm.textboxEntidad.Text = ""
            m_oForm.textboxNombre.Text = ""

            ' Limpiamos los deciamles

            m_oForm.TextBoxImporteCobro.DecimalNumber = 0
            m_oForm.textBoxImporteTotal.DecimalNumber = 0
            m_oForm.textboxPendiente.DecimalNumber = 0
            m_oForm.textboxImporteAnticipos.DecimalNumber = 0

            ' Limpiamos los importes
            m_dImporteCobro = 0
            m_dImportePendiente = 0
            m_dImporteResumenes = 0
            m_dImporteResumenesAnticipos = 0

            ' Desconectamos evento totalizar importes
            m_bLanzarEvento = False

            ' Limpiamos datos y Grids
            ResetGridResumen()
            ResetGridLineasCobro()

            ' Permitimos que se lance el evento de totalizar importe
            m_bLanzarEvento = True

            m_oForm.GridLineasCobro.Enabled = False

            ' Eliminamos datos en variables
            m_bCobroExistente = False

            m_iIdResumen = -1

            m_sNifEncargante = ""

            m_iIdEntidadEncargante = -1

            m_dTableMinutas = Nothing

            m_oForm.NifEncargante = m_sNifEncargante

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ' Reseteamos el GridResumen
    Private Sub ResetGridResumen()
        Try

            ' Limpiamos el grid de los resúmenes
            If Not IsNothing(m_oForm.GridResumenes.Binder) AndAlso _
                            m_oForm.GridResumenes.Binder.RecordCount > 0 Then
                m_oForm.GridResumenes.Binder.RemoveRecords(0, _
                                m_oForm.GridResumenes.Binder.RecordCount - 1)

            End If

            m_oForm.GridResumenes.Refresh()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ' Reseteamos el GridLineasCobro
    Private Sub ResetGridLineasCobro()
        Try

            ' Limpiamos el grid de las líneas de cobro
            If Not IsNothing(m_oForm.GridLineasCobro.Binder) AndAlso _
                            m_oForm.GridLineasCobro.Binder.RecordCount > 0 Then

                ' Borramos las líneas de cobro
                m_oForm.GridLineasCobro.Binder.RemoveRecords(0, _
                                m_oForm.GridLineasCobro.Binder.RecordCount - 1)

                ' Aceptamos los cambios
                m_dTableLineasCobro.AcceptChanges()

            End If

            m_oForm.GridLineasCobro.Refresh()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

#End Region


#Region "Operaciones Contables: Totalizar y Buscar y Mostrar"

    ' Buscamos los resúmenes que tiene una entidad y cuyo estatus sea NO sin cobrar-->
    ' Se buscan los resúmenes por Nif o por identificador de entidad
    Private Sub BuscarResumenesEntidadPendientes(ByVal iIdCodigo As String)
        Dim oResumenesEconomicosDal As ResumenesEconomicos
        Try

            ' Obtenemos los resúmenes de la entidad, de todos los contratos de la misma
            oResumenesEconomicosDal = New ResumenesEconomicos

            ' Sin cobrar es igual a P en GE_Estatus_Resumenes

            ' Inicializamos el Nif del encargante
            m_sNifEncargante = ""

            ' Según si tenemos identificador de encargante o Nif buscamos por Nif o por IdEntidad, el dataset es el mismo.
            ' Bien especificamos el Nif del Encargante o el id de la entidad encargante pero no ambos a la vez
            If m_iIdEntidadEncargante = -1 Then

                ' Guardamos el Nif del Encargante  
                m_sNifEncargante = CStr(iIdCodigo)

                ' Buscamos los resúmenes de los colegiados del encargante que estén pendientes, indicado por el "P"
                m_dSetResumenes = oResumenesEconomicosDal.dSetGetResumenesColegiadoEncargante(iIdCodigo, "P", EstadoDeUsuario.CodigoDelegacion)

            ElseIf m_iIdEntidadEncargante <> -1 Then
                ' Guardamos el Nif del encargante
                m_sNifEncargante = CStr(iIdCodigo)

                ' Obtenemos los resúmenes
                m_dSetResumenes = oResumenesEconomicosDal.dSetGetResumenesEncargante(m_iIdEntidadEncargante, "P", EstadoDeUsuario.CodigoDelegacion)

            Else
                ResetForm()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oResumenesEconomicosDal = Nothing
        End Try
    End Sub


    ' Lo metemos en un mètodo para no hacer la llamada a los eventos y poder llamarlo desde los eventos
    Private Sub OperacionesTotalizado()
        Try

            ' comprobamos cuales son los resúmenes seleccionados y llevamos esa información a la tabla de resúmenes
            CompruebaResumenesMinutasSeleccionados()

            ' Comprobamos los importes de los resúmenes
            TotalizarImportesResumenes()

            ' Comprobamos los importes de las líneas de cobro
            TotalizarImportesLineasCobro()

            HabilitarGroupLineasCobro()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Private Sub RellenarGridResumenesMinutas(ByVal dTable As DataTable, _
                                                ByVal bMostrarSeleccion As Boolean)
        Try

            With m_oForm.GridResumenes
                .SuspendLayout()

                ' Añadimos la columna de selección
                AñadirColumnaSeleccion(dTable)

                ' Anulamos el botón añadir y habilitamos el editar/borrar
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' Recargamos el grid con los datos que siempre esta con máscara
                .Binder.DataSource = dTable

                ' Le decimos que las columnas van como strings
                .SetColumnCellType(iColumnsResumenesMinutas.Fecha, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Id_colegiado, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Resumen_Num, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Nombre, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Estatus_Resumen, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Anticipos, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsResumenesMinutas.Importe, WinDataGrid.CellTypes.[Static])

                ' Ocultamos todas las columnas y mostramos las del resumen
                .SetColHidden(iColumnsResumenesMinutas.id_Resumen + 1, .Binder.InternalColumns.Count, True)

                .SetColHidden(iColumnsResumenesMinutas.Resumen_Num + 1, iColumnsResumenesMinutas.Estatus_Resumen + 1, False)
                ' Mostramos la selección
                If bMostrarSeleccion Then
                    .SetColumnCellType(iColumnsResumenesMinutas.seleccion, WinDataGrid.CellTypes.CheckBox)
                    .SetColHidden(iColumnsResumenesMinutas.seleccion + 1, iColumnsResumenesMinutas.seleccion + 1, False)

                End If

                ' Fijamos los anchos de las columnas
                .AllowResizeToFit = False


                .SetColWidth(iColumnsResumenesMinutas.Nombre + 1, iColumnsResumenesMinutas.Nombre + 1, CInt(iColumnsResumenesWidth.Nombre))
                .SetColWidth(iColumnsResumenesMinutas.Resumen_Num + 1, iColumnsResumenesMinutas.Resumen_Num + 1, 125)
                .SetColWidth(iColumnsResumenesMinutas.Estatus_Resumen + 1, iColumnsResumenesMinutas.Estatus_Resumen + 1, CInt(iColumnsResumenesWidth.Estatus_Resumen))
                .SetColWidth(iColumnsResumenesMinutas.Fecha + 1, iColumnsResumenesMinutas.Fecha + 1, CInt(iColumnsResumenesWidth.Fecha))
                .SetColWidth(iColumnsResumenesMinutas.Importe + 1, iColumnsResumenesMinutas.Importe + 1, CInt(iColumnsResumenesWidth.importe))
                .SetColWidth(iColumnsResumenesMinutas.seleccion + 1, iColumnsResumenesMinutas.seleccion + 1, CInt(iColumnsResumenesWidth.Seleccion))
                .SetColWidth(iColumnsResumenesMinutas.Anticipos + 1, iColumnsResumenesMinutas.Anticipos + 1, CInt(iColumnsResumenesWidth.Anticipos))

                ' Ponemos el formato de moneda
                .Binder.InternalColumns(iColumnsResumenesMinutas.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(iColumnsResumenesMinutas.Anticipos).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                ' Permitimos las cabeceras
                .Properties.RowHeaders = True

                ' Adecuamos el idioma
                .ChangeLanguage(ResourcesPool.Manager)

                .ResumeLayout()
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ' Rellena el grid con las líneas de cobro
    Private Sub RellenarGridLineasCobro(ByVal dTable As DataTable)
        Try

            With m_oForm.GridLineasCobro
                .SuspendLayout()

                ' Recargamos el grid con los datos que siempre esta con máscara
                .Binder.DataSource = dTable

                ' Le decimos que el id de cobro, y resumen van como strings
                .SetColumnCellType(iColumnsLineasCobro.id_cobro, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsLineasCobro.id_resumen, WinDataGrid.CellTypes.[Static])

                ' Le decimos que las fechas son calendarios
                .SetColumnCellType(iColumnsLineasCobro.Fecha, WinDataGrid.CellTypes.MonthCalendar)

                ' Le decimos que el canal es un combo
                .SetColumnCellType(iColumnsLineasCobro.Canal, WinDataGrid.CellTypes.ComboBox)

                ' Le decimos que el importe es moneda
                .SetColumnCellType(iColumnsLineasCobro.importe, WinDataGrid.CellTypes.TextBox)

                ' Pasamos los canales al ComboBox del grid
                .Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.DataSource = m_dTableCanales
                .Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.DisplayMember = m_dTableCanales.Columns(CUENTA).ColumnName
                .Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.ValueMember = m_dTableCanales.Columns(CODIGOCUENTA).ColumnName
                .Binder.InternalColumns(iColumnsLineasCobro.Canal).StyleInfo.CellValueType = Type.GetType("System.Int16")

                .Binder.InternalColumns(iColumnsLineasCobro.importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                ' Ocultamos los identificadores
                .SetColHidden(iColumnsLineasCobro.id_cobro + 1, iColumnsLineasCobro.id_cobro_pago_Linea + 1, True)

                .SetColHidden(iColumnsLineasCobro.Canal + 1, .Binder.InternalColumns.Count, False)

                ' Fijados para que ocupen todo el ancho del grid
                .AllowResizeToFit = False

                .SetColWidth(iColumnsLineasCobro.Canal + 1, iColumnsLineasCobro.Canal + 1, CInt(iColumnsLineasCobroWidth.Canal))
                .SetColWidth(iColumnsLineasCobro.Fecha + 1, iColumnsLineasCobro.Fecha + 1, CInt(iColumnsLineasCobroWidth.Fecha))
                .SetColWidth(iColumnsLineasCobro.importe + 1, iColumnsLineasCobro.importe + 1, CInt(iColumnsLineasCobroWidth.importe))

                .Binder.InternalColumns(iColumnsLineasCobro.importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                ' Permitimos las cabeceras
                .Properties.RowHeaders = True

                ' Adecuamos el idioma
                .ChangeLanguage(ResourcesPool.Manager)

                .ResumeLayout()
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub EditarCanalCobroLineaCobroPago(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Sólo permitimos editar en un campo el crédito de un asiento cuando ya exista el cobro
            If m_bCobroExistente Then
                ' Miramos si ya estamos en modo edición
                With m_oForm.GridLineasCobro
                    If Not m_oForm.GridLineasCobro.EnableEdit Then
                        ' Ponemos el grid por si acaso en modo por defecto
                        .SuspendLayout()
                        m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.Edit)

                        ' permitimos editar
                        .EnableEdit = True

                        ' Le decimos que el id de cobro, y resumen van como strings
                        .SetColumnCellType(iColumnsLineasCobro.id_cobro, WinDataGrid.CellTypes.[Static])
                        .SetColumnCellType(iColumnsLineasCobro.id_resumen, WinDataGrid.CellTypes.[Static])

                        ' Le decimos que la fecha va como string
                        .SetColumnCellType(iColumnsLineasCobro.Fecha, WinDataGrid.CellTypes.[Static])

                        ' Le decimos que el canal es un combo
                        .SetColumnCellType(iColumnsLineasCobro.Canal, WinDataGrid.CellTypes.ComboBox)

                        ' Bloqueamos la configuración del importe para no permitirle cambiarlo
                        .SetColumnCellType(iColumnsLineasCobro.importe, WinDataGrid.CellTypes.[Static])

                        .ResumeLayout()

                    Else
                        ' Obtenemos la tabla de cobros
                        m_dTableLineasCobro = ActualizarCanalCobrosPagos.Copy

                        ' Ponemos el grid por si acaso en modo por defecto
                        .SuspendLayout()

                        ' bloqueamos el grid
                        m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.View)
                        RellenarGridLineasCobro(m_dTableLineasCobro)

                        .ResumeLayout()

                    End If

                End With

            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    Private Function ActualizarCanalCobrosPagos() As DataTable
        Dim oCobrosPagosDal As SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos
        Try
            oCobrosPagosDal = New SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos()

            Return oCobrosPagosDal.ActualizarCanalesCobro(m_dTableLineasCobro, EstadoDeUsuario.UsuarioConectado)


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oCobrosPagosDal = Nothing

        End Try
    End Function

    ' Manejador del link de Anular Cobro --> Borrar las líneas de Cobro
    Private Sub AnularCobro( _
                        ByVal sender As Object, _
                        ByVal e As EventArgs)
        Dim oResumenesEconomicosDal As ResumenesEconomicos
        Dim sNifEncargante As String
        Try
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessagePreguntarAnularCobro"), _
                            MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                m_oForm.Refresh()

                If m_dTableLineasCobro.Rows.Count > 0 Then

                    ' Creamos una instancia a comunicador
                    oResumenesEconomicosDal = New ResumenesEconomicos

                    m_oForm.Cursor = Cursors.WaitCursor

                    ' Mandamos la insrucción de borrar al coordinador, si no devuelve verdadero ha habido un problema
                    If Not oResumenesEconomicosDal.BorrarCobro(CInt(m_dTableLineasCobro.Rows(0)("Id_Cobro_Pago")), EstadoDeUsuario.UsuarioConectado) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAnularCobroMinutaError"))
                    Else
                        ' En caso contrario reseteamos el formulario
                        sNifEncargante = m_sNifEncargante
                        m_oForm.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCobroEliminado"))
                        ResetForm()
                        m_sNifEncargante = sNifEncargante
                        m_oForm.Refresh()
                        m_oForm.Cursor = Cursors.WaitCursor
                        Refrescar()
                        m_oForm.Cursor = Cursors.Default
                    End If

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            m_oForm.Cursor = Cursors.Default
            oResumenesEconomicosDal = Nothing
        End Try
    End Sub

    ' Añade al DataTable la columna de selección, marcada por defecto
    ' -- Le pasamos una tabla de resúmenes o minutas
    Private Sub AñadirColumnaSeleccion( _
                    ByVal m_dTable As DataTable)
        Dim iContador As Integer
        Try
            ' Añadimos la columna de selección *
            If Not m_dTable.Columns.Contains(" ") Then
                m_dTable.Columns.Add(" ", Type.GetType("System.Int16"))
                m_dTable.Columns(" ").DefaultValue = 1

                For iContador = 0 To m_dTable.Rows.Count - 1
                    m_dTable.Rows(iContador).Item(" ") = 1
                Next iContador
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    Private Sub TotalizarImportesResumenes()
        Try

            DameImporteResumenes()

            m_oForm.textBoxImporteTotal.DecimalNumber = m_dImporteResumenes

            DameImporteAnticipos()

            m_oForm.textboxImporteAnticipos.DecimalNumber = m_dImporteResumenesAnticipos

            DameImportePendiente()

            m_oForm.textboxPendiente.DecimalNumber = m_dImportePendiente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    Private Sub TotalizarImportesResumenesAnticipos()
        Try

            DameImporteAnticipos()

            m_oForm.textboxImporteAnticipos.DecimalNumber = m_dImporteResumenesAnticipos

            DameImportePendiente()

            m_oForm.textboxPendiente.DecimalNumber = m_dImportePendiente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ' Totalizamos el Cobro.
    Private Sub TotalizarImportesLineasCobro()
        Try

            DameImporteLineasCobro()

            m_oForm.TextBoxImporteCobro.DecimalNumber = m_dImporteCobro

            ' El pendiente es el resultado de la resta del TextBoxImporteTotal (Resum-Anticipos) y TextBoxImporteCobro 

            DameImportePendiente()

            m_oForm.textboxPendiente.DecimalNumber = m_dImportePendiente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


    Private Sub DameImportePendiente()
        Try

            m_dImportePendiente = m_dImporteResumenes - m_dImporteResumenesAnticipos - m_dImporteCobro

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub DameImporteResumenes()
        Dim iContador As Integer
        Try

            m_dImporteResumenes = 0

            If Not IsNothing(m_dTableResumenes) Then

                With m_dTableResumenes
                    For iContador = 0 To .Rows.Count - 1

                        If IsNumeric(.Rows(iContador)(iColumnsResumenesMinutas.Importe)) Then
                            m_dImporteResumenes += .Rows(iContador)(iColumnsResumenesMinutas.Importe)
                        End If

                    Next iContador

                End With
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub DameImporteAnticipos()
        Dim iContador As Integer
        Try

            m_dImporteResumenesAnticipos = 0

            If Not IsNothing(m_dTableResumenes) Then

                With m_dTableResumenes
                    For iContador = 0 To .Rows.Count - 1

                        If IsNumeric(.Rows(iContador)(iColumnsResumenesMinutas.Anticipos)) Then
                            m_dImporteResumenesAnticipos += .Rows(iContador)(iColumnsResumenesMinutas.Anticipos)
                        End If

                    Next iContador

                End With
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    Private Sub DameImporteLineasCobro()
        Dim iContador As Integer
        Try

            m_dImporteCobro = 0

            If Not IsNothing(m_dTableLineasCobro) Then

                With m_dTableLineasCobro
                    For iContador = 0 To .Rows.Count - 1

                        If IsNumeric(.Rows(iContador)(iColumnsLineasCobro.importe)) Then
                            m_dImporteCobro += .Rows(iContador)(iColumnsLineasCobro.importe)
                        End If

                    Next iContador
                End With
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    Private Sub CompruebaResumenesMinutasSeleccionados()
        Dim iContador As Integer
        Dim dRefilaMinuta As DataRow
        Try
            If Not IsNothing(m_dSetResumenes) AndAlso _
            Not IsNothing(m_dSetResumenes.Tables("Resumenes_Generados")) Then

                Dim dTableSeleccion As DataTable

                dTableSeleccion = m_dSetResumenes.Tables("Resumenes_Generados")

                ' Limpiamos o creamos la tabla de resúmenes
                CreaTablaResumenesMinutas()

                If m_bMultipleSeleccion Then

                    For iContador = 0 To dTableSeleccion.Rows.Count - 1

                        If Not IsDBNull(dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.seleccion)) AndAlso _
                        dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.seleccion) = 1 Then

                            ' Cargamos en la tabla resúmenes lo que nos ha devuelto la base de datos
                            dRefilaMinuta = m_dTableResumenes.NewRow

                            dRefilaMinuta("Id_resumen") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.id_Resumen)
                            dRefilaMinuta("Id_Entidad_Colegiado") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Id_Entidad_Colegiado)
                            dRefilaMinuta("Resumen_Num") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Resumen_Num)
                            dRefilaMinuta("Id_Colegiado") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Id_colegiado)
                            dRefilaMinuta(NOMBRE) = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Nombre)
                            dRefilaMinuta("Importe") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Importe)
                            dRefilaMinuta("Anticipos") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Anticipos)
                            dRefilaMinuta("Fecha") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Fecha)
                            dRefilaMinuta("Estatus") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Estatus_Resumen)

                            m_dTableResumenes.Rows.Add(dRefilaMinuta)
                        End If
                    Next iContador
                Else

                    For iContador = 0 To dTableSeleccion.Rows.Count - 1
                        ' Cargamos en la tabla resúmenes lo que nos ha devuelto la base de datos
                        dRefilaMinuta = m_dTableResumenes.NewRow
                        dRefilaMinuta("Id_resumen") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.id_Resumen)
                        dRefilaMinuta("Id_Entidad_Colegiado") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Id_Entidad_Colegiado)
                        dRefilaMinuta("Resumen_Num") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Resumen_Num)
                        dRefilaMinuta("Id_Colegiado") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Id_colegiado)
                        dRefilaMinuta(NOMBRE) = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Nombre)
                        dRefilaMinuta("Importe") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Importe)
                        dRefilaMinuta("Anticipos") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Anticipos)
                        dRefilaMinuta("Fecha") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Fecha)
                        dRefilaMinuta("Estatus") = dTableSeleccion.Rows(iContador)(iColumnsResumenesMinutas.Estatus_Resumen)

                        m_dTableResumenes.Rows.Add(dRefilaMinuta)
                    Next iContador
                End If

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    Private Sub CreaTablaResumenesMinutas()
        Try
            ' Creamos las columnas de la tabla que utilizaremos para guardar los resúmenes seleccionados
            ' Limpiamos o creamos la tabla de resúmenes
            m_dTableResumenes = New DataTable

            m_dTableResumenes.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add(NOMBRE, Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Anticipos", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumenes.Columns.Add("Estatus", Type.GetType("System.String"))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ' Creamos la tabla que utilizaremos para guardar las lineas de cobro
    Private Sub CreaTablaLineasCobro()
        Try
            ' Limpiamos o creamos la tabla de líneas de cobro
            m_dTableLineasCobro = New DataTable
            m_dTableLineasCobro.TableName = "TablaLineasCobro"
            m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Id_Resumen", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago_Linea", Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add(CUENTA, Type.GetType("System.String"))
            m_dTableLineasCobro.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableLineasCobro.Columns.Add("Importe", Type.GetType("System.Double"))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub


    ' CargarTipos
    Private Sub CargarTipos()
        Dim oCache As CacheBDCliente

        Try

            ' Creamos un dataset para tipos
            m_dsetTipos = New DataSet


            ' Llamaos al Cache local para filtrar los datos de lo estrictamente necesario
            oCache = New CacheBDCliente

            ' Interrogamos a los datos de Tablas de Tipos sobre los canales de Cobro del Sistema
            Dim oDriver As DriverDBLogic = New DriverDBLogic
            oDriver.iBaseInteraccion = 1
            m_dTableCanales = oDriver.GetCanalesCobro
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oCache = Nothing
        End Try
    End Sub

    Private Sub EstableceTituloSolapa()
        Try
            If Not m_oForm.NifEncargante = "" Then
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobro") & " (Enc. " & m_oForm.NifEncargante & ")"
            Else
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobro") & " (Enc. "
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub
    ' Refrescar
    Private Sub Refrescar()
        Try
            ' Ponemos el día de hoy
            m_oForm.dtPickerFechaFactura.Value = CDate(Now.ToShortDateString)

            ' Si tenemos un identificador de resumen dejamos de hacer caso a la entidad pasada al form
            If m_iIdResumen <> -1 Then

                ' Seleccionamos sólo una
                m_bMultipleSeleccion = False
                DameCobrosResumen(m_iIdResumen)

                If Not m_bCobroExistente Then

                    ControlesModoEdicion()

                End If

                m_dTableLineasCobro = m_dSetResumenes.Tables("Cobros_Resumen").Copy

                ' Si tenemos Nif encargante
                If Not m_sNifEncargante = "" Then

                    m_oForm.textboxEntidad.Text = m_sNifEncargante

                    m_oForm.textboxNombre.Text = m_sNombreEncargante

                End If

                ' Mostramos los resúmenes pendientes
                MostrarResumenesPendientesEntidad()

                ' Mostramos la fecha de la factura
                MostrarFechaFactura()

                ' Mostramos las lineas de cobro-pago
                RellenarGridLineasCobro(m_dTableLineasCobro)

                ' Comprobamos los resúmenes totalizados
                OperacionesTotalizado()

                ' Si ya existe el cobro pasamos a modo consulta
                If m_bCobroExistente Then
                    ModoConsulta()
                End If

            Else
                m_bMultipleSeleccion = True
                ModoEdicion()

                ' Creamos las tablas vacías
                CreaTablaLineasCobro()
                CreaTablaResumenesMinutas()

                ' Mostramos las lineas de cobro vacías
                RellenarGridLineasCobro(m_dTableLineasCobro)

                ' buscamos los resúmenes de todos los contratos de la entidad que tengan el Id_Estado_Pago 0 y mostramos 
                If Not m_sNifEncargante = "" And m_iIdEntidadEncargante = -1 Then
                    m_oForm.textboxEntidad.Text = m_sNifEncargante
                    BuscarYMostrarResumenesEntidadPendientes()
                ElseIf Not m_iIdEntidadEncargante = -1 Then


                    ' buscamos los resúmenes de todos los contratos de la entidad que tengan el Id_Estado_Pago 0 y mostramos 
                    BuscarYMostrarResumenesEntidadPendientes()
                Else
                    RellenarGridResumenesMinutas(m_dTableResumenes, m_bMultipleSeleccion)
                    OperacionesTotalizado()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub


#End Region

#Region "Impresión como documento"

    ' Imprime todos los resúmenes del grid

    Private Sub ImprimirResumenes(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim arrListCotenidosLiquidacion As ArrayList
        Dim iContador As Integer
        Dim ds As DataSet
        Dim oContenidoInforme As ContenidoInformesImpresion
        Dim frmVistaPrevia As FormPrintPreviewEvlaRex
        ' Añadimos la clase que implementa IPrintable
        Dim objImpressions As InformesImpresion
        Dim resEconDal As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Try

            ' Guardamos en un arrayList dónde almacenaremos los formularios que vamos a imprimir
            arrListCotenidosLiquidacion = New ArrayList

            ' Vamos añadiendo los document a imprimir a la coleccion para poder pasarlos despues
            ' a InformeImpresion el cual se pintara como un único informe.

            ' Comprobamos que tengamos resúmenes
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables("Resumenes_Generados").Rows.Count > 0 Then

                ' Si no hay una celda seleccionada asignamos la primera
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                ' Miramos si tenemos resúmenes que procesar de los que se han seleccionado
                If m_dTableResumenes.Rows.Count > 0 Then
                    Me.m_oForm.Cursor = Cursors.WaitCursor

                    m_oForm.Refresh()

                    ' Hacemos la llamada a la base de datos y rellenamos el DataSet ds
                    For iContador = 0 To m_dTableResumenes.Rows.Count - 1

                        ' RELLENAMOS EL DATASET PARA EL RESÚMEN Nº iContador
                        resEconDal = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
                        ' Obtenemos los datos de la Liquidación.
                        ds = resEconDal.dSetGetMinutaImpresionInfo _
                                        (CInt(m_dTableResumenes.Rows(iContador).Item("id_Resumen")), EstadoDeUsuario.CodigoDelegacion, CInt(ResourcesPool.ActualLanguage))

                        ' Indicamos el nombre que va a tener el Dataset.
                        ' Será el nombre que tendrá cada uno de los contenidos en el informe final.
                        ds.DataSetName = "MINUTA"

                        ' Rellenamos el informe con el DataSet que contiene la información.
                        oContenidoInforme = New ContenidoInformesImpresion(ds)

                        ' Añadimos al informe actual al array de informes.
                        arrListCotenidosLiquidacion.Add(oContenidoInforme)

                    Next iContador

                    objImpressions = New SolteVan.ComponentesDeServicio.InformesImpresion(arrListCotenidosLiquidacion)

                    With objImpressions
                        'Creamos un nuevo formulario de vista previa.
                        frmVistaPrevia = New FormPrintPreviewEvlaRex(.PrinterSettings, True, True, True, True)

                        frmVistaPrevia.Document = objImpressions

                        RaiseEvent FormShow(frmVistaPrevia, True)

                        .PrinterSettings = frmVistaPrevia.OldPrinterSettings

                        m_oForm.Cursor = Cursors.Default

                        m_oForm.Refresh()
                    End With
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayLiquidacionesSeleccionadas"))
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            m_oForm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_oForm.Cursor = Cursors.Default

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            resEconDal = Nothing
            arrListCotenidosLiquidacion = Nothing
            oContenidoInforme = Nothing
            objImpressions = Nothing
            frmVistaPrevia = Nothing
            ds = Nothing
        End Try

    End Sub

#End Region


#Region "Controles y Manejadores del modo de Toolbar"
    Private Sub MostrarFechaFactura()
        Try

            If Not m_dSetResumenes Is Nothing AndAlso _
                            Not m_dSetResumenes.Tables("Factura_Resumen") Is Nothing AndAlso _
                                    m_dSetResumenes.Tables("Factura_Resumen").Rows.Count > 0 AndAlso _
                                            Not m_dSetResumenes.Tables("Factura_Resumen").Rows(0)("fecha") Is DBNull.Value Then
                m_oForm.dtPickerFechaFactura.Value = m_dSetResumenes.Tables("Factura_Resumen").Rows(0)("fecha")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ' SUB que dada una tabla coloca el grid de resumenes con esos datos con las opciones
    ' requeridas
    Private Sub RellenarGridResumenes( _
                            ByVal dSourceTable As DataTable, ByVal bMultiSeleccion As Boolean)
        Try
            ' Designamos rellenar el GridResumenes con los resumenes encontrados
            RellenarGridResumenesMinutas(dSourceTable, bMultiSeleccion)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub RellenarGridResumenes( _
                            ByVal dSourceTable As DataTable)
        Try
            ' No Multiseleccion por defecto
            RellenarGridResumenes(dSourceTable, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Private Sub CompruebaResumenesSeleccionados()
        Try

            CompruebaResumenesMinutasSeleccionados()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub CobrarResumen()
        Dim oCobrosPagosDal As SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos
        Try
            oCobrosPagosDal = New SolteVan.ComponentesDeServidor.GestionEconomica.CobrosPagos

            m_dSetResumenes = oCobrosPagosDal.CobrarResumenesMinuta(CDate(m_oForm.dtPickerFechaFactura.Value.ToShortDateString), _
                                        m_dTableLineasCobro, m_dTableResumenes, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oCobrosPagosDal = Nothing
        End Try


    End Sub
    ' Función que muestra los resúmenes pendientes de contrato
    Private Sub MostrarResumenesPendientesEntidad()
        Try

            ' En el DS tenemos todos los contratos de la entidad que tengan el Id_Estado_Pago 0
            ' Mostramos los resúmens de cada contrato
            If (Not m_sNifEncargante = "") Or m_iIdEntidadEncargante <> -1 Then
                RellenarGridResumenesMinutas(m_dSetResumenes.Tables("Resumenes_Generados"), m_bMultipleSeleccion)
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ' Función que muestra el nombre de la entidad
    Private Sub MostrarNombreEntidad()
        Try

            If (Not m_sNifEncargante = "") Or m_iIdEntidadEncargante <> -1 Then
                If m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows.Count > 0 Then
                    m_oForm.textboxNombre.Text = CStr(m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows(0).Item(NOMBRE))
                    ' Guardamos el Nif y el Nombre del Encargante
                    If m_sNifEncargante = "" Then
                        m_oForm.textboxEntidad.Text = CStr(m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows(0).Item("Nif"))
                        m_sNifEncargante = CStr(m_dSetResumenes.Tables(NOMBRE_ENTIDAD).Rows(0).Item("Nif"))
                    End If

                Else
                    m_oForm.textboxNombre.Text = ""
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


    Private Sub ControlesModoEdicion()
        Try

            ' Bloqueamos el nombre de la entidad y todos los TextBox que contienen importes
            m_oForm.textboxNombre.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textBoxImporteTotal.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxImporteAnticipos.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxPendiente.ChangeDisplayMode(DisplayModes.View)
            m_oForm.TextBoxImporteCobro.ChangeDisplayMode(DisplayModes.View)

            'Menus
            WinMenuNuevoCobro.Enabled = True
            WinMenuBuscarResumenes.Enabled = True
            WinMenuCobrar.Enabled = False

            m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.VerAsiento).Enabled = False
            m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirResumen).Enabled = False
            m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirFactura).Enabled = False
            m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.BorrarCobroEncargante).Enabled = False
            m_WinXPcontextMenu.Item(2).Item(iItemsMenuAnticipos.Anticipos).Enabled = True

            ' mostramos todo lo referente al anticipo
            m_oForm.labelImporteAnticipos.Visible = True
            m_oForm.textboxImporteAnticipos.Visible = True


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub ModoEdicion()
        Try

            m_oForm.SuspendLayout()

            ' Cambiamos de página a editable por única vez
            m_oForm.ChangeDisplayMode(DisplayModes.Edit)

            ControlesModoEdicion()

            m_oForm.ResumeLayout()


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Private Sub ModoConsulta()
        Try


            m_oForm.SuspendLayout()

            ' Cambiamos de página a solo lectura
            m_oForm.ChangeDisplayMode(DisplayModes.View)

            ControlesModoConsulta()

            m_oForm.ResumeLayout()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub ModoDomiciliacion()
        Try


            ' Ocultamos la entidad
            m_oForm.labelEntidad.Visible = False
            m_oForm.textboxEntidad.Visible = False
            m_oForm.labelNombre.Visible = False
            m_oForm.textboxNombre.Visible = False


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub ControlesModoConsulta()
        Try

            ' Bloqueamos el grid
            m_oForm.GridLineasCobro.ChangeDisplayMode(DisplayModes.View)

            'Menus
            WinMenuNuevoCobro.Enabled = True
            WinMenuBuscarResumenes.Enabled = False
            WinMenuCobrar.Enabled = False

            ' Si hay un cobro grabado podemos ver el asiento contable, ver la liquidacíon con resúmen y facturación
            ' y su orden de domiciliación.
            If m_bCobroExistente Then
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.VerAsiento).Enabled = True
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirResumen).Enabled = True
                m_WinXPcontextMenu.Item(2).Item(iItemsMenuAnticipos.Anticipos).Enabled = True

                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirFactura).Enabled = True
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.BorrarCobroEncargante).Enabled = True

            Else
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.VerAsiento).Enabled = False
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirResumen).Enabled = False
                m_WinXPcontextMenu.Item(2).Item(iItemsMenuAnticipos.Anticipos).Enabled = False

                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.ImprimirFactura).Enabled = False
                m_WinXPcontextMenu.Item(1).Item(iItemsMenuCobros.BorrarCobroEncargante).Enabled = False

            End If


            ' mostramos todo lo referente al anticipo
            m_oForm.labelImporteAnticipos.Visible = True
            m_oForm.textboxImporteAnticipos.Visible = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region


#Region "Cambio de Idioma"
    ' Método de cambio de idioma
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try


            EstableceTituloSolapa()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#End Region

End Class
