' Drives a form for searching, selecting, printing and collecting economic summaries (minutas).
' The form's controls and context menu call into this class, and searches go through the server
' component ResumenesEconomicos. Results land in m_dSetResumenes, whose RESUMENES_GENERADOS table
' is bound to GridResumenes. After Form_Load or a search fills the grid, ControlesModoEdicion sets
' the selection column and menu items from the chosen status and from whether a NIF was searched.
' Printing and payment first copy the marked rows into m_dTableResumenes. Inner methods log
' unexpected errors once and rethrow LogSavedException; menu handlers show an error dialog
' instead.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServicio
Imports Generic.UtilityForms

Public Class FormGestionMinutasCode
#Region " Attributes "
    ''' <summary>
    ''' The form whose controls this class reads and sets; every method below works through it.
    ''' </summary>
    Private m_oForm As FormGestionMinutas
    'Menú contextual botania del formulario
    Private m_WinXPcontextMenu As Forms.WinXPContextMenuGroup
    Private m_oCache As CacheBDCliente
    ''' <summary>
    ''' Status types loaded by CargarTablasTipos in the current language and bound to comboEstatus
    ''' by CargarCombos.
    ''' </summary>
    Private m_dsetTipos As DataSet
    ''' <summary>
    ''' Rows chosen for printing or payment. CompruebaResumenesSeleccionados rebuilds it each time,
    ''' and Form_Load binds the empty version so the grid has columns before any search.
    ''' </summary>
    Private m_dTableResumenes As DataTable
    ''' <summary>
    ''' Last search result. Its RESUMENES_GENERADOS table is what the grid shows and what the menu
    ''' actions read; it stays Nothing until the first search.
    ''' </summary>
    Friend m_dSetResumenes As DataSet
    Private m_WXPContextMenuGroup As WinPanel

    ''' <summary>
    ''' Set from the colegiado textbox by BuscarResumenes; it is -1 when no value was given or the
    ''' text was not numeric.
    ''' </summary>
    Private m_iIdColegiado As Integer
    ''' <summary>
    ''' NIF used by the last search, cleared at the start of every BuscarResumenes.
    ''' ControlesModoEdicion picks multiple or single selection depending on whether it is empty.
    ''' </summary>
    Private m_sNifEncargante As String
    Private m_sNumMinuta As String
    Private m_sEstatusMinuta As String
    Private m_bNoLanzarEvento As Boolean
    ''' <summary>
    ''' True means rows are chosen through the checkbox column; False means only the current grid
    ''' row is used.
    ''' </summary>
    Private m_bSeleccionMultiple As Boolean

    ' Gestion idioma
    Private m_iCurrentLanguage As LanguagesClass.Languages
    ''' <summary>
    ''' Together with m_iCurrentLanguage, lets ChangeLanguage skip reloading when the language has
    ''' not changed since the last load.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean

    'Muestra si el form ha terminado de cargarse
    Private m_bFormLoad As Boolean

#End Region

#Region " Constantes "
    Private Const CONCEPTOS_ECONOMICOS_ENTIDAD As String = "Conceptos_Economicos_Entidad"
    Private Const RESUMENES_GENERADOS As String = "Resumenes_Generados"
    Private Const NOMBRE As String = "Nombre"
    Private Const TIPOS_CONCEPTOS_ECONOMICOS As String = "Tipos_Conceptos_Economicos"
    Private Const TIPOS_RESUMENES_ECONOMICOS_ESTATUS As String = "Tipos_Resumenes_Economicos_Estatus"
    Private Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"
    Private Const ID_ESTATUS_RESUMEN As String = "Id_Estatus"
    Private Const ID_ENTIDAD_TORTAFEN As String = "0"

    'Formateo para las Celdas del Grid de Resumenes
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    ''' <summary>
    ''' These formats are set on the binder columns in RellenarGridResumenes. The monetary format
    ''' shows 1234.5 as 1,234.50 under a culture that groups with commas and uses a point for
    ''' decimals; the date format shows day, month and two-digit year joined by hyphens.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_DATE As String = "dd-MM-yy"

    'Codigo de Estatus de los Resumenes que usamos
    Private Const CODIGO_ESTATUS_RESUMEN_PROVISIONAL As String = "P"
    Private Const CODIGO_ESTATUS_RESUMEN_CONFIRMADO As String = "C"
    Private Const CODIGO_ESTATUS_RESUMEN_COBRADO As String = "Z"
    Private Const CODIGO_ESTATUS_RESUMEN_TRANSFERIDO As String = "T"

    'PARA SOLICITUD 20581
    Private Const FILTRO_ESTATUS_MINUTAS As String = "Tipos_Resumenes_Economicos_Estatus.id_estatus in ('P','Z')"

#End Region

#Region " PlatineBusinessId "
    Private Const COLEGIADO As Integer = 1
    Private Const ENCARGANTE As Integer = 2
#End Region

#Region " PlatineLanguageConstants "
    ''' <summary>
    ''' Resource key for the error title shown when ImprimirMinuta fails.
    ''' </summary>
    Private Const m_MESSAGE_IMPRIMIRMINUTA_ERROR = "TextImprimirMinutaError"
#End Region

#Region " PlatineEnumerations "
    ''' <summary>
    ''' Column positions of RESUMENES_GENERADOS. Seleccion (15) is the column that
    ''' AñadirColumnaSeleccion appends after the 15 server columns. Grid columns are these values
    ''' plus one because grid column 0 is the row header; for example NifCliente 6 is grid column 7.
    ''' </summary>
    Private Enum iColumnsResumenes
        id_Resumen
        Id_Entidad_Colegiado
        Id_Entidad_Encargante
        Resumen_Num
        Id_Colegiado
        Colegiado
        NifCliente
        Cliente
        Importe
        Irpf
        Iva
        Total
        Fecha
        Documento
        Estatus_Resumen
        Seleccion
    End Enum

    'Enumeracion para los Tamaños de las Columnas del Grid de Resumenes
    Private Enum iColumnsResumenesWidth
        ''' <summary>
        ''' Widths passed to SetColWidth. Nombre is used for the Cliente column, and Seleccion is
        ''' applied only when that column is shown.
        ''' </summary>
        Resumen_Num = 120
        NifCliente = 65
        id_Colegiado = 30
        Nombre = 140
        Importe = 60
        Iva = 50
        Irpf = 50
        Total = 60
        Fecha = 50
        Documento = 70
        Seleccion = 20
    End Enum
#End Region

#Region " PlatineEventHandlers "
    ''' <summary>
    ''' Raised with a newly built form for the host to show. Every raise in this class passes True
    ''' as the second argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region " PlatineGetters "
    ''' <summary>
    ''' Lets the host place the menu group; the menu and item positions described at
    ''' m_WinXPcontextMenu apply to it.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property
#End Region

#Region " InitWinXPContextMenu "
    ''' <summary>
    ''' Registers three menus in the order main, print, payment. The position of each AddMenuItem
    ''' call fixes the (menu, item) index that ControlesModoEdicion uses; for example IrALiquidacion
    ''' is Item(1)(3) and CobrarResumen is Item(2)(0).
    ''' </summary>
    Private Sub InitWinXPContextMenu()
        Try

            'menu contextual botonm derecho del raton
            m_WinXPcontextMenu = New Forms.WinXPContextMenuGroup()

            Dim WinMenu As New Forms.WinXPContextMenu
            Dim WinMenuImprimir As New Forms.WinXPContextMenu
            Dim WinMenuCobro As New Forms.WinXPContextMenu


            WinMenu.ResourceKeyForText = "TextMenuGestionEconomicaGestionMinutas"
            WinMenu.AddMenuItem("TextMenuGestionEconomicaBuscarMinutas", AddressOf MenuBuscarResumenes)
            WinMenu.AddMenuItem("TextMenuGestionEconomicaSeleccionarResumenes", AddressOf SeleccionarResumenes)

            'Menu PRINT
            WinMenuImprimir.ResourceKeyForText = "TextMenuGestionEconomicaImpresion"
            WinMenuImprimir.AddMenuItem("TextMenuGestionEconomicaImprimir", AddressOf ImprimirMinuta)
            WinMenuImprimir.AddMenuItem("TextMenuVerAsientoCobro", AddressOf VerAsientos)
            WinMenuImprimir.AddMenuItem("TextMenuGestionEconomicaVerCobro", AddressOf VerCobro)

            WinMenuImprimir.AddMenuItem("TextIraLiquidacion", AddressOf IrALiquidacion)


            'Menu COBRO
            WinMenuCobro.ResourceKeyForText = "TextMenuGestionEconomicaCobrarMinuta"
            WinMenuCobro.AddMenuItem("TextMenuGestionEconomicaCobrarMinuta", AddressOf CobrarResumen)

            m_WinXPcontextMenu.AddContextMenu(WinMenu)
            m_WinXPcontextMenu.AddContextMenu(WinMenuImprimir)
            m_WinXPcontextMenu.AddContextMenu(WinMenuCobro)

        Catch ex As LogSavedException
            ' An exception already logged passes up unchanged; any other is logged remotely once
            ' and replaced by a LogSavedException. Every method in the class repeats this pattern.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region " PlatineConstructors "
    ''' <summary>
    ''' Stores the form and builds the context menu. The grid and the status combo are filled later,
    ''' by Form_Load and ChangeLanguage.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormGestionMinutas)
        MyBase.New()
        Try
            m_oForm = frmForm
            m_WinXPcontextMenu = New WinXPContextMenuGroup()

            InitWinXPContextMenu()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region " PlatineEventCallBackMethods "
    ''' <summary>
    ''' Enter runs the search and then ControlesModoEdicion, and the order matters. The search
    ''' refreshes m_sNifEncargante and rebinds the grid with the selection column hidden;
    ''' ControlesModoEdicion then decides that column's visibility and the menu states from the
    ''' fresh values.
    ''' </summary>
    Friend Sub textboxNumMinuta_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then

                BuscarMostrarResumenes()
                ControlesModoEdicion()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the minuta number textbox: search, then menu and selection state.
    ''' </summary>
    Friend Sub textboxNif_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then


                BuscarMostrarResumenes()
                ControlesModoEdicion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the minuta number textbox; non-numeric text here is ignored by BuscarResumenes.
    ''' </summary>
    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then


                BuscarMostrarResumenes()
                ControlesModoEdicion()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while m_bFormLoad is False. The pending-settlement checkbox is shown only for
    ''' the cobrado status and is unchecked on every change, so BuscarResumenes filters on it only
    ''' after the user ticks it again.
    ''' </summary>
    Friend Sub comboEstatus_SelectedValueChanged()
        Try
            If m_bFormLoad Then

                If m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_COBRADO Then

                    m_oForm.checkBoxPendientesLiquidar.Visible = True

                    m_oForm.checkBoxPendientesLiquidar.Checked = False

                Else

                    m_oForm.checkBoxPendientesLiquidar.Visible = False

                    m_oForm.checkBoxPendientesLiquidar.Checked = False
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' ResetForm sets the defaults, the empty selection table gets its checkbox column and is
    ''' bound, and then the form's parameters decide whether an initial search runs. A minuta number
    ''' wins over a NIF; with only a NIF the status is forced to provisional. Both branches uncheck
    ''' the date box so the last-month range from ResetForm does not narrow the search. ModoEdicion
    ''' runs after the grid is filled so the selection column and menus match the status.
    ''' </summary>
    Friend Sub Form_Load()
        Try
            ResetForm()

            CreaTablaResumenes()
            AñadirColumnaSeleccion(m_dTableResumenes)

            m_sNumMinuta = m_oForm.NumMinuta
            m_sNifEncargante = m_oForm.NifEncargante

            m_sEstatusMinuta = m_oForm.EstatusMinuta


            'GESTION MINUTAS

            If m_sNifEncargante = "" And m_sNumMinuta = "" Then

                ' Rellena el grid de minutas
                RellenarGridResumenes(m_dTableResumenes)

            ElseIf m_sNumMinuta <> "" Then

                m_oForm.checkboxFechas.Checked = False
                m_oForm.textboxNumMinuta.Text = m_sNumMinuta

                m_oForm.comboEstatus.SelectedValue = m_sEstatusMinuta

                BuscarResumenes()
                ' Each new result table needs the selection column before it is bound; Seleccion
                ' (15) and SeleccionarResumenes depend on it.
                AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
                RellenarGridResumenes(m_dSetResumenes.Tables(RESUMENES_GENERADOS))

            ElseIf m_sNifEncargante <> "" Then

                m_oForm.checkboxFechas.Checked = False
                m_oForm.textboxNif.Text = m_sNifEncargante
                m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL

                BuscarResumenes()
                AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
                RellenarGridResumenes(m_dSetResumenes.Tables(RESUMENES_GENERADOS))

            End If

            ModoEdicion()
            ' The checkbox starts hidden whatever status was set, until
            ' comboEstatus_SelectedValueChanged shows it.
            m_oForm.checkBoxPendientesLiquidar.Visible = False
            m_oForm.checkBoxPendientesLiquidar.Checked = False

            ' From here on, status changes reach comboEstatus_SelectedValueChanged and
            ' ChangeLanguage keeps the current status.
            m_bFormLoad = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Opens the settlement containing the current row's minuta. It reads id_Resumen from grid
    ''' column 1 and asks the server for Liquidacion_Minuta_Cobrada. When at least one row comes
    ''' back, it opens FormGestionResumenes with the row's Id_Colegiado (grid column 5) and the
    ''' first Liquidacion_Num; with no row, nothing is shown.
    ''' </summary>
    Private Sub IrALiquidacion(ByVal sender As Object, ByVal e As EventArgs)

        Dim dSetliquidacion As DataSet
        Dim m_oManager As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim formMinutas As FormGestionResumenes


        Try

            m_oManager = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

            Dim numLiquidacion As String

            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                ' Row -1 means there is no current cell and row 0 is the header row, so row 1, the
                ' first data row, is made current before any cell is read.
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Or m_oForm.GridResumenes.CurrentCell.RowIndex = 0 Then

                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)

                End If


                dSetliquidacion = m_oManager.dSetGetLiquidacionDeMinutaCobrada(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.id_Resumen + 1).Text)

                If dSetliquidacion.Tables("Liquidacion_Minuta_Cobrada").Rows.Count > 0 Then

                    numLiquidacion = dSetliquidacion.Tables("Liquidacion_Minuta_Cobrada").Rows(0).Item("Liquidacion_Num")

                    formMinutas = New FormGestionResumenes(CInt(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Id_Colegiado + 1).Text), numLiquidacion)

                    RaiseEvent FormShow(formMinutas, True)
                End If


            End If

        Catch ex As LogSavedException
            ' As a menu entry point, this method shows errors instead of rethrowing them.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            dSetliquidacion = Nothing
            m_oManager = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets the selection column (index 15, Seleccion) to 1 on every result row, and the bound grid
    ''' then shows every checkbox ticked. Until then rows hold DBNull there, because the column was
    ''' added after they existed.
    ''' </summary>
    Private Sub SeleccionarResumenes(ByVal sender As Object, ByVal e As EventArgs)

        Dim i As Integer

        Try


            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) Then

                For i = 0 To m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count - 1

                    m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(i).Item(15) = 1

                Next

            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Menu version of the Enter handlers: search, then refresh selection mode and menus.
    ''' </summary>
    Private Sub MenuBuscarResumenes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            BuscarMostrarResumenes()
            ControlesModoEdicion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when a number was typed and exactly one row came back. It aligns comboEstatus with
    ''' that row's status (column 14), calling ControlesModoEdicion only when the combo value
    ''' actually changes. It then compares the row's Id_Colegiado (column 4) and NifCliente (column
    ''' 6) with the textboxes and unchecks the date filter.
    ''' </summary>
    Private Sub ActualizaControlesBusquedaPorCodigoLiquidacion()

        Try
            'Para que dos tecleos sobre el mismo NumMinuta no sature el rendimiento de la aplicacion
            'Acualizamos el NifColegiado, Colegiado y el EstatusMinuta
            If m_oForm.textboxNumMinuta.Text.Trim() <> "" And Not IsNothing(m_dSetResumenes) And m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count = 1 Then
                'Actualizamos EstatusMinuta
                If m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(14) = "P" Then
                    If m_oForm.comboEstatus.SelectedValue <> "P" Then
                        m_oForm.comboEstatus.SelectedValue = "P"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(14) = "C" Then
                    If m_oForm.comboEstatus.SelectedValue <> "C" Then
                        m_oForm.comboEstatus.SelectedValue = "C"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(14) = "Z" Then
                    If m_oForm.comboEstatus.SelectedValue <> "Z" Then
                        m_oForm.comboEstatus.SelectedValue = "Z"
                        ControlesModoEdicion()
                    End If
                ElseIf m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(14) = "T" Then
                    If m_oForm.comboEstatus.SelectedValue <> "T" Then
                        m_oForm.comboEstatus.SelectedValue = "T"
                        ControlesModoEdicion()
                    End If
                End If
                'Actaulizamos Colegiado
                If CStr(m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(4)) <> m_oForm.textboxColegiado.Text.Trim() Then
                    If m_oForm.textboxColegiado.Text.Trim() = "" Then
                        m_oForm.textboxColegiado.Text = ""
                    Else
                        m_oForm.textboxColegiado.Text = m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(4)
                    End If
                End If
                'Actualizamos NifColegiado
                If CStr(m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(6)) <> m_oForm.textboxNif.Text.Trim() Then
                    If m_oForm.textboxNif.Text.Trim() = "" Then
                        m_oForm.textboxNif.Text = ""
                    Else
                        m_oForm.textboxNif.Text = m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows(0).Item(6)
                    End If
                End If
                m_oForm.checkboxFechas.Checked = False 'Ampliado para que desmarque el rango de fechas
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the accounting entries for the current row's minuta in a modal FormAsientos, disposed
    ''' as soon as it closes. The id comes from grid column 1 (id_Resumen plus one).
    ''' </summary>
    Private Sub VerAsientos(ByVal sender As Object, ByVal e As EventArgs)
        Dim dSetAsientos As DataSet
        Dim m_oManager As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim frm As FormAsientos

        Try
            m_oManager = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Or m_oForm.GridResumenes.CurrentCell.RowIndex = 0 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                dSetAsientos = m_oManager.dsetGetResumenAsientos(CInt(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.id_Resumen + 1).Text))
                frm = New FormAsientos(dSetAsientos)
                frm.ShowDialog()
                frm.Dispose()

            End If


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_oManager = Nothing
            dSetAsientos = Nothing
            frm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs VerMinuta, using the print-specific resource text as the error title.
    ''' </summary>
    Private Sub ImprimirMinuta(ByVal sender As Object, ByVal e As EventArgs)
        Try
            VerMinuta()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString(m_MESSAGE_IMPRIMIRMINUTA_ERROR), ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one print document from every chosen minuta. After CompruebaResumenesSeleccionados
    ''' fills m_dTableResumenes, each row's id_Resumen goes to the server with the user's
    ''' CodigoDelegacion and the current language. Each returned DataSet is renamed MINUTA and
    ''' wrapped in a ContenidoInformesImpresion, and all of them go into one InformesImpresion shown
    ''' as a preview through FormShow. Example: three ticked rows give three entries in one preview.
    ''' </summary>
    Private Sub VerMinuta()
        Dim dSetResumen As DataSet
        Dim arrDamasInformes As ArrayList

        Dim imprimir As InformesImpresion
        Dim contImpresion As ContenidoInformesImpresion
        Dim oPrintPreview As FormPrintPreviewEvlaRex
        Dim m_oManager As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Dim i As Integer
        Try

            arrDamasInformes = New ArrayList()

            ' Without results nothing happens, not even a message.
            If Not IsNothing(m_dSetResumenes) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                ' With no current cell, row 1 is made current so that single-selection mode has a
                ' row to copy.
                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then
                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                CompruebaResumenesSeleccionados()

                ' Empty when no checkbox is ticked in multiple mode, so the user gets a message
                ' instead of an empty preview.
                If m_dTableResumenes.Rows.Count > 0 Then
                    m_oForm.Refresh()
                    m_oForm.Cursor = Cursors.WaitCursor


                    'Para la lista de Seleccionados
                    For i = 0 To m_dTableResumenes.Rows.Count - 1

                        ' A new server component for each row; each call returns the print data of
                        ' one minuta.
                        m_oManager = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

                        dSetResumen = m_oManager.dSetGetMinutaImpresionInfo(CInt(m_dTableResumenes.Rows(i).Item("id_Resumen")), EstadoDeUsuario.CodigoDelegacion, ResourcesPool.ActualLanguage)

                        dSetResumen.DataSetName = "MINUTA"


                        contImpresion = New ContenidoInformesImpresion(dSetResumen)
                        arrDamasInformes.Add(contImpresion)

                    Next

                    imprimir = New InformesImpresion(arrDamasInformes)

                    oPrintPreview = New FormPrintPreviewEvlaRex(imprimir.PrinterSettings, True, True, True, True)

                    oPrintPreview.Document = imprimir

                    RaiseEvent FormShow(oPrintPreview, True)
                    ' After the preview is raised, its OldPrinterSettings are copied back onto the
                    ' document.
                    imprimir.PrinterSettings = oPrintPreview.OldPrinterSettings
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoHayMinutasSeleccionadas"))
                End If

                ' The cursor is restored on both the print path and the no-selection path; the
                ' catch blocks restore it on errors.
                m_oForm.Cursor = Cursors.Default
                m_oForm.Refresh()

            End If

        Catch ex As LogSavedException
            m_oForm.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            m_oForm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_oManager = Nothing
            dSetResumen = Nothing
            arrDamasInformes = Nothing
            contImpresion = Nothing
            imprimir = Nothing
            oPrintPreview = Nothing

        End Try

    End Sub

    Private Sub ResumenesSobres(ByVal sender As Object, ByVal e As EventArgs)
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens FormCobroMinuta for the current row only, passing its id_Resumen, NifCliente and
    ''' Cliente read from grid columns 1, 7 and 8.
    ''' </summary>
    Private Sub VerCobro(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As FormCobroMinuta
        Try

            If Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then

                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)

                End If

                frm = New FormCobroMinuta(CInt(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.id_Resumen + 1).Text), m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.NifCliente + 1).Text, m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Cliente + 1).Text)
                RaiseEvent FormShow(frm, True)

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes m_dTableResumenes with the marked rows, then opens FormCobroMinuta with the
    ''' current row's NifCliente from grid column 7.
    ''' </summary>
    Private Sub CobrarResumen(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As FormCobroMinuta
        Try

            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                If m_oForm.GridResumenes.CurrentCell.RowIndex = -1 Then

                    m_oForm.GridResumenes.CurrentCell.SetCurrentCellNoActivate(1, 0)

                End If

                'creamos un datatable con la marca
                CompruebaResumenesSeleccionados()

                frm = New FormCobroMinuta(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.NifCliente + 1).Text)

                RaiseEvent FormShow(frm, True)

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " PlatineSpecificCallBackMethods "


    'Buscar y mostrar los resumenes  ya generados para esos criterios de búsqueda pasados (coleg, colegiado ó estatus)
    Private Sub BuscarMostrarResumenes()
        Try
            ' Searches, syncs the filter controls to a single-number result, then adds the
            ' selection column and rebinds. Callers follow with ControlesModoEdicion, which shows
            ' the selection column again when needed.
            BuscarResumenes()
            ActualizaControlesBusquedaPorCodigoLiquidacion()
            AñadirColumnaSeleccion(m_dSetResumenes.Tables(RESUMENES_GENERADOS))
            RellenarGridResumenes(m_dSetResumenes.Tables(RESUMENES_GENERADOS))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Gathers the filters from the form, asks the server for matching summaries and stores them in
    ''' m_dSetResumenes. A typed minuta number overrides everything else: colegiado, NIF, status,
    ''' date flag and pending flag are cleared. Example: a number typed together with a NIF and
    ''' status Z sends "", -1, "", the number, False and False.
    ''' </summary>
    Private Sub BuscarResumenes()
        Dim m_oManager As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim iIdColegiado As Integer
        Dim sEstatusResumen As String
        Dim sNifColegiado As String
        Dim bPendLiquidar As String
        Dim dFechaInicio As Date
        Dim dFechaFin As Date
        Dim bBuscarPorRangoDeFechas As Boolean

        Try
            m_oManager = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

            iIdColegiado = -1
            sNifColegiado = ""
            sEstatusResumen = ""
            ' Both fields are cleared first so that a box the user emptied does not keep its
            ' earlier value; ControlesModoEdicion reads m_sNifEncargante afterwards.
            m_iIdColegiado = -1
            m_sNifEncargante = ""
            bPendLiquidar = False

            'Sólo usamos el criterio de fechas para buscar si se han rellenado las fechas Y Se ha marcado el CheckBox de Activar Fechas
            If m_oForm.checkboxFechas.Checked Then
                dFechaInicio = m_oForm.dtFechaInicial.Value
                dFechaFin = m_oForm.dtFechaFinal.Value

            End If

            If m_oForm.textboxNif.Text.Trim() <> "" Then
                sNifColegiado = m_oForm.textboxNif.Text.Trim()
                m_sNifEncargante = sNifColegiado
            End If

            ' Non-numeric colegiado text is ignored and -1 is sent; numeric text is converted
            ' implicitly, so "123" becomes 123.
            If m_oForm.textboxColegiado.Text.Trim() <> "" AndAlso IsNumeric(m_oForm.textboxColegiado.Text.Trim()) Then
                iIdColegiado = m_oForm.textboxColegiado.Text.Trim()
                m_iIdColegiado = iIdColegiado
            End If

            ' With no status shown, the combo is set to provisional, but this search still sends
            ' an empty status.
            If m_oForm.comboEstatus.Text <> "" Then
                sEstatusResumen = m_oForm.comboEstatus.SelectedValue
            Else
                m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
            End If

            If Not m_oForm.checkboxFechas.Checked Then
                bBuscarPorRangoDeFechas = False
            Else
                bBuscarPorRangoDeFechas = True
            End If

            ' The pending-settlement filter counts only while the checkbox is visible, and
            ' comboEstatus_SelectedValueChanged makes it visible only for cobrado.
            If m_oForm.checkBoxPendientesLiquidar.Visible And m_oForm.checkBoxPendientesLiquidar.Checked Then
                bPendLiquidar = True
            Else
                bPendLiquidar = False
            End If


            'Si se ha rellenado el numMinuta, buscamos por este ignorando el resto de campos
            If Not m_oForm.textboxNumMinuta.Text.Trim() = "" Then
                iIdColegiado = -1
                sEstatusResumen = ""
                m_iIdColegiado = -1
                sNifColegiado = ""
                bBuscarPorRangoDeFechas = False
                bPendLiquidar = False

            End If

            ' The picker dates are always passed; bBuscarPorRangoDeFechas tells the server whether
            ' to apply them. The user's CodigoDelegacion is sent with every search.
            m_dSetResumenes = m_oManager.dSetGetResumenesExternosBusquedaGeneral(sNifColegiado, iIdColegiado, sEstatusResumen, m_oForm.textboxNumMinuta.Text.Trim(), bBuscarPorRangoDeFechas, m_oForm.dtFechaInicial.Value, m_oForm.dtFechaFinal.Value, EstadoDeUsuario.CodigoDelegacion, bPendLiquidar)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Defaults for a fresh form: multiple selection, provisional status, and the date filter on
    ''' from one month ago until now.
    ''' </summary>
    Private Sub ResetForm()

        Try
            m_iIdColegiado = -1
            m_bSeleccionMultiple = True
            m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
            m_oForm.dtFechaInicial.Value = Now.AddMonths(-1)   'Fecha inicial
            m_oForm.dtFechaFinal.Value = Now                   'Fecha final
            m_oForm.checkboxFechas.Checked = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Binds the given table to GridResumenes and styles it between BeginUpdate and EndUpdate, so
    ''' painting waits until the end. Adding and removing rows are disabled; editing stays on so the
    ''' selection checkboxes can be ticked.
    ''' </summary>
    Private Sub RellenarGridResumenes(ByVal dTable As DataTable)
        Dim grid As WinDataGrid

        Try

            grid = m_oForm.GridResumenes

            grid.SuspendLayout()

            grid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            'No permitimos adicionar filas directamente en el Grid
            grid.EnableAddNew = False
            grid.EnableEdit = True
            'No permitimos borrar filas directamente en el Grid
            grid.EnableRemove = False

            'Bindeamos el Dataset contra la grid, cada nueva columna que metamos en los DataSet se visualizara automáticamente
            'en la Grid
            grid.Bind(dTable)

            grid.ChangeDisplayMode(DisplayModes.View)

            grid.SetColumnCellType(iColumnsResumenes.Resumen_Num, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.NifCliente, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Cliente, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Id_Colegiado, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Colegiado, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Importe, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Irpf, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Iva, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Total, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Fecha, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Documento, WinDataGrid.CellTypes.[Static])
            grid.SetColumnCellType(iColumnsResumenes.Seleccion, WinDataGrid.CellTypes.CheckBox)

            'Ocultamos la columnas que nos sobran del DataSet Resumen
            grid.SetColHidden(iColumnsResumenes.id_Resumen + 1, grid.Binder.InternalColumns.Count, True)
            grid.SetColHidden(iColumnsResumenes.Resumen_Num + 1, 14, False)
            grid.SetColHidden(iColumnsResumenes.Colegiado + 1, iColumnsResumenes.Colegiado + 1, True)

            grid.AllowResizeToFit = False

            'Formato Celdas

            grid.SetColWidth(iColumnsResumenes.Cliente + 1, iColumnsResumenes.Cliente + 1, iColumnsResumenesWidth.Nombre)
            grid.SetColWidth(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.Resumen_Num + 1, iColumnsResumenesWidth.Resumen_Num)
            grid.SetColWidth(iColumnsResumenes.Fecha + 1, iColumnsResumenes.Fecha + 1, iColumnsResumenesWidth.Fecha)
            grid.SetColWidth(iColumnsResumenes.Importe + 1, iColumnsResumenes.Importe + 1, iColumnsResumenesWidth.Importe)
            grid.SetColWidth(iColumnsResumenes.Iva + 1, iColumnsResumenes.Iva + 1, iColumnsResumenesWidth.Iva)
            grid.SetColWidth(iColumnsResumenes.Id_Colegiado + 1, iColumnsResumenes.Id_Colegiado + 1, iColumnsResumenesWidth.id_Colegiado)
            grid.SetColWidth(iColumnsResumenes.Irpf + 1, iColumnsResumenes.Irpf + 1, iColumnsResumenesWidth.Irpf)
            grid.SetColWidth(iColumnsResumenes.NifCliente + 1, iColumnsResumenes.NifCliente + 1, iColumnsResumenesWidth.NifCliente)
            grid.SetColWidth(iColumnsResumenes.Documento + 1, iColumnsResumenes.Documento + 1, iColumnsResumenesWidth.Documento)

            ' Only the width is set here; the column stays hidden until ControlesModoEdicion calls
            ' ModoSeleccionGrid(True).
            If m_bSeleccionMultiple Then
                'Visualizamos la columna seleccion
                grid.SetColWidth(iColumnsResumenes.Seleccion + 1, iColumnsResumenes.Seleccion + 1, iColumnsResumenesWidth.Seleccion)
            End If

            'Damos formato de Moneda a las Columnas Cantiadad e Importe
            grid.Binder.InternalColumns(iColumnsResumenes.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE
            ' Binder columns are indexed from zero like the DataTable, so no offset of one is
            ' added here.
            grid.Binder.InternalColumns(iColumnsResumenes.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            grid.Binder.InternalColumns(iColumnsResumenes.Irpf).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            grid.Binder.InternalColumns(iColumnsResumenes.Iva).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            grid.Binder.InternalColumns(iColumnsResumenes.Total).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

            'permite que en el Tooltip se permita utilizar la primera columna para indicadores graficos
            grid.Properties.RowHeaders = True
            grid.ShowHandCursor = False

            grid.Refresh()

            grid.EndUpdate(True)
            grid.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            grid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends an Int16 column named " " at the end of the table; for a RESUMENES_GENERADOS table
    ''' that is index 15, iColumnsResumenes.Seleccion. The default of 1 is set after the column
    ''' exists, so rows already in the table keep DBNull and read as unticked; only rows added later
    ''' start ticked. Adding it a second time to the same table fails because the name is already
    ''' taken.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion(ByVal dtable As DataTable)

        Try
            'Creamos nueva columna
            dtable.Columns.Add(" ", Type.GetType("System.Int16"))
            dtable.Columns(" ").DefaultValue = 1

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    'Creamos la tabla donde colocaremos las facturas que vayamos seleccionando.
    Private Sub CreaTablaResumenes()
        'Crea una tabla nueva (m_dTableResumenes) para añadirle las facturas seleccionadas
        Try
            ' A new table on each call, so earlier selections are dropped before
            ' CompruebaResumenesSeleccionados copies rows in.
            m_dTableResumenes = New DataTable()
            m_dTableResumenes.TableName = "TablaResumenesMinutas"
            m_dTableResumenes.Columns.Add("Id_Resumen", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Id_Entidad_Encargante", Type.GetType("System.Int32"))
            m_dTableResumenes.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add(NOMBRE, Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("NifCliente", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Cliente", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Irpf", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Iva", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Total", Type.GetType("System.Double"))
            m_dTableResumenes.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableResumenes.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableResumenes.Columns.Add("Documento", Type.GetType("System.String"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_dTableResumenes from the search result. With multiple selection, every row whose
    ''' selection column holds 1 is copied; otherwise only the grid's current row is read. Without
    ''' results nothing is rebuilt and the previous table stays. Example: five result rows with rows
    ''' 0 and 3 ticked give a two-row table.
    ''' </summary>
    Private Sub CompruebaResumenesSeleccionados()
        Dim i As Integer
        Dim newRow As DataRow

        Try
            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) AndAlso m_dSetResumenes.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then

                CreaTablaResumenes()

                If m_bSeleccionMultiple Then

                    With m_dSetResumenes.Tables(RESUMENES_GENERADOS)

                        For i = 0 To .Rows.Count - 1

                            ' DBNull, left on rows that existed when the column was added, counts
                            ' as unticked.
                            If (Not IsDBNull(.Rows(i)(iColumnsResumenes.Seleccion)) AndAlso .Rows(i)(iColumnsResumenes.Seleccion) = 1) Then
                                'todas las facturas marcadas en la columna de selección del Grid formaran parte de la nueva tabla
                                newRow = m_dTableResumenes.NewRow()
                                newRow.Item("Id_resumen") = .Rows(i)(iColumnsResumenes.id_Resumen)
                                newRow.Item("Id_Entidad_Colegiado") = .Rows(i)(iColumnsResumenes.Id_Entidad_Colegiado)
                                newRow.Item("Id_Colegiado") = .Rows(i)(iColumnsResumenes.Id_Colegiado)
                                newRow.Item("Resumen_Num") = .Rows(i)(iColumnsResumenes.Resumen_Num)
                                newRow.Item(NOMBRE) = .Rows(i)(iColumnsResumenes.Colegiado)
                                ' Importe in the selection table takes the source row's Total.
                                newRow.Item("Importe") = .Rows(i)(iColumnsResumenes.Total)
                                newRow.Item("Fecha") = .Rows(i)(iColumnsResumenes.Fecha)
                                newRow.Item("Estatus") = .Rows(i)(iColumnsResumenes.Estatus_Resumen)

                                m_dTableResumenes.Rows.Add(newRow)

                            End If
                        Next
                    End With

                Else
                    'Si es minuta unitaria cogemos la de la fila actual
                    With m_oForm.GridResumenes

                        newRow = m_dTableResumenes.NewRow()
                        ' Id_Entidad_Colegiado equals 1, which is the grid column of id_Resumen (0
                        ' plus the header offset), so this reads the same cell that other methods
                        ' reach with id_Resumen + 1.
                        newRow.Item("Id_resumen") = CInt(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Id_Entidad_Colegiado).Text)
                        newRow.Item("Id_Entidad_Colegiado") = CInt(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Id_Entidad_Colegiado + 1).Text)
                        newRow.Item("Id_Colegiado") = m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Id_Colegiado + 1).Text
                        newRow.Item("Resumen_Num") = m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Resumen_Num + 1).Text
                        newRow.Item(NOMBRE) = m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Colegiado + 1).Text
                        newRow.Item("Importe") = CDbl(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Total + 1).Text)
                        newRow.Item("Fecha") = CDate(m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Fecha + 1).Text)
                        newRow.Item("Estatus") = m_oForm.GridResumenes(m_oForm.GridResumenes.CurrentCell.RowIndex, iColumnsResumenes.Estatus_Resumen + 1).Text

                        m_dTableResumenes.Rows.Add(newRow)

                    End With


                End If

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub EliminarResumenesSeleccionados()
        Dim i As Integer

        Try
            If Not IsNothing(m_dSetResumenes) AndAlso Not IsNothing(m_dSetResumenes.Tables(RESUMENES_GENERADOS)) Then

                With m_dSetResumenes.Tables(RESUMENES_GENERADOS)

                    For i = 0 To .Rows.Count - 1

                        If (Not IsDBNull(.Rows(i)(iColumnsResumenes.Seleccion)) AndAlso .Rows(i)(iColumnsResumenes.Seleccion) = 1) Then

                            .Rows(i).Delete()

                        End If

                    Next

                    .AcceptChanges()

                End With

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Binds comboEstatus to the status table from CargarTablasTipos, so it must run after that
    ''' method. The value column is looked up by the prefixed name
    ''' Tipos_Resumenes_Economicos_Estatus.Id_Estatus and the display column by Nombre; the given
    ''' status is then reselected.
    ''' </summary>
    Private Sub CargarCombos(ByVal sEstatus As String)
        Try
            m_oForm.comboEstatus.DataSource = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS)
            m_oForm.comboEstatus.DisplayMember = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS).Columns(NOMBRE).ColumnName
            m_oForm.comboEstatus.ValueMember = m_dsetTipos.Tables(TIPOS_RESUMENES_ECONOMICOS_ESTATUS).Columns(TIPOS_RESUMENES_ECONOMICOS_ESTATUS + "." + ID_ESTATUS_RESUMEN).ColumnName
            m_oForm.comboEstatus.SelectedValue = sEstatus
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub CargarTablasTipos()
        Try
            m_oCache = New CacheBDCliente

            'Cargamos las Tablas de Tipo y Estatus

            m_dsetTipos = New DataSet()
            ' PARA SOLICITUD 20581
            Dim idioma As LanguagesClass.Languages
            idioma = ResourcesPool.ActualLanguage
            ' Fills m_dsetTipos with the status table keyed on Id_Estatus in the current language,
            ' keeping only the ids P and Z as the filter string lists them.
            m_oCache.DameTablaEnIdioma(m_dsetTipos, TIPOS_RESUMENES_ECONOMICOS_ESTATUS, ID_ESTATUS_RESUMEN, idioma, FILTRO_ESTATUS_MINUTAS)

            EstableceTituloSolapa()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The cache object is dropped whether or not the load succeeded.
            m_oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The title is the translated menu text, followed by the minuta number when the form was
    ''' opened with one.
    ''' </summary>
    Private Sub EstableceTituloSolapa()
        Try
            If m_oForm.NumMinuta <> "" Then
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaGestionMinutas") + " " + m_oForm.NumMinuta
            Else
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaGestionMinutas")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#End Region

#Region " PlatineInternalMethods "
    ''' <summary>
    ''' Shows or hides grid column 16, the selection column. Showing also sets its width, since
    ''' RellenarGridResumenes leaves it hidden.
    ''' </summary>
    Private Sub ModoSeleccionGrid(ByVal bMostrarSeleccion As Boolean)
        Try
            If bMostrarSeleccion Then
                m_oForm.GridResumenes.SuspendLayout()
                m_oForm.GridResumenes.SetColHidden(iColumnsResumenes.Seleccion + 1, iColumnsResumenes.Seleccion + 1, False)
                m_oForm.GridResumenes.SetColWidth(iColumnsResumenes.Seleccion + 1, iColumnsResumenes.Seleccion + 1, iColumnsResumenesWidth.Seleccion)
                m_oForm.GridResumenes.ResumeLayout()
            Else
                m_oForm.GridResumenes.SuspendLayout()
                m_oForm.GridResumenes.SetColHidden(iColumnsResumenes.Seleccion + 1, iColumnsResumenes.Seleccion + 1, True)
                m_oForm.GridResumenes.ResumeLayout()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Sets selection mode and menu items from the status and m_sNifEncargante, addressed as (menu,
    ''' item): (0,1) select all, (1,1) entries, (1,2) view payment, (1,3) settlement, (2,0) collect.
    ''' Provisional with a NIF: multiple selection, collect on, views off. Provisional without one:
    ''' single row, select-all and views off. Cobrado or confirmado: multiple, views on, collect
    ''' off, settlement off when pending is ticked. Other statuses: (1,2), (1,3) and (2,0) off,
    ''' (1,1) unchanged. Print (1,0) is never changed.
    ''' </summary>
    Private Sub ControlesModoEdicion()
        Try
            'GESTION
            If m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL And Not m_sNifEncargante = "" Then

                m_bSeleccionMultiple = True
                ModoSeleccionGrid(True)
                m_WinXPcontextMenu.Item(1)(1).Enabled = False
                m_WinXPcontextMenu.Item(1)(2).Enabled = False

                m_WinXPcontextMenu.Item(1)(3).Enabled = False

                m_WinXPcontextMenu.Item(0)(1).Enabled = True

                'Capacidad para cobrar
                m_WinXPcontextMenu.Item(2)(0).Enabled = True

            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_PROVISIONAL And m_sNifEncargante = "" Then

                m_WinXPcontextMenu.Item(1)(1).Enabled = False
                m_WinXPcontextMenu.Item(1)(2).Enabled = False
                m_WinXPcontextMenu.Item(1)(3).Enabled = False
                m_WinXPcontextMenu.Item(2)(0).Enabled = True
                m_bSeleccionMultiple = False
                m_WinXPcontextMenu.Item(0)(1).Enabled = False

                ModoSeleccionGrid(False)

            ElseIf m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_COBRADO Or m_oForm.comboEstatus.SelectedValue = CODIGO_ESTATUS_RESUMEN_CONFIRMADO Then

                m_bSeleccionMultiple = True
                ModoSeleccionGrid(True)
                m_WinXPcontextMenu.Item(0)(1).Enabled = True

                'Desbloqueamos ver asientos y ver cobro para CONFIRMADAS Y/O COBRADAS
                m_WinXPcontextMenu.Item(1)(1).Enabled = True
                m_WinXPcontextMenu.Item(1)(2).Enabled = True

                If m_oForm.checkBoxPendientesLiquidar.Checked Then

                    m_WinXPcontextMenu.Item(1)(3).Enabled = False

                Else

                    m_WinXPcontextMenu.Item(1)(3).Enabled = True

                End If

                m_WinXPcontextMenu.Item(2)(0).Enabled = False

            Else
                m_bSeleccionMultiple = True
                ModoSeleccionGrid(True)
                m_WinXPcontextMenu.Item(0)(1).Enabled = True
                m_WinXPcontextMenu.Item(1)(2).Enabled = False
                m_WinXPcontextMenu.Item(1)(3).Enabled = False
                m_WinXPcontextMenu.Item(2)(0).Enabled = False

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to edit display mode, then applies ControlesModoEdicion, with layout
    ''' suspended around both steps.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            m_oForm.SuspendLayout()

            'El Cambio de modo a Edicion no se hace directamente en el form ya que de ser así se envia un mensaje LoadModuleModel al Modulo Padre, que esta interceptado
            'y no permite que se esten realizando dos cargas de modulo simultaneamente y de hacerlo evento sale sin realizar el LoadModuleModel
            'Provocando posiblemente por el timeout del modulo de aceptar
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ControlesModoEdicion()

            m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ModoConsulta()
        Try
            m_oForm.SuspendLayout()

            'El Cambio de modo a Edicion no se hace directamente en el form ya que de ser así se envia un mensaje LoadModuleModel al Modulo Padre, que esta interceptado
            'y no permite que se esten realizando dos cargas de modulo simultaneamente y de hacerlo evento sale sin realizar el LoadModuleModel
            'Provocando posiblemente por el timeout del modulo de aceptar
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.View)

            m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " PlatineChangeLanguageFunction "
    ''' <summary>
    ''' Loads on the first call and whenever the language differs from the one last loaded;
    ''' otherwise it returns without work. Before Form_Load finishes, the combo is set to
    ''' provisional; afterwards, the user's current status is kept across the reload.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Dim sEstatus As String

        Try

            If Not (m_iCurrentLanguage = ResourcesPool.ActualLanguage AndAlso m_bLenguajeCargado) Then
                CargarTablasTipos()

                'Cargamos los combos con sus literales, al cambiar el lenguaje
                If m_bFormLoad Then
                    sEstatus = m_oForm.comboEstatus.SelectedValue
                Else
                    sEstatus = CODIGO_ESTATUS_RESUMEN_PROVISIONAL
                End If

                CargarCombos(sEstatus)
                m_iCurrentLanguage = ResourcesPool.ActualLanguage
                m_bLenguajeCargado = True

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region
End Class
