' Registers payments against pending economic concepts. It fetches the concepts for the search
' fields on FormVisorNav, shows them in gridConceptos with a selection column, totals the
' selection and sends it to the Navision component, prorating when the amount entered is below the
' selected total. Server tables are copied into m_dTableConceptos, m_dTableLiq and m_dTableFact.
' The selection flag in m_dTableConceptos is the shared state that totals, prorating, printing,
' acceptance and withdrawal all read. New must run before Load, and GridConceptosSolidarios
' ignores clicks until Load sets m_bLanzarEvento. PDFs arrive as byte arrays, are written to a
' temporary folder, and are then opened or printed.
#Region "Imports"

Imports Gui.Forms
Imports System.Configuration
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.Log

#End Region
''' <summary>
''' Holds the behaviour behind one FormVisorNav instance. It reads and writes that form's controls
''' directly through m_oForm and keeps the working DataTables between calls, so one instance must be
''' paired with one form.
''' </summary>
Public Class FormVisorNavCode

#Region "Private Members"
    ''' <summary>
    ''' Ordinal positions of the columns in m_dTableConceptos. DataRow items and
    ''' Binder.InternalColumns use the value as it stands. Grid cell lookups add 1 because grid
    ''' column 0 is the row header, so Seleccion is table column 19 but grid column 20.
    ''' </summary>
    Private Enum iColumnsConceptos
        Numero = 0
        ID_Común = 1
        ID_Colegiado = 2
        Expediente_Codigo = 3
        Id_Documento = 4
        Descripción = 5
        Importe_inicial = 6
        Fecha_registro = 7
        Estado = 8
        Importe_a_Registrar = 9
        Importe_Cobrado = 10
        Identificador = 11
        Facturado = 12
        Id_Expediente = 13
        Aceptado = 14
        Retirado = 15
        facturadoImagen = 16
        aceptadoImagen = 17
        retiradoImagen = 18
        ''' <summary>
        ''' Index 19 reaches the blank-named column only because AñadirColumnaSeleccion appends F.,
        ''' A., R. and " " after the 16 columns named above, which puts them at 16, 17, 18 and 19.
        ''' </summary>
        Seleccion = 19
    End Enum
    ''' <summary>
    ''' Column positions of the Liquidaciones table. The pdf column holds the stored file name;
    ''' RellenarGridLiq gives it zero width, but ImprimirLiq still reads it.
    ''' </summary>
    Private Enum iColumnsLiquidaciones
        col = 0
        Documento = 1
        Importe = 2
        Fecha = 3
        Canal = 4
        pdf = 5
    End Enum
    ''' <summary>
    ''' Column positions of the Facturas table, used the same way as the liquidation positions but
    ''' bound to gridFacturas.
    ''' </summary>
    Private Enum iColumnsFacturas
        col = 0
        Documento = 1
        Importe = 2
        Fecha = 3
        pdf = 4
    End Enum
    ''' <summary>
    ''' Indexes into oArrayRecursosImagenes. GridConceptos_PrepareViewStyleInfo draws Marcado2 for a
    ''' set flag and Vacio otherwise.
    ''' </summary>
    Private Enum Imagenes
        Marcado = 0
        Vacio = 1
        Marcado2 = 2
    End Enum
    ''' <summary>
    ''' The form this class drives. Every method reads the search boxes, grids and buttons through
    ''' this reference.
    ''' </summary>
    Private m_oForm As FormVisorNav
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Working copy of the pending concepts. gridConceptos binds a DataView over it, and selection,
    ''' prorating and removal of paid rows all edit it. Its AcceptChanges state is the point
    ''' RejectChanges returns to when a registration fails.
    ''' </summary>
    Private m_dTableConceptos As DataTable
    ''' <summary>
    ''' History rows returned by the server. After a successful registration, their Numero values
    ''' decide which concepts EliminarConceptosEnGridPendientes removes.
    ''' </summary>
    Private m_dTableHistorico As DataTable
    ''' <summary>
    ''' Gate for GridConceptosSolidarios. It is False until Load or RefrescarConceptos finish, and
    ''' CompruebaConceptosSolidariosSeleccion clears it while it writes cells so that those writes
    ''' do not trigger another propagation.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Serves two purposes: the amount to register must be strictly greater than this value, and
    ''' CreaTablaConceptosSeleccionadosConProrrateo adds or subtracts exactly this value to close a
    ''' rounding gap.
    ''' </summary>
    Private Const CANTIDAD_MINIMA_COBRO As Double = 0.01
    ''' <summary>
    ''' Grid format for money cells: thousands separator, two decimals and the euro sign. For
    ''' example, 1234.5 is shown as 1,234.50 €, with separators following the current culture.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"
    ''' <summary>
    ''' Liquidations for the current search or the last registration. The printing loop in
    ''' RegistraryMostrarHistorico walks its rows in the same order as gridHistorico shows them.
    ''' </summary>
    Private m_dTableLiq As DataTable
    Private m_dTableFact As DataTable

    ''' <summary>
    ''' Delegation code read from CodDelegacionDigital. It becomes "0" only when reading the setting
    ''' throws.
    ''' </summary>
    Private m_sIdDelegacionDigital As String
    ''' <summary>
    ''' Delegation passed to the server and placed in filters. ValidarDelegacion sets it to 0 for
    ''' the digital delegation, and the search methods set it to -1 when no expediente is typed and
    ''' either a document is given or every other box is empty.
    ''' </summary>
    Private m_iIdDelegacion As Integer

    ''' <summary>
    ''' Folder under the application startup path where CrearPdfTemporalEImprimir writes fetched
    ''' PDFs before opening or printing them.
    ''' </summary>
    Private m_sRutaCarpetaTemp As String


    ''' <summary>
    ''' Resource names in the same order as the Imagenes enum, so
    ''' oArrayRecursosImagenes(Imagenes.Vacio) yields "ImgIconoVacio".
    ''' </summary>
    Private oArrayRecursosImagenes() As String = New String() {"imgCheckGrid", "ImgIconoVacio", "ImgIconoIncidenciaMarcadaRetiene"}


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Binds this logic to the form and reads configuration. It does not load data; Load must be
    ''' called afterwards.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormVisorNav)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try


            m_oForm = frmForm
            m_WinXPcontextMenu = New WinXPContextMenuGroup()
            ' The FormId joins the four search boxes, so two viewers opened for different searches
            ' get different ids, while viewers opened for identical searches share one.
            m_oForm.FormId = "VisorNav" + m_oForm.textboxExpediente.Text + " " + m_oForm.textboxDocumento.Text + " " + m_oForm.textboxColegiado.Text + " " + m_oForm.textboxEncargante.Text

            ' When reading the setting throws, "0" is used, and ValidarDelegacion then compares
            ' the user's delegation against "0".
            Try
                m_sIdDelegacionDigital = ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")
            Catch ex As Exception
                m_sIdDelegacionDigital = "0"
            End Try
            ' Computed once here and recomputed by every search, so the value read in the
            ' constructor only matters until Load runs.
            m_iIdDelegacion = Me.ValidarDelegacion()
            ' CarpetaTemporales is combined with Application.StartupPath. An absolute value in the
            ' setting replaces the startup path, as Path.Combine does.
            m_sRutaCarpetaTemp = IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for use. It sets the working date, fills the payment channels, loads and
    ''' preselects concepts, and only then enables selection handling, so the checkbox writes made
    ''' during loading are not propagated.
    ''' </summary>
    Friend Sub Load()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            ' The registration date defaults to the user's working date.
            ' RegistraryMostrarHistorico later compares it with
            ' FechaLimiteRegistroNavisionEvlaRex.
            m_oForm.dtPickerFecha.Value = ValoresTrabajoUsuario.FechaTrabajoAltas
            CargarComboFormaPago()

            RefrescarConceptos()
            m_bLanzarEvento = True
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Builds a semicolon-separated filter from the search boxes. For example, colegiado "123",
    ''' expediente "A7" and delegation 5 give "[ID Colegiado]=123;[Expediente
    ''' Código]='A7';[Delegación tramitación]=05;". The fromHistory argument does not change the
    ''' result.
    ''' </summary>
    Private Function GetFilter(Optional ByVal fromHistory As Boolean = False) As String
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim sFilter As String = Nothing

        Try
            ' VB treats Nothing as an empty string in this comparison, so an empty box adds no
            ' clause.
            If m_oForm.textboxColegiado.Text <> Nothing Then
                sFilter &= "[ID Colegiado]=" & m_oForm.textboxColegiado.Text.Trim & ";"
            End If

            If m_oForm.textboxDocumento.Text <> Nothing Then
                sFilter &= "[Id Documento]=" & m_oForm.textboxDocumento.Text.Trim & ";"
            End If

            If m_oForm.textboxEncargante.Text <> Nothing Then
                sFilter &= "[CIF/NIF Encargante]=" & m_oForm.textboxEncargante.Text.Trim & ";"
            End If

            If m_oForm.textboxExpediente.Text <> Nothing Then
                ' Only the expediente value is quoted; the colegiado, document and encargante
                ' values are inserted bare.
                sFilter &= "[Expediente Código]='" & m_oForm.textboxExpediente.Text.Trim & "';"
            End If

            ' SoloAport maps to [Cobro a Encargante]=0 and SoloMin to 1. The two CheckedChanged
            ' handlers keep both boxes from being ticked at once, so the ElseIf never hides a
            ' checked SoloMin.
            If m_oForm.checkBoxSoloAport.Checked = True Then
                sFilter &= "[Cobro a Encargante]=0;"
            ElseIf m_oForm.CheckBoxSoloMin.Checked = True Then
                sFilter &= "[Cobro a Encargante]=1;"
            End If
            ' A "0" is prefixed to the delegation number, so 5 becomes "05" and 12 becomes "012".
            sFilter += "[Delegación tramitación]=0" & m_iIdDelegacion.ToString & ";"

            Return sFilter
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Replaces the whole concept list with a fresh server result, preselects the typed expediente
    ''' and document, and refreshes totals, liquidations and invoices. BuscarConceptos differs in
    ''' that it appends new rows instead of replacing them.
    ''' </summary>
    Friend Sub RefrescarConceptos()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim ds As DataSet
        Dim oComponente As New Navision
        Dim dsExpedientes As New DataSet
        Try
            ' Runs first because it may rewrite textboxExpediente. Every later check and the
            ' server call then see the expanded code.
            ConstruyeWhereCodigoExpediente(m_oForm.textboxExpediente.Text)
            ' And binds tighter than Or. Delegation -1 is used when the expediente is empty and
            ' either a document is given or colegiado and encargante are also empty. For example,
            ' only document "8" gives -1, while only colegiado "123" uses ValidarDelegacion.
            If m_oForm.textboxExpediente.Text = "" And m_oForm.textboxDocumento.Text <> "" Or _
             m_oForm.textboxExpediente.Text = "" And m_oForm.textboxColegiado.Text = "" And m_oForm.textboxEncargante.Text = "" Then
                m_iIdDelegacion = -1
            Else
                m_iIdDelegacion = Me.ValidarDelegacion()
            End If

            m_oForm.Cursor = Cursors.WaitCursor
            ' The server receives the raw box texts, the two checkbox flags and the delegation as
            ' a string; GetFilter's syntax is not involved.
            ds = oComponente.DameDatos(m_oForm.textboxExpediente.Text, m_oForm.textboxDocumento.Text, m_oForm.textboxColegiado.Text, m_oForm.textboxEncargante.Text, m_oForm.checkBoxSoloAport.Checked, m_oForm.CheckBoxSoloMin.Checked, m_iIdDelegacion.ToString)
            m_oForm.gridConceptos.DataSource = ds.Tables(0)

            ' Copies detach the working tables from the returned DataSet, so the selection column
            ' and the prorating edits never touch the server result.
            m_dTableConceptos = ds.Tables("TORTAFEN File Concept").Copy
            m_dTableHistorico = ds.Tables("Historico").Copy

            ' Order matters here. The selection column must exist before RellenarGridConceptos
            ' makes it a checkbox. SeleccionaExpedienteDocumento writes into grid cells, so it
            ' needs the bound grid. The total is computed after preselection so it reflects the
            ' ticked rows.
            Me.AñadirColumnaSeleccion()
            Me.RellenarGridConceptos()
            If m_oForm.textboxExpediente.Text <> "" Then Me.SeleccionaExpedienteDocumento()
            Me.TotalizarImportesResumen()
            ' The liquidation and invoice tables are replaced rather than merged, unlike the
            ' concepts in BuscarConceptos.
            m_dTableLiq = ds.Tables("Liquidaciones").Copy
            m_dTableFact = ds.Tables("Facturas").Copy
            Me.RellenarGridLiq(m_dTableLiq)
            Me.RellenarGridFact(m_dTableFact)
            m_bLanzarEvento = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The cursor is restored even when the server call fails.
            oComponente = Nothing
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds the rows of a new search to the ones already listed, so selections made earlier
    ''' survive. Concepts already present are recognised by Numero and are not added twice.
    ''' </summary>
    Friend Sub BuscarConceptos()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim ds As DataSet
        Dim oComponente As New Navision

        Try
            ConstruyeWhereCodigoExpediente(m_oForm.textboxExpediente.Text)
            If m_oForm.textboxExpediente.Text = "" And m_oForm.textboxDocumento.Text <> "" Or _
                m_oForm.textboxExpediente.Text = "" And m_oForm.textboxColegiado.Text = "" And m_oForm.textboxEncargante.Text = "" Then
                m_iIdDelegacion = -1
            Else
                m_iIdDelegacion = Me.ValidarDelegacion()
            End If
            m_oForm.Cursor = Cursors.WaitCursor
            ds = oComponente.DameDatos(m_oForm.textboxExpediente.Text, m_oForm.textboxDocumento.Text, m_oForm.textboxColegiado.Text, m_oForm.textboxEncargante.Text, m_oForm.checkBoxSoloAport.Checked, m_oForm.CheckBoxSoloMin.Checked, m_iIdDelegacion.ToString)

            ' Only new Numero values are appended. The incoming rows start unselected, and the
            ' totals are recomputed right after.
            Me.AnexarConceptosEnGridPendientes(ds.Tables("TORTAFEN File Concept"))
            Me.RellenarGridConceptos()
            Me.TotalizarImportesResumen()
            ' Liquidations and invoices show only the latest search, even though the concept list
            ' accumulates.
            m_dTableLiq = ds.Tables("Liquidaciones").Copy
            m_dTableFact = ds.Tables("Facturas").Copy
            Me.RellenarGridLiq(m_dTableLiq)
            Me.RellenarGridFact(m_dTableFact)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComponente = Nothing
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Reports a bad value and prepares the box for retyping: the whole text is selected before
    ''' focusing, so the next keystroke replaces it.
    ''' </summary>
    Friend Sub TextIsNotNumberException(TextboxObject As WinTextBox, ByVal sMessage As String)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            WinMsgForm.ShowError(sMessage)
            ' SelectionStart 0 with a length equal to the text length selects everything, so
            ' typing replaces the wrong value.
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Ticking "only contributions" clears the encargante box and unticks SoloMin. Unticking it
    ''' changes nothing.
    ''' </summary>
    Friend Sub checkBoxSoloAport_CheckedChanged()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            If m_oForm.checkBoxSoloAport.Checked Then
                m_oForm.textboxEncargante.Text = ""
                If m_oForm.CheckBoxSoloMin.Checked Then m_oForm.CheckBoxSoloMin.Checked = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Ticking SoloMin unticks SoloAport, so at most one of the two is checked at a time.
    ''' </summary>
    Friend Sub checkBoxSoloMin_CheckedChanged()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            If m_oForm.CheckBoxSoloMin.Checked Then
                If m_oForm.checkBoxSoloAport.Checked Then
                    m_oForm.checkBoxSoloAport.Checked = False
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Reacts to a click in gridConceptos. When the current cell is in the selection column, it
    ''' copies the new check state to the related rows and recomputes the total.
    ''' </summary>
    Friend Sub GridConceptosSolidarios()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            Dim GridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            GridCurrentCell = m_oForm.gridConceptos.CurrentCell
            If m_bLanzarEvento Then
                ' Grid column 20 is the selection column (Seleccion 19 plus the row header).
                ' Clicks in other columns leave the selection and the total alone.
                If GridCurrentCell.ColIndex = iColumnsConceptos.Seleccion + 1 Then
                    Me.CompruebaConceptosSolidariosSeleccion(GridCurrentCell.RowIndex)
                    Me.TotalizarImportesResumen()
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Registers a payment for the selected items. The checks run in this order: the working date
    ''' is not after FechaLimiteRegistroNavisionEvlaRex, a payment channel is chosen, and the
    ''' amount is above 0.01 and not above the selected total. An amount below the total is prorated
    ''' across the selected items.
    ''' </summary>
    Friend Sub RegistraryMostrarHistorico()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dsResultado As DataSet = Nothing
        Dim oGestorAvisos As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
        Try
            Dim dRelacionProrrateo As Double
            Dim dInicialTicks As Double
            Dim dFinalTicks As Double
            Dim dTiempoRegistro As Double
            Dim dTableConceptosSel As DataTable
            ' The setting string is converted implicitly to Date. An unparsable value throws and
            ' is reported through the catch below.
            Dim dFechaLimiteRegistroNavision As Date = ConfigurationSettings.AppSettings.Get("FechaLimiteRegistroNavisionEvlaRex")
            ' Computed before the checks because the amount must not exceed it. The same value
            ' later sets the prorating ratio.
            Dim dImporteSeleccionado As Double = Me.dCalculaImporteSeleccionado()

            '3	Por otra parte, no se podrán practicar registros en Navision los casos en los se imputen honorarios de nota simple con 
            'fecha superior al 31 de diciembre de 2009.
            'Habrá un mensaje (que será configurable a través de un fichero de configuración que se verá posteriormente) que informe 
            'de la fecha límite en que se pueden practicar registros Navision.
            'Para el cálculo de esta fecha límite se utilizará la que figure separada por “;” a continuación de la etiqueta 
            'FechaLimiteRegistroNavisionEvlaRex en el fichero app.config de EvlaRex.exe

            If m_oForm.dtPickerFecha.Value <= dFechaLimiteRegistroNavision Then
                If Not m_oForm.comboFormaPago.SelectedValue Is Nothing And m_oForm.textBoxImporteTotal.DecimalNumber > CANTIDAD_MINIMA_COBRO And m_oForm.textBoxImporteTotal.DecimalNumber <= dImporteSeleccionado Then
                    ' The confirmation shows the date, the channel and the amount rounded to two
                    ' decimals. Answering No leaves the tables unchanged.
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmacionRegistro") & vbCrLf & ResourcesPool.GetString("TextFecha") & ":" & m_oForm.dtPickerFecha.Value & vbCrLf & ResourcesPool.GetString("TextCanal") & ":" & m_oForm.comboFormaPago.Text & vbCrLf & ResourcesPool.GetString("TextImporte") & ":" & Generic.ServiceComponents.Utilities.Round(m_oForm.textBoxImporteTotal.DecimalNumber, 2, "C"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                        m_oForm.Cursor = Cursors.WaitCursor
                        m_oForm.Refresh()
                        ' Sets the rollback point. The prorating below overwrites Importe a
                        ' Registrar in m_dTableConceptos, and RejectChanges returns to this state
                        ' if registration fails.
                        m_dTableConceptos.AcceptChanges()
                        ' The ratio is 1 when the entered amount equals the selected total to two
                        ' decimals; otherwise it is amount divided by total. For example, 150.00
                        ' over 200.00 gives 0.75.
                        dRelacionProrrateo = Me.dCalculaRelacionProrrateo(m_oForm.textBoxImporteTotal.DecimalNumber, dImporteSeleccionado)

                        ' The returned table excludes invoiced rows. If every selected row is
                        ' invoiced, it is empty and nothing is registered.
                        dTableConceptosSel = Me.CreaTablaConceptosSeleccionadosConProrrateo(dRelacionProrrateo, m_oForm.textBoxImporteTotal.DecimalNumber)
                        ' With no registrable rows, the whole registration, refresh and printing
                        ' block is skipped.
                        If dTableConceptosSel.Rows.Count > 0 Then
                            m_oForm.labelEstadoRegistro.Visible = True
                            m_oForm.labelEstadoRegistro.Text = ResourcesPool.GetString("TextRegistrando")
                            m_oForm.Refresh()
                            ' DateTime ticks are 100 ns, so dividing the difference by 10,000,000
                            ' gives seconds. For example, 25,000,000 ticks shows as 2.5.
                            dInicialTicks = Now.Ticks
                            dsResultado = Registrar(dTableConceptosSel)
                            dFinalTicks = Now.Ticks
                            dTiempoRegistro = (dFinalTicks - dInicialTicks) / 10000000
                            m_oForm.textboxSegReg.Text = Generic.ServiceComponents.Utilities.Round(dTiempoRegistro.ToString(), 2)
                            m_oForm.Refresh()

                            ' Success means the result exists and the first cell of its first
                            ' table is not "ERROR". A missing result and an "ERROR" marker take
                            ' the else branch.
                            If Not dsResultado Is Nothing AndAlso dsResultado.Tables(0).Rows(0)(0) <> "ERROR" Then
                                ' Only a prorated payment leaves a remainder to recompute. A full
                                ' payment leaves the rows as they are, and the Historico rows
                                ' returned then remove them from the list.
                                If dRelacionProrrateo <> 1.0# Then Me.RecalculaProrrateoEndTableConceptoTrasCobro()
                                m_dTableConceptos.AcceptChanges()
                                m_dTableLiq = dsResultado.Tables("Liquidaciones").Copy
                                m_dTableFact = dsResultado.Tables("Facturas").Copy
                                m_dTableHistorico = dsResultado.Tables("Historico").Copy
                                ' Paid concepts are removed by matching Numero against the
                                ' returned history, so a partially paid concept stays listed only
                                ' if the server does not return it in Historico.
                                EliminarConceptosEnGridPendientes(m_dTableHistorico)
                            Else
                                ' Undoes the prorated amounts written to m_dTableConceptos,
                                ' restoring the state accepted before prorating.
                                m_dTableConceptos.RejectChanges()
                                If Not dsResultado Is Nothing Then
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDefaultError"))
                                    oGestorAvisos = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                                    Try
                                        ' The notification cites the first sent row's expediente
                                        ' code (item 3), document (item 4) and colegiado (item 2).
                                        ' A failure while sending is ignored, so the user still
                                        ' gets the error message.
                                        oGestorAvisos.NotificaLogPorCorreoElectronico("", "", "Reg. Navision failure", "Expediente_Codigo, Doc: " & dTableConceptosSel.Rows(0).Item(3) & "," & dTableConceptosSel.Rows(0).Item(4), "Col: " & dTableConceptosSel.Rows(0).Item(2), EstadoDeUsuario.UsuarioConectado, Now.ToLongTimeString)
                                    Catch ex As Exception
                                        'nada
                                    End Try

                                Else
                                    ' A missing result is reported with the "already registered"
                                    ' text instead of the generic error.
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextHayEfectosRegistrados"))
                                End If
                            End If
                            ' The grids and the total are refreshed on success and on failure
                            ' alike, so the screen always matches m_dTableConceptos.
                            Me.RellenarGridConceptos()
                            Me.TotalizarImportesResumen()
                            Me.RellenarGridLiq(m_dTableLiq)
                            Me.RellenarGridFact(m_dTableFact)
                            ' Printing walks the new liquidations row by row. Grid row i+1 is
                            ' selected because row 0 is the header, and ImprimirLiq(True) reads
                            ' the PDF name from the current grid row.
                            If m_oForm.CheckBoxImprimiralregistrar.Checked = True Then
                                m_oForm.labelEstadoRegistro.Text = ResourcesPool.GetString("TextImprimiendo")
                                m_oForm.Refresh()
                                For i As Integer = 0 To m_dTableLiq.Rows.Count - 1
                                    m_oForm.gridHistorico.CurrentCell.SetCurrentCellNoActivate(i + 1, 0)
                                    dInicialTicks = Now.Ticks
                                    ' Only rows with an empty pdf column (item 5) are printed, and
                                    ' ImprimirLiq then builds the name as Documento_col.pdf.
                                    If m_dTableLiq.Rows(i).Item(5) = "" Then
                                        Me.ImprimirLiq(True)
                                        dFinalTicks = Now.Ticks
                                        dTiempoRegistro = (dFinalTicks - dInicialTicks) / 10000000
                                        m_oForm.textboxSegReg.Text = Generic.ServiceComponents.Utilities.Round(dTiempoRegistro.ToString(), 2)
                                        m_oForm.Refresh()
                                    End If
                                Next
                            End If

                            ' Uses the rows actually sent, so documents of invoiced concepts
                            ' skipped by the selection are not offered for sealing or withdrawal.
                            Me.MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar(dTableConceptosSel)


                            m_oForm.labelEstadoRegistro.Visible = False
                            m_oForm.labelEstadoRegistro.Text = ""
                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
                    ' Focus goes to the amount box only when the amount failed its range check. A
                    ' missing channel alone only shows the message.
                    If Not (m_oForm.textBoxImporteTotal.DecimalNumber > CANTIDAD_MINIMA_COBRO And m_oForm.textBoxImporteTotal.DecimalNumber <= dImporteSeleccionado) Then m_oForm.textBoxImporteTotal.Focus()
                End If
            Else
                ' Shown when the working date is later than the configured limit; no other check
                ' runs.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFechaMaximaRegistroNavision"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The status label and the cursor are reset even when an exception leaves the method.
            m_oForm.labelEstadoRegistro.Visible = False
            m_oForm.labelEstadoRegistro.Text = ""
            oGestorAvisos = Nothing
            dsResultado = Nothing
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the liquidation PDF of the current gridHistorico row and either prints it
    ''' (bImpresora True) or opens it. Nothing happens when there are no liquidations.
    ''' </summary>
    Friend Sub ImprimirLiq(ByVal bImpresora As Boolean)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim oComponent As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Try
            Dim GridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = m_oForm.gridHistorico.CurrentCell

            If Not IsNothing(m_dTableLiq) AndAlso m_dTableLiq.Rows.Count > 0 Then
                ' With no current row, the first data row is selected so that a single click or
                ' the print loop always has a row to read.
                If m_oForm.gridHistorico.CurrentCell.RowIndex = -1 Then
                    m_oForm.gridHistorico.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                m_oForm.Cursor = Cursors.WaitCursor
                m_oForm.Refresh()
                ' Grid column 6 is the hidden pdf column (enum 5 plus the row header). Its width
                ' is 0, but its text is still readable.
                Dim sPdf As String = m_oForm.gridHistorico(GridCurrentCell.RowIndex, iColumnsLiquidaciones.pdf + 1).Text
                If sPdf = Nothing Then
                    ' The fallback name is Documento_col.pdf. For example, document "L15" in a row
                    ' whose col is "3" gives "L15_3.pdf".
                    sPdf = m_oForm.gridHistorico(GridCurrentCell.RowIndex, iColumnsLiquidaciones.Documento + 1).Text & "_" & m_oForm.gridHistorico(GridCurrentCell.RowIndex, iColumnsLiquidaciones.col + 1).Text & ".pdf"
                End If
                oComponent = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                ' A Nothing result means the server has no file under that name, and the message
                ' includes the name tried.
                Dim arrayPDF() As Byte = oComponent.DamePdfDeDocumento(sPdf)
                If Not arrayPDF Is Nothing Then
                    CrearPdfTemporalEImprimir(sPdf, arrayPDF, bImpresora)
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextImprimirLiquidacionError") & "  " & sPdf)
                End If
                m_oForm.Cursor = Cursors.Default
                m_oForm.Refresh()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
            oComponent = Nothing
        End Try

    End Sub

    Friend Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception

        Try
            If e.KeyCode = Keys.Enter Then
                BuscarConceptos()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    Friend Sub GridHistorico_CellClick(ByVal sender As Object, ByVal e As Object)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception

        Try
            Me.ImprimirLiq(False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub
    Friend Sub GridFacturas_CellClick(ByVal sender As Object, ByVal e As Object)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            Me.ImprimirFact(False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ImprimirLiq(Boolean), but for the current gridFacturas row and m_dTableFact.
    ''' </summary>
    Friend Sub ImprimirFact(ByVal bImpresora As Boolean)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim sPdf As String
        Dim oComponent As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Try
            Dim GridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = m_oForm.gridFacturas.CurrentCell

            If Not IsNothing(m_dTableFact) AndAlso m_dTableFact.Rows.Count > 0 Then
                If m_oForm.gridFacturas.CurrentCell.RowIndex = -1 Then
                    m_oForm.gridFacturas.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                m_oForm.Cursor = Cursors.WaitCursor
                m_oForm.Refresh()
                Dim ua As String
                sPdf = m_oForm.gridFacturas(GridCurrentCell.RowIndex, iColumnsFacturas.pdf + 1).Text
                If sPdf = Nothing Then
                    ' These indices lack the +1. Importe (2) and Documento (1) are grid columns
                    ' that hold the table columns Documento and col, so the fallback follows the
                    ' same Documento_col.pdf pattern as liquidations.
                    sPdf = m_oForm.gridFacturas(GridCurrentCell.RowIndex, iColumnsFacturas.Importe).Text & "_" & m_oForm.gridFacturas(GridCurrentCell.RowIndex, iColumnsFacturas.Documento).Text & ".pdf"
                End If
                oComponent = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                Dim arrayPDF() As Byte = oComponent.DamePdfDeDocumento(sPdf)
                If Not arrayPDF Is Nothing Then
                    CrearPdfTemporalEImprimir(sPdf, arrayPDF, bImpresora)
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextImprimirLiquidacionError") & "  " & sPdf)
                End If
                m_oForm.Cursor = Cursors.Default
                m_oForm.Refresh()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
            oComponent = Nothing
        End Try

    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Sends the rows to register to the server with the form's date, the selected channel and the
    ''' connected user, and returns the server DataSet unchanged for the caller to inspect.
    ''' </summary>
    Private Function Registrar(ByVal dTableConceptosSel As DataTable) As DataSet
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim oComponente As New Navision
        Dim dsResultado As DataSet
        Dim sColegio As String

        Try
            sColegio = ValidarDelegacion()
            dsResultado = oComponente.Registrar(dTableConceptosSel, m_oForm.dtPickerFecha.Value, m_oForm.comboFormaPago.SelectedValue, 0, EstadoDeUsuario.UsuarioConectado)

            Return dsResultado
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComponente = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills comboFormaPago with the payment channels, using Code as the value and Description as
    ''' the text. Registration is refused while SelectedValue is Nothing.
    ''' </summary>
    Private Sub CargarComboFormaPago()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim ds As DataSet
        Dim oComponente As New Navision

        Try
            ds = oComponente.DameCanalesPago("00")


            With m_oForm.comboFormaPago
                .DataSource = ds.Tables(0)
                .ValueMember = "Code"
                .DisplayMember = "Description"
            End With
            ' With exactly one channel it is preselected, so the user need not choose it.
            If m_oForm.comboFormaPago.Items.Count = 1 Then
                m_oForm.comboFormaPago.SelectedIndex = 0
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComponente = Nothing
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sums Importe a Registrar over selected, non-deleted rows and writes the sum into the amount
    ''' box. The amount to register therefore defaults to the full selected total, and the user can
    ''' only lower it to prorate.
    ''' </summary>
    Private Sub TotalizarImportesResumen()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dImporte As Double
        Dim i As Integer
        Try
            With m_dTableConceptos
                For i = 0 To .Rows.Count - 1
                    ' Deleted rows are skipped, and a DBNull flag counts as unselected. Only a
                    ' flag equal to 1 adds the amount.
                    If .Rows(i).RowState <> DataRowState.Deleted AndAlso Not .Rows(i).Item(iColumnsConceptos.Seleccion) Is DBNull.Value AndAlso .Rows(i).Item(iColumnsConceptos.Seleccion) = 1 Then
                        If Not .Rows(i).Item(iColumnsConceptos.Importe_a_Registrar) Is DBNull.Value Then
                            dImporte += .Rows(i).Item(iColumnsConceptos.Importe_a_Registrar)
                        End If
                    End If
                Next
            End With
            m_oForm.textBoxImporteTotal.DecimalNumber = dImporte
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Ticks exactly the grid rows whose expediente code and document id both match the search
    ''' boxes and unticks all others. An empty document box therefore matches only rows with an
    ''' empty document id.
    ''' </summary>
    Private Sub SeleccionaExpedienteDocumento()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Try
            With m_oForm.gridConceptos
                ' Grid rows 1 to RecordCount are the data rows. The grid is sorted by ID
                ' Colegiado, so grid row order differs from table order, and matching uses cell
                ' text.
                For i = 1 To .Binder.RecordCount
                    If .Item(i, iColumnsConceptos.Expediente_Codigo + 1).Text = m_oForm.textboxExpediente.Text AndAlso .Item(i, iColumnsConceptos.Id_Documento + 1).Text = m_oForm.textboxDocumento.Text Then
                        .Item(i, iColumnsConceptos.Seleccion + 1).CellValue = 1
                    Else
                        .Item(i, iColumnsConceptos.Seleccion + 1).CellValue = 0
                    End If
                Next
            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds gridConceptos to a DataView of m_dTableConceptos sorted by ID Colegiado and
    ''' reapplies cell types, hidden columns, money formats and widths. Rebinding discards earlier
    ''' grid settings, so every refresh of the table must call this.
    ''' </summary>
    Private Sub RellenarGridConceptos()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Try
            With m_oForm.gridConceptos
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                ' A DataView lets the grid sort without reordering m_dTableConceptos; row edits in
                ' the grid reach the table through the view.
                Dim dtableview As DataView = New DataView(m_dTableConceptos)
                dtableview.Sort = "ID Colegiado"
                .Bind(dtableview)
                .ChangeDisplayMode(Gui.DisplayModes.View)
                ' Columns 0 to 18 become text cells before the selection column becomes a
                ' checkbox, so only the selection column is editable as a check.
                For i = 0 To 18
                    .SetColumnCellType(i, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                Next
                .SetColumnCellType(iColumnsConceptos.Seleccion, Gui.Forms.WinDataGrid.CellTypes.CheckBox)
                .SetColHidden(iColumnsConceptos.ID_Común, iColumnsConceptos.ID_Común, True)
                .SetColHidden(iColumnsConceptos.ID_Colegiado, iColumnsConceptos.ID_Colegiado, True)
                .SetColHidden(iColumnsConceptos.Identificador + 1, iColumnsConceptos.Identificador + 1, True)
                .SetColHidden(iColumnsConceptos.Fecha_registro + 1, iColumnsConceptos.Fecha_registro + 1, True)
                .SetColHidden(iColumnsConceptos.Id_Expediente + 1, iColumnsConceptos.Id_Expediente + 1, True)
                ' Hides grid columns 13 to 16, which hold the Facturado, Id_Expediente, Aceptado
                ' and Retirado values. The flags stay readable by
                ' GridConceptos_PrepareViewStyleInfo, which draws them in the image columns.
                .SetColHidden(iColumnsConceptos.Facturado + 1, iColumnsConceptos.Retirado + 1, True)

                .Binder.InternalColumns(iColumnsConceptos.Importe_a_Registrar).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(iColumnsConceptos.Importe_inicial).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                .AllowResizeToFit = True
                ' Sets a base width of 100 over the whole range first; the narrower per-column
                ' widths below then override it.
                .SetColWidth(iColumnsConceptos.ID_Común, .Binder.InternalColumns.Count - 1, 100)
                .SetColWidth(iColumnsConceptos.Id_Documento + 1, iColumnsConceptos.Id_Documento + 1, 30)
                .SetColWidth(iColumnsConceptos.Expediente_Codigo + 1, iColumnsConceptos.Expediente_Codigo + 1, 70)
                .SetColWidth(iColumnsConceptos.ID_Colegiado + 1, iColumnsConceptos.ID_Colegiado + 1, 40)
                .SetColWidth(iColumnsConceptos.Estado + 1, iColumnsConceptos.Estado + 1, 50)
                .SetColWidth(iColumnsConceptos.Descripción + 1, iColumnsConceptos.Descripción + 1, 145)
                .SetColWidth(iColumnsConceptos.Importe_a_Registrar + 1, iColumnsConceptos.Importe_a_Registrar + 1, 110)

                .SetColWidth(iColumnsConceptos.facturadoImagen + 1, iColumnsConceptos.facturadoImagen + 1, 20)
                .SetColWidth(iColumnsConceptos.aceptadoImagen + 1, iColumnsConceptos.aceptadoImagen + 1, 20)
                .SetColWidth(iColumnsConceptos.retiradoImagen + 1, iColumnsConceptos.retiradoImagen + 1, 20)
                .SetColWidth(iColumnsConceptos.Seleccion + 1, iColumnsConceptos.Seleccion + 1, 20)
                .Properties.RowHeaders = True
                .ShowHandCursor = False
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
    ''' <summary>
    ''' Binds gridHistorico to m_dTableHistorico using the concept column positions. RellenarGridLiq
    ''' binds the same grid to liquidations, so whichever runs last decides what is shown.
    ''' </summary>
    Private Sub RellenarGridHistorico()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            With m_oForm.gridHistorico
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(m_dTableHistorico)
                .ChangeDisplayMode(Gui.DisplayModes.View)
                .SetColHidden(iColumnsConceptos.ID_Común, iColumnsConceptos.ID_Común, True)
                .SetColHidden(iColumnsConceptos.ID_Colegiado, iColumnsConceptos.ID_Colegiado, True)
                .SetColHidden(iColumnsConceptos.Identificador + 1, iColumnsConceptos.Identificador + 1, True)
                .SetColHidden(iColumnsConceptos.Importe_a_Registrar + 1, iColumnsConceptos.Importe_a_Registrar + 1, True)
                .Binder.InternalColumns(iColumnsConceptos.Importe_Cobrado).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .AllowResizeToFit = True
                .SetColWidth(iColumnsConceptos.ID_Común, .Binder.InternalColumns.Count, 100)
                .SetColWidth(iColumnsConceptos.Id_Documento + 1, iColumnsConceptos.Id_Documento + 1, 30)
                .SetColWidth(iColumnsConceptos.ID_Colegiado + 1, iColumnsConceptos.ID_Colegiado + 1, 45)
                .SetColWidth(iColumnsConceptos.Estado + 1, iColumnsConceptos.Estado + 1, 75)
                .SetColWidth(iColumnsConceptos.Descripción + 1, iColumnsConceptos.Descripción + 1, 130)
                .SetColWidth(iColumnsConceptos.Expediente_Codigo + 1, iColumnsConceptos.Expediente_Codigo + 1, 70)
                .Properties.RowHeaders = True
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
    ''' <summary>
    ''' Binds gridHistorico to the given liquidations in view-only mode. ImprimirLiq and the print
    ''' loop rely on this binding to find PDF names by grid row.
    ''' </summary>
    Private Sub RellenarGridLiq(ByVal dTableLiq As DataTable)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            With m_oForm.gridHistorico
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .ChangeDisplayMode(Gui.DisplayModes.View)
                .Bind(dTableLiq)
                .Binder.InternalColumns(iColumnsLiquidaciones.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .SetColWidth(iColumnsLiquidaciones.Fecha, iColumnsLiquidaciones.Fecha, 100)
                .SetColWidth(iColumnsLiquidaciones.Importe, iColumnsLiquidaciones.Importe, 150)
                .SetColWidth(iColumnsLiquidaciones.Documento, iColumnsLiquidaciones.Documento, 100)
                .SetColWidth(iColumnsLiquidaciones.Canal, iColumnsLiquidaciones.Canal, 100)
                .SetColWidth(iColumnsLiquidaciones.Canal + 1, iColumnsLiquidaciones.Canal + 1, 200)
                ' Width 0 hides the pdf file name but keeps its text readable by ImprimirLiq.
                .SetColWidth(iColumnsLiquidaciones.pdf + 1, iColumnsLiquidaciones.pdf + 1, 0)
                .AllowResizeToFit = True
                .Properties.RowHeaders = True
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
    ''' <summary>
    ''' Binds gridFacturas to the given invoices in view-only mode, hiding the pdf column with width
    ''' 0 the same way as for liquidations.
    ''' </summary>
    Private Sub RellenarGridFact(ByVal dTableFact As DataTable)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            With m_oForm.gridFacturas
                .SuspendLayout()
                .ChangeDisplayMode(Gui.DisplayModes.View)
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(dTableFact)
                .Binder.InternalColumns(iColumnsFacturas.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .SetColWidth(iColumnsFacturas.Fecha, iColumnsFacturas.Fecha, 100)
                .SetColWidth(iColumnsFacturas.Importe, iColumnsFacturas.Importe, 150)
                .SetColWidth(iColumnsFacturas.Documento, iColumnsFacturas.Documento, 100)
                .SetColWidth(iColumnsFacturas.pdf, iColumnsFacturas.pdf, 100)
                ' Grid column 5 holds the invoice pdf name; ImprimirFact reads it from here.
                .SetColWidth(iColumnsFacturas.pdf + 1, iColumnsFacturas.pdf + 1, 0)
                .AllowResizeToFit = True
                .Properties.RowHeaders = True
                .ResumeLayout()
            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Adds the F., A. and R. image columns (default 1) and the blank-named selection column
    ''' (default 0) when missing. The check by name makes repeated calls harmless.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            If m_dTableConceptos.Columns.IndexOf("F.") = -1 Then
                ' Creamos las columnas
                m_dTableConceptos.Columns.Add("F.", System.Type.GetType("System.Int16"))
                m_dTableConceptos.Columns.Item("F.").DefaultValue = 1
            End If
            If m_dTableConceptos.Columns.IndexOf("A.") = -1 Then
                m_dTableConceptos.Columns.Add("A.", System.Type.GetType("System.Int16"))
                m_dTableConceptos.Columns.Item("A.").DefaultValue = 1
            End If
            If m_dTableConceptos.Columns.IndexOf("R.") = -1 Then
                m_dTableConceptos.Columns.Add("R.", System.Type.GetType("System.Int16"))
                m_dTableConceptos.Columns.Item("R.").DefaultValue = 1
            End If
            If m_dTableConceptos.Columns.IndexOf(" ") = -1 Then
                m_dTableConceptos.Columns.Add(" ", System.Type.GetType("System.Int16"))
                m_dTableConceptos.Columns.Item(" ").DefaultValue = 0
            End If
            ' Marks every row as unchanged, giving the baseline that later RejectChanges calls
            ' return to.
            m_dTableConceptos.AcceptChanges()
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Copies the check state of the clicked row to every row with the same expediente code,
    ''' document id and colegiado, so related concepts are always selected together. iIdColegiado
    ''' holds the Id_Documento cell text, and iIdColitem holds the ID_Colegiado text.
    ''' </summary>
    Private Sub CompruebaConceptosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Dim dwResultado As DialogResult
        Dim sMensaje As String
        Dim iIdColegiado As String
        Dim iIdExpedienteCodigo As String
        Dim iIdColitem As String
        Try
            ' Cleared while writing so that the cell changes below do not make
            ' GridConceptosSolidarios propagate again. Finally restores it even on error.
            m_bLanzarEvento = False
            With m_oForm.gridConceptos
                iIdExpedienteCodigo = .Item(iFilaSeleccionada, iColumnsConceptos.Expediente_Codigo + 1).Text
                iIdColegiado = .Item(iFilaSeleccionada, iColumnsConceptos.Id_Documento + 1).Text
                iIdColitem = .Item(iFilaSeleccionada, iColumnsConceptos.ID_Colegiado + 1).Text
                If (iIdExpedienteCodigo <> "") And (iIdColegiado <> "") Then
                    ' Rows whose Identificador text is 6 keep their own selection and are not
                    ' propagated. Rows with an empty expediente code or document id are also left
                    ' alone.
                    If .Item(iFilaSeleccionada, iColumnsConceptos.Identificador + 1).Text <> 6 Then
                        For i = 1 To .Binder.RecordCount
                            If .Item(i, iColumnsConceptos.Expediente_Codigo + 1).Text = iIdExpedienteCodigo And _
                                 .Item(i, iColumnsConceptos.Id_Documento + 1).Text = iIdColegiado And _
                                 .Item(i, iColumnsConceptos.ID_Colegiado + 1).Text = iIdColitem Then

                                ' The loop includes the clicked row itself, which simply receives
                                ' its own value again.
                                .Item(i, iColumnsConceptos.Seleccion + 1).Text = .Item(iFilaSeleccionada, iColumnsConceptos.Seleccion + 1).Text
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_bLanzarEvento = True
        End Try
    End Sub

    ''' <summary>
    ''' Appends incoming rows whose Numero is not yet in m_dTableConceptos. The incoming table is
    ''' edited in place: it gains the four extra columns and its selection is zeroed before copying.
    ''' </summary>
    Private Sub AnexarConceptosEnGridPendientes(ByVal dTable As DataTable)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Dim aRows() As DataRow
        Dim dTableAux As DataTable
        Dim dTableLocal As DataTable
        Try
            If Not Information.IsNothing(dTable) Then
                ' The copy used for lookups is taken after AcceptChanges, so rows deleted earlier
                ' are gone and cannot block a re-add.
                m_dTableConceptos.AcceptChanges()
                dTableAux = m_dTableConceptos.Copy
                dTableLocal = dTable
                With dTableLocal
                    ' The columns are added without defaults, so existing rows get DBNull in F.,
                    ' A. and R.; only the selection column is set to 0 below.
                    .Columns.Add("F.", System.Type.GetType("System.Int16"))
                    .Columns.Add("A.", System.Type.GetType("System.Int16"))
                    .Columns.Add("R.", System.Type.GetType("System.Int16"))
                    .Columns.Add(" ", System.Type.GetType("System.Int16"))
                    For i = 0 To .Rows.Count - 1
                        .Rows(i).Item(iColumnsConceptos.Seleccion) = 0
                    Next
                    For i = 0 To .Rows.Count - 1
                        ' Each lookup searches the snapshot, not the growing table, so duplicates
                        ' within one incoming result are both added.
                        aRows = dTableAux.Select("Numero=" & dTable.Rows(i).Item("numero"))
                        If aRows.GetLength(0) = 0 Then
                            m_dTableConceptos.NewRow()
                            m_dTableConceptos.Rows.Add(.Rows(i).ItemArray)
                        End If
                    Next

                End With
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Deletes, for each row of the given history table, the first concept with the same Numero,
    ''' then accepts the changes so the deleted rows leave the table entirely.
    ''' </summary>
    Private Sub EliminarConceptosEnGridPendientes(ByVal dTable As DataTable)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Dim aRows() As DataRow
        Try
            If Not Information.IsNothing(dTable) Then
                With dTable
                    For i = 0 To .Rows.Count - 1

                        aRows = m_dTableConceptos.Select("Numero=" & dTable.Rows(i).Item("Numero"))
                        If aRows.GetLength(0) > 0 Then
                            aRows(0).Delete()
                        End If
                    Next
                End With
                ' Without AcceptChanges the rows would stay in the Deleted state, and later loops
                ' that read every row would have to skip them.
                m_dTableConceptos.AcceptChanges()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Returns a table with the same schema holding the selected rows that are not invoiced. If any
    ''' selected row is invoiced, the user is told once and that row is left out.
    ''' </summary>
    Private Function CrearTablaConceptosSeleccionados(ByVal dTable As DataTable) As DataTable
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Dim bHayFacturados As Boolean
        Dim sMensaje As String
        Dim dTableConceptosSeleccionados As DataTable
        Try
            bHayFacturados = False
            If Not Information.IsNothing(dTable) Then
                ' Clone copies the columns but no rows, so the ItemArray copies below match the
                ' column positions exactly.
                dTableConceptosSeleccionados = dTable.Clone
                With dTable
                    For i = 0 To .Rows.Count - 1
                        If Not Information.IsDBNull(.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso .Rows(i).Item(iColumnsConceptos.Seleccion) = 1 Then
                            ' An invoiced row is left out rather than sent, so the user can keep
                            ' it ticked without blocking the rest.
                            If .Rows(i).Item(iColumnsConceptos.Facturado) = "1" Then
                                bHayFacturados = True
                            Else
                                dTableConceptosSeleccionados.NewRow()
                                dTableConceptosSeleccionados.Rows.Add(dTable.Rows(i).ItemArray)
                            End If
                        End If
                    Next
                End With
            End If
            If bHayFacturados Then
                sMensaje = ResourcesPool.GetString("TextConceptosYaFacturados")
                WinMsgForm.ShowMsg(sMensaje)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dTableConceptosSeleccionados
    End Function
    ''' <summary>
    ''' Returns the factor applied to each selected amount. Rounding both sides to two decimals
    ''' treats 99.999 and 100.00 as equal, which gives 1 and no prorating.
    ''' </summary>
    Private Function dCalculaRelacionProrrateo(ByVal dImporteRegistrar As Double, ByVal dImporteTotalSeleccionado As Double) As Double
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dioResultado As Double
        Dim i As Integer
        Try
            dioResultado = 1
            ' Division by zero cannot occur from RegistraryMostrarHistorico, because it requires
            ' the amount to be above 0.01 and not above the total, so the total is at least 0.01.
            If Not Generic.ServiceComponents.Utilities.Round(dImporteTotalSeleccionado, 2) = Generic.ServiceComponents.Utilities.Round(dImporteRegistrar, 2) Then
                dioResultado = dImporteRegistrar / dImporteTotalSeleccionado
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dioResultado
    End Function
    ''' <summary>
    ''' Sums the selected Importe a Registrar values, rounding each one before adding and the sum
    ''' once more. For example, 10.005 and 20.004 add as 10.01 + 20.00 = 30.01, given that
    ''' Utilities.Round rounds 10.005 up.
    ''' </summary>
    Private Function dCalculaImporteSeleccionado() As Double
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dioResultado As Double
        Dim i As Integer
        Try
            If Not Information.IsNothing(m_dTableConceptos) Then
                With m_dTableConceptos

                    For i = 0 To .Rows.Count - 1
                        If Not Information.IsDBNull(.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso .Rows(i).Item(iColumnsConceptos.Seleccion) = 1 Then
                            dioResultado += Generic.ServiceComponents.Utilities.Round(.Rows(i).Item("Importe a Registrar"), 2)
                        End If
                    Next
                End With
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return Generic.ServiceComponents.Utilities.Round(dioResultado, 2)
    End Function
    ''' <summary>
    ''' Prorating example: three items of 100.00 with 100.00 paid give a ratio of 0.333…, so each
    ''' item becomes 33.33. The sum of 99.99 is below 100.00, so the last row of the result gets
    ''' 33.34. The correction is a single 0.01 step on the last returned row, whatever the gap. The
    ''' scaled amounts are written into m_dTableConceptos itself, and the correction goes into the
    ''' returned table and into the matching row of m_dTableConceptos.
    ''' </summary>
    Private Function CreaTablaConceptosSeleccionadosConProrrateo(ByVal dRelacion As Double, ByVal dImporteRegistrar As Double) As DataTable
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dioResultado As DataTable
        Dim dImporteNuevo As Double
        Dim i As Integer
        Try
            If Not Information.IsNothing(m_dTableConceptos) Then
                With m_dTableConceptos
                    ' Only ratios below 1 scale the rows. A ratio above 1 cannot arrive, because
                    ' the caller refuses amounts above the selected total.
                    If dRelacion < 1.0# Then
                        '2	El prorrateo se hará proporcionalmente al "importe a registrar" para cada efecto.
                        'Una vez calculado cada uno de ellos se restará de la cuantía calculada la cantidad que sobre a o que falte a 
                        'la suma de esas cuantías de la cantidad a cancelar suma de los "importes a registrar" de cada efecto.
                        'Esa corrección en más o en menos se le repartirá al último efecto marcado para cancelar.
                        For i = 0 To .Rows.Count - 1
                            '"El prorrateo se hará proporcionalmente al "importe a registrar" para cada efecto."
                            If Not Information.IsDBNull(.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso .Rows(i).Item(iColumnsConceptos.Seleccion) = 1 Then
                                .Rows(i).Item("Importe a Registrar") = Generic.ServiceComponents.Utilities.Round(.Rows(i).Item("Importe a Registrar") * dRelacion, 2)
                            End If
                        Next
                    End If
                    ' Invoiced rows are scaled above but dropped here, so the correction below
                    ' compares only the non-invoiced rows with the whole amount entered.
                    dioResultado = CrearTablaConceptosSeleccionados(m_dTableConceptos)
                    If dRelacion < 1.0# AndAlso dioResultado.Rows.Count > 0 Then
                        For i = 0 To dioResultado.Rows.Count - 1
                            dImporteNuevo += Generic.ServiceComponents.Utilities.Round(dioResultado.Rows(i).Item("Importe a Registrar"), 2)
                        Next
                        ' Whatever the size of the gap, the correction moves the last returned row
                        ' by one CANTIDAD_MINIMA_COBRO step, up or down.
                        If Generic.ServiceComponents.Utilities.Round(dImporteNuevo, 2) > Generic.ServiceComponents.Utilities.Round(dImporteRegistrar, 2) Then
                            dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Importe a Registrar") = dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Importe a Registrar") - CANTIDAD_MINIMA_COBRO
                        ElseIf Generic.ServiceComponents.Utilities.Round(dImporteNuevo, 2) < Generic.ServiceComponents.Utilities.Round(dImporteRegistrar, 2) Then
                            dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Importe a Registrar") = dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Importe a Registrar") + CANTIDAD_MINIMA_COBRO

                        End If
                        ' Writes the corrected amount back to the matching Numero in
                        ' m_dTableConceptos, so RecalculaProrrateoEndTableConceptoTrasCobro adds
                        ' the amount actually sent.
                        .Select("Numero=" & dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Numero"))(0).Item("Importe a Registrar") = dioResultado.Rows(dioResultado.Rows.Count - 1).Item("Importe a Registrar")
                    End If
                End With
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dioResultado
    End Function
    ''' <summary>
    ''' After a prorated payment, moves each selected, non-invoiced row's registered amount into
    ''' Importe Cobrado and sets the remainder as the new amount to register. For example, an
    ''' initial 100.00 with 33.33 sent becomes cobrado 33.33 and remainder 66.67.
    ''' </summary>
    Private Function RecalculaProrrateoEndTableConceptoTrasCobro() As DataTable
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dioResultado As DataTable
        Dim i As Integer
        Try
            If Not Information.IsNothing(m_dTableConceptos) Then
                With m_dTableConceptos
                    For i = 0 To .Rows.Count - 1
                        If Not Information.IsDBNull(.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso .Rows(i).Item(iColumnsConceptos.Seleccion) = 1 AndAlso Not .Rows(i).Item(iColumnsConceptos.Facturado) = "1" Then
                            ' Runs before the caller's AcceptChanges, so these edits become the
                            ' new baseline instead of being rolled back.
                            .Rows(i).Item("Importe Cobrado") += Generic.ServiceComponents.Utilities.Round(.Rows(i).Item("Importe a Registrar"), 2)
                            .Rows(i).Item("Importe a Registrar") = Generic.ServiceComponents.Utilities.Round(.Rows(i).Item("Importe inicial"), 2) - Generic.ServiceComponents.Utilities.Round(.Rows(i).Item("Importe Cobrado"), 2)
                        End If
                    Next
                End With
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        ' The return value is always Nothing; the method works only through its edits to
        ' m_dTableConceptos.
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends a PDF to pdfp.exe in the application folder, passing iCopias after -c. For example,
    ''' two copies give "&lt;startup&gt;\pdfp.exe" -c 2 "&lt;path&gt;". Nothing runs when the file
    ''' does not exist.
    ''' </summary>
    Private Sub ImprimirPdf(ByVal sRutaPdf As String, ByVal iCopias As Integer)
        Dim oEx As Exception
        Dim oEx2 As Generic.Log.LogSavedException
        Dim sRutaAplicacion As String
        Dim sComando As String
        Try
            sRutaAplicacion = Application.StartupPath
            If System.IO.File.Exists(sRutaPdf) Then

                sComando = """" & sRutaAplicacion & "\pdfp.exe"" -c " & iCopias.ToString & " """ & sRutaPdf & """"

                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(sComando, False, False)

            End If
        Catch ex2 As Generic.Log.LogSavedException
            Throw ex2
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Sets the window title from resource strings. When any of the expediente, document or
    ''' colegiado boxes is filled, the title appends them.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception

        Try

            ' The joined text equals ",," only when all three boxes are empty; the encargante box
            ' plays no part in the title.
            If m_oForm.textboxExpediente.Text & "," & m_oForm.textboxDocumento.Text & "," & m_oForm.textboxColegiado.Text <> ",," Then
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobros") & " " & ResourcesPool.GetString("TextNavision") & " " & m_oForm.textboxExpediente.Text & "," & m_oForm.textboxDocumento.Text & "  " & m_oForm.textboxColegiado.Text
            Else
                m_oForm.Text = ResourcesPool.GetString("TextMenuGestionEconomicaCobros") & " " & ResourcesPool.GetString("TextNavision")
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Returns the user's delegation code, or 0 when that code matches m_sIdDelegacionDigital. For
    ''' example, a digital code "99" and a user in delegation 99 give 0.
    ''' </summary>
    Private Function ValidarDelegacion() As Integer
        Dim msgError As String
        Dim iResultado As Integer
        Dim oEx As Exception
        Dim oLogException As Generic.Log.LogSavedException
        Try


            iResultado = EstadoDeUsuario.CodigoDelegacion

            ' Compares a delegation code with the configured string, relying on VB conversion
            ' between the two.
            If EstadoDeUsuario.CodigoDelegacion = m_sIdDelegacionDigital Then
                iResultado = 0
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Batch registration. It loads every concept with status 'A' for the user's delegation and
    ''' registers them one expediente-document group at a time, up to the count in textBoxTop,
    ''' reporting times on the form and in the stopwatch log. If a channel is not chosen, only the
    ''' missing-data message is shown.
    ''' </summary>
    Friend Sub cobrardel()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim ds As New DataSet
        Dim dTableEnviar As New DataTable("TORTAFEN File Concept")
        Dim dRowsSel() As DataRow
        Dim dRowConceptoSelecc As DataRow
        Dim dRowConcepto As DataRow
        Dim oComponente As New ResumenesEconomicos
        Dim bEnOk As Boolean
        Dim contTicksNavRegistro As Double
        Dim contTicksNavImprimir As Double
        Dim contTicksNavRegistroTotal As Double
        Dim contTicksNavImprimirTotal As Double
        Dim dInicialTicks As Double
        Dim dInicialTicksTotal As Double
        Dim dFinalTicks As Double
        Dim dTiempoRegistro As Double
        Dim dTiempoImpresion As Double
        Dim contCalculos As Double
        Dim dTiempoCalculo As Double
        Dim dTableAllConceptos As DataTable
        Dim dTableCopia As DataTable
        Dim dTableProrrata As DataTable
        Dim j As Integer
        Dim iFinalWhile As Integer
        Dim sW As New Generic.ServiceComponents.Stopwatch()
        Try
            ' These six columns form the row schema sent to Registrar. Numero is the key, so one
            ' group can hold each concept only once.
            dTableEnviar.Columns.Add("Numero")
            dTableEnviar.Columns.Add("Fecha registro")
            dTableEnviar.Columns.Add("Importe a Registrar")
            dTableEnviar.Columns.Add("Forma de pago")
            dTableEnviar.Columns.Add("Delegación cobro")
            dTableEnviar.Columns.Add("Usuario CX", System.Type.GetType("System.String"))

            dTableEnviar.PrimaryKey = New DataColumn() {dTableEnviar.Columns("Numero")}
            m_iIdDelegacion = Me.ValidarDelegacion()
            If Not m_oForm.comboFormaPago.SelectedValue Is Nothing Then
                m_oForm.Cursor = Cursors.WaitCursor
                m_oForm.Refresh()

                ' The delegation is prefixed with "0", matching the format used by GetFilter.
                dTableAllConceptos = oComponente.dTableGetConceptosEconomicosDocumentoFiltroNav("[Delegación tramitación]=0" & m_iIdDelegacion.ToString & " AND [Estatus Concepto]='A'")
                dTableCopia = dTableAllConceptos.Clone
                Generic.ServiceComponents.Stopwatch.StartGlobal()
                dInicialTicksTotal = Now.Ticks
                If dTableAllConceptos.Rows.Count > 0 Then
                    iFinalWhile = 1
                    ' A separate copy serves as the worklist. Groups are deleted from it after
                    ' processing, while the loop still walks the full original table.
                    dTableProrrata = dTableAllConceptos.Copy
                    For irow As Integer = 0 To dTableAllConceptos.Rows.Count - 1
                        ' Caps the number of groups processed. For example, with a Top of 5 the
                        ' loop still visits the remaining rows but registers nothing after the
                        ' fifth group.
                        If iFinalWhile <= CDbl(m_oForm.textBoxTop.Text) Then
                            m_oForm.labelEstadoRegistro.Visible = True
                            m_oForm.labelEstadoRegistro.Text = ResourcesPool.GetString("TextRegistrando")
                            m_oForm.Refresh()
                            ' DoEvents lets the form repaint and stay responsive during the long
                            ' loop.
                            System.Windows.Forms.Application.DoEvents()
                            ' Selects the rows of the same expediente and document still present
                            ' in the worklist. A row whose group was already processed finds none
                            ' and is skipped without counting.
                            dRowsSel = dTableProrrata.Select("Id_Expediente= " & dTableAllConceptos.Rows(irow).Item("Id_Expediente") & " And Id_Documento= " & dTableAllConceptos.Rows(irow).Item("Id_Documento") & "  AND Estatus_Concepto='A'")
                            dTableCopia.Clear()
                            dTableCopia.AcceptChanges()
                            dTableEnviar.Clear()
                            dTableEnviar.AcceptChanges()
                            If dRowsSel.GetLength(0) > 0 Then
                                For j = 0 To dRowsSel.GetLength(0) - 1
                                    dTableCopia.Rows.Add(dRowsSel(j).ItemArray)
                                Next
                                System.Windows.Forms.Application.DoEvents()
                                For Each dRowConceptoSelecc In dTableCopia.Rows
                                    ' Only positive amounts are sent. A group whose rows are all
                                    ' zero is still sent as an empty table.
                                    If dRowConceptoSelecc("Importe a Registrar") > 0 Then
                                        dRowConcepto = dTableEnviar.NewRow
                                        dRowConcepto("Numero") = dRowConceptoSelecc("Numero")
                                        dRowConcepto("Fecha registro") = m_oForm.dtPickerFecha.Value.ToShortDateString
                                        dRowConcepto("Importe a Registrar") = dRowConceptoSelecc("Importe a Registrar")
                                        dRowConcepto("Forma de pago") = m_oForm.comboFormaPago.SelectedValue
                                        ' The collecting delegation is sent with the same "0"
                                        ' prefix, so 5 is sent as "05".
                                        dRowConcepto("Delegación cobro") = ("0" & m_iIdDelegacion.ToString)
                                        dRowConcepto("Usuario CX") = EstadoDeUsuario.UsuarioConectado
                                        dTableEnviar.Rows.Add(dRowConcepto)

                                    End If
                                Next

                                sW.Start()
                                dInicialTicks = Now.Ticks
                                System.Windows.Forms.Application.DoEvents()
                                ds = Registrar(dTableEnviar)
                                System.Windows.Forms.Application.DoEvents()
                                dFinalTicks = Now.Ticks
                                ' The ticks difference divided by 10,000,000 gives seconds, and
                                ' these times add up to the average registration time reported at
                                ' the end.
                                dTiempoRegistro = (dFinalTicks - dInicialTicks) / 10000000
                                contTicksNavRegistro += dTiempoRegistro

                                ' A Nothing result is logged as "already collected", a result
                                ' whose first cell is "ERROR" as an error, and anything else as
                                ' collected.
                                If Not ds Is Nothing Then
                                    If ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Rows(0).Item(0) <> "ERROR" Then
                                        ' After For j = 0 To n - 1 finishes, j equals n, so the
                                        ' "efectos" count printed is the group size.
                                        sW.Stop("Cobrado " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Id_Expediente=" & dTableAllConceptos.Rows(irow).Item("Id_Expediente") & " ,Doc=" & dTableAllConceptos.Rows(irow).Item("Id_Documento").ToString & "  " & j.ToString & " efectos")
                                        m_oForm.TextBoxInfo.Text = iFinalWhile.ToString & " Cobrado    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "     " & j.ToString & " efectos"
                                        m_oForm.textboxseg.Text = (Generic.ServiceComponents.Utilities.Round(dTiempoRegistro, 2)).ToString

                                    Else
                                        sW.Stop("ERROR Cobrando " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Id_Expediente=" & dTableAllConceptos.Rows(irow).Item("Id_Expediente") & " ,Doc=" & dTableAllConceptos.Rows(irow).Item("Id_Documento").ToString & "  " & j.ToString & " efectos")
                                        m_oForm.TextBoxInfo.Text = iFinalWhile.ToString & " ERROR Cobrando en " & (Generic.ServiceComponents.Utilities.Round(dTiempoRegistro, 2)).ToString & "   " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "     " & j.ToString & " efectos"

                                        m_oForm.textboxseg.Text = (Generic.ServiceComponents.Utilities.Round(dTiempoRegistro, 2)).ToString
                                    End If

                                Else
                                    sW.Stop("Ya está cobrado " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Id_Expediente=" & dTableAllConceptos.Rows(irow).Item("Id_Expediente") & " ,Doc=" & dTableAllConceptos.Rows(irow).Item("Id_Documento").ToString & "  " & j.ToString & " efectos")
                                    m_oForm.TextBoxInfo.Text = iFinalWhile.ToString & " Ya está cobrado    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "     " & j.ToString & " efectos"
                                    m_oForm.textboxseg.Text = ""
                                End If

                                m_oForm.Refresh()

                                If Not ds Is Nothing Then
                                    ' Printing runs only after a successful registration and when
                                    ' "print on register" is ticked; its time adds to the printing
                                    ' average.
                                    If ds.Tables(0).Rows(0).Item(0) <> "ERROR" AndAlso m_oForm.CheckBoxImprimiralregistrar.Checked Then
                                        sW.Start()

                                        dInicialTicks = Now.Ticks

                                        bEnOk = ImprimirLiq(ds)
                                        System.Windows.Forms.Application.DoEvents()
                                        dFinalTicks = Now.Ticks
                                        dTiempoImpresion = (dFinalTicks - dInicialTicks) / 10000000
                                        contTicksNavImprimir += dTiempoImpresion
                                        If bEnOk = True Then
                                            sW.Stop(iFinalWhile.ToString & " Impreso    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Liqs:" & ds.Tables("Liquidaciones").Rows.Count)
                                            m_oForm.TextBoxInfo.Text = iFinalWhile.ToString & " Impreso    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Liqs: & " & ds.Tables("Liquidaciones").Rows.Count
                                            m_oForm.textboxseg.Text = Generic.ServiceComponents.Utilities.Round(dTiempoImpresion, 2).ToString
                                        Else
                                            sW.Stop(iFinalWhile.ToString & " Impresion fallida    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Liqs:" & ds.Tables("Liquidaciones").Rows.Count)
                                            m_oForm.TextBoxInfo.Text = iFinalWhile.ToString & " Impresion fallida    " & dTableAllConceptos.Rows(irow).Item("Descripción").ToString.Replace("Sede", "").Replace("Del", "") & "  Liqs:  " & ds.Tables("Liquidaciones").Rows.Count
                                            m_oForm.textboxseg.Text = Generic.ServiceComponents.Utilities.Round(dTiempoImpresion, 2).ToString
                                        End If
                                        m_oForm.Refresh()
                                    End If
                                End If

                                ' Removes the processed group from the worklist. AcceptChanges
                                ' then drops the rows, so later Select calls for the same group
                                ' find nothing.
                                For j = 0 To dRowsSel.GetLength(0) - 1
                                    dRowsSel(j).Delete()
                                Next
                                dTableProrrata.AcceptChanges()
                                System.Windows.Forms.Application.DoEvents()
                                m_oForm.Refresh()
                                iFinalWhile += 1
                            End If
                        End If
                    Next
                    dFinalTicks = Now.Ticks
                    dTiempoCalculo = (dFinalTicks - dInicialTicksTotal) / 10000000
                    ' The counter starts at 1 and grows once per processed group, so iFinalWhile -
                    ' 1 is the number of attempts. For example, 3 groups leave it at 4, and the
                    ' averages divide by 3.
                    If iFinalWhile > 1 Then
                        contTicksNavRegistro = contTicksNavRegistro / (iFinalWhile - 1)
                        contTicksNavImprimir = contTicksNavImprimir / (iFinalWhile - 1)
                    End If
                    Generic.ServiceComponents.Stopwatch.StopGlobal(" Media:" & Generic.ServiceComponents.Utilities.Round(contTicksNavRegistro.ToString, 2) & " MediaImp:" & Generic.ServiceComponents.Utilities.Round(contTicksNavImprimir.ToString, 2) & "   " & (iFinalWhile - 1).ToString & " intentos de registro realizados en  " & Generic.ServiceComponents.Utilities.Round(dTiempoCalculo, 2).ToString & " seg ")
                    ' Blocks the interface for three seconds before writing the final summary to
                    ' TextBoxInfo.
                    Threading.Thread.Sleep(3000)
                    m_oForm.TextBoxInfo.Text = (iFinalWhile - 1).ToString & " intentos de registro realizados en  " & Generic.ServiceComponents.Utilities.Round(dTiempoCalculo, 2).ToString & " seg  Media:" & Generic.ServiceComponents.Utilities.Round(contTicksNavRegistro.ToString, 2) & " MediaImp:" & Generic.ServiceComponents.Utilities.Round(contTicksNavImprimir.ToString, 2)

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' For each liquidation in the result, fetches its PDF, writes it under StartupPath\temp and
    ''' then deletes it. The return value reflects only the last liquidation: True when its file
    ''' existed before deletion.
    ''' </summary>
    Private Function ImprimirLiq(ByVal ds As DataSet) As Boolean
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim ua As Boolean
        Dim dTableLiq As DataTable
        Dim oComponent As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Try

            ' Without a Liquidaciones table, dTableLiq stays Nothing, the loop is skipped and
            ' False is returned.
            If ds.Tables("Liquidaciones") Is Nothing = False Then dTableLiq = ds.Tables("Liquidaciones")

            If Not Information.IsNothing(dTableLiq) AndAlso dTableLiq.Rows.Count > 0 Then

                For i As Integer = 0 To dTableLiq.Rows.Count - 1

                    ' ua is reset for every row, so an earlier success does not carry over to the
                    ' returned value.
                    ua = False

                    m_oForm.Cursor = Cursors.WaitCursor
                    m_oForm.Refresh()

                    Dim sPdf As String = dTableLiq.Rows(i).Item(iColumnsLiquidaciones.pdf)

                    If sPdf = Nothing Then
                        ' The fallback name is item 1 and item 0 joined as Documento_col.pdf, the
                        ' same pattern ImprimirLiq(Boolean) builds from the grid.
                        sPdf = dTableLiq.Rows(i).Item(1) & "_" & dTableLiq.Rows(i).Item(0) & ".pdf"
                    End If
                    oComponent = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                    Dim arrayPDF() As Byte = oComponent.DamePdfDeDocumento(sPdf)
                    If Not arrayPDF Is Nothing Then
                        ' An existing file of the same name is removed first, so the file written
                        ' next holds the freshly fetched bytes.
                        If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf) Then System.IO.File.Delete(System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf)
                        If Not System.IO.File.Exists(System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf) Then
                            If Not System.IO.Directory.Exists(Application.StartupPath + "\Temp\") Then System.IO.Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath + "\Temp")
                            Generic.ServiceComponents.IOUtils.CreateFile(arrayPDF, System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf)
                        End If

                        ' The file counts as handled only if it was actually written, and it is
                        ' deleted straight away.
                        If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf) Then
                            System.IO.File.Delete(System.Windows.Forms.Application.StartupPath + "\temp\" + sPdf)
                            ua = True
                        End If

                    End If
                    m_oForm.Cursor = Cursors.Default
                    m_oForm.Refresh()
                Next
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
            oComponent = Nothing
        End Try
        Return ua
    End Function

    ''' <summary>
    ''' Expands a numeric expediente entry into a full code and writes it back into
    ''' textboxExpediente. For example, "37" in a year whose last two digits are YY becomes the
    ''' delegation code followed by "YY0037". Non-numeric entries stay as typed, and an empty box is
    ''' left alone.
    ''' </summary>
    Private Sub ConstruyeWhereCodigoExpediente(ByVal sValorABuscar As String)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim iNumExpediente As Integer
        Dim sCadenaAño As String
        Dim sCadenaExp As String
        Try
            If sValorABuscar <> "" Then
                If IsNumeric(sValorABuscar) Then
                    iNumExpediente = Integer.Parse(sValorABuscar)
                    ' Up to four digits means a number within the current year: the two-digit year
                    ' is prefixed and the number is padded to four digits.
                    If sValorABuscar.Length <= 4 Then
                        sCadenaAño = Now.Year.ToString("0000").Substring(2)
                        sCadenaExp = sCadenaAño & iNumExpediente.ToString("0000")
                    Else
                        ' Longer numbers are padded to six digits. For example, "12345" gives
                        ' "012345", and seven digits stay unchanged.
                        sCadenaExp = iNumExpediente.ToString("000000")
                    End If
                    ' The user's delegation code always leads the numeric forms, so typing the
                    ' same number under another delegation searches a different expediente.
                    sCadenaExp = EstadoDeUsuario.DelegacionCodigo & sCadenaExp
                Else
                    sCadenaExp = sValorABuscar
                End If
                m_oForm.textboxExpediente.Text = sCadenaExp
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Fetches one combined acceptance PDF for the distinct documents behind the selected concepts,
    ''' then prints or opens it. Nothing happens when no concept is selected.
    ''' </summary>
    Friend Sub Imprimir(ByVal bImpresora As String)

        Dim oComponent As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim arrayPDF() As Byte
        Dim dTableDocumentos As DataTable
        Dim oEx As Exception
        Dim oLogException As Generic.Log.LogSavedException

        Dim sPdf, sW As String

        Try
            m_oForm.Cursor = Cursors.WaitCursor

            dTableDocumentos = GetDocumentosSeleccionados() 'Obtenemos la selección de documentos
            If dTableDocumentos.Rows.Count > 0 Then
                oComponent = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                arrayPDF = oComponent.DamePdfAceptacion(dTableDocumentos)


                If Not arrayPDF Is Nothing Then


                    ' The name joins the current date and time parts down to milliseconds, so
                    ' repeated calls normally write separate files.
                    sPdf = Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & ".pdf"
                    CrearPdfTemporalEImprimir(sPdf, arrayPDF, bImpresora)

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.DefaultError)
                End If


            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComponent = Nothing
            dTableDocumentos = Nothing
            m_oForm.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Returns one row per distinct Id_Expediente and Id_Documento pair among the selected
    ''' concepts. For example, three selected concepts where two share a document give two rows.
    ''' </summary>
    Private Function GetDocumentosSeleccionados() As DataTable
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dRows() As DataRow
        Dim dTableDocumentosSel As DataTable
        Dim iIndiceConceptosDefault As Integer
        Dim idocC As Integer
        Dim idocE As Integer
        Try

            dTableDocumentosSel = New DataTable("Documentos")
            dTableDocumentosSel.Columns.Add("Id_Expediente")
            dTableDocumentosSel.Columns.Add("Id_Documento")
            For i As Integer = 0 To m_dTableConceptos.Rows.Count - 1
                If Not Information.IsDBNull(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion) = 1 Then
                    idocE = m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Expediente)
                    idocC = m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Documento)
                    ' The Select on the table being built acts as a duplicate check, so each pair
                    ' is added once.
                    dRows = dTableDocumentosSel.Select("Id_Expediente = " & idocE & " AND Id_Documento = " & idocC)
                    If dRows.Length = 0 Then dTableDocumentosSel.Rows.Add(New Object() {idocE, idocC})
                End If
            Next
            Return dTableDocumentosSel
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Asks the server which documents of the just-registered concepts are fully paid but not
    ''' withdrawn, and lets the user choose state changes for them. Only the states ticked in the
    ''' dialog are written.
    ''' </summary>
    Private Sub MostrarDocumentosCantidadesEconomicasSatisfechasSinRetirar(ByVal dTableConceptosSel As DataTable)


        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception

        Dim oConceptos As ConceptosEconomicos
        Dim dSet As DataSet
        Dim dTable As DataTable
        Dim i As Integer

        Try
            oConceptos = New ConceptosEconomicos
            dSet = oConceptos.dSetResumenDocumentosCantidadesEconomicasSatisfechasSinRetirarNav(dTableConceptosSel)
            If Not dSet.Tables("Documentos_Cantidades_Satisfechas") Is Nothing AndAlso dSet.Tables("Documentos_Cantidades_Satisfechas").Rows.Count > 0 Then

                Dim oForm As FormSeleccionElementos
                Dim sTextoSellar, sTextoRetirar, sTextoPrepararParaRetirar, sMessage As String

                sTextoSellar = ResourcesPool.GetString("TextSellar")
                sTextoRetirar = ResourcesPool.GetString("TextRetirar")
                sTextoPrepararParaRetirar = ResourcesPool.GetString("TextPrepararParaRetirar")

                sMessage = ResourcesPool.GetString("TextMessageDocumentosCantidadesSatisfechas")

                ' Users of the digital delegation are offered only "prepare for withdrawal";
                ' everyone else is offered "seal" and "withdraw".
                If Not EstadoDeUsuario.CodigoDelegacion.ToString = ConfigurationSettings.AppSettings("CodDelegacionDigital") Then
                    oForm = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sMessage, New String() {sTextoSellar, sTextoRetirar})
                Else
                    oForm = New FormSeleccionElementos(dSet.Tables("Documentos_Cantidades_Satisfechas"), True, sMessage, New String() {sTextoPrepararParaRetirar})
                End If

                oForm.ChangeLanguage(ResourcesPool.Manager)
                ' Cancelling writes nothing. The form is disposed on both paths after its
                ' selection table is read.
                If oForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    dTable = oForm.dTableSeleccion
                    oForm.Dispose()

                    For i = 0 To dTable.Rows.Count - 1
                        ' Column presence is checked first, because the dialog table only has the
                        ' columns offered. Within one row, sealing is written before withdrawal.
                        If dTable.Columns.Contains(sTextoSellar) AndAlso dTable.Rows(i).Item(sTextoSellar) = 1 Then SellarDocumento(CInt(dTable.Rows(i).Item("id_Expediente")), CInt(dTable.Rows(i).Item("id_documento")))

                        If dTable.Columns.Contains(sTextoRetirar) AndAlso dTable.Rows(i).Item(sTextoRetirar) = 1 Then RetirarDocumento(CInt(dTable.Rows(i).Item("id_Expediente")), CInt(dTable.Rows(i).Item("id_documento")))

                        If dTable.Columns.Contains(sTextoPrepararParaRetirar) AndAlso dTable.Rows(i).Item(sTextoPrepararParaRetirar) = 1 Then PrepararParaRetirarDocumento(CInt(dTable.Rows(i).Item("id_Expediente")), CInt(dTable.Rows(i).Item("id_documento")))
                    Next
                Else
                    oForm.Dispose()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oConceptos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Records the Retirado state for one document in the name of the connected user.
    ''' </summary>
    Private Sub RetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            oDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records the Sellado state for one document in the name of the connected user.
    ''' </summary>
    Private Sub SellarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            oDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Sellado, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records the PreparadoParaRetirar state for one document in the name of the connected user.
    ''' </summary>
    Private Sub PrepararParaRetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            oDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Records withdrawal for each selected row that is accepted and not yet withdrawn. Only the
    ''' server state is written; Retirado in m_dTableConceptos keeps its loaded value.
    ''' </summary>
    Friend Sub Retirar()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim i As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Try
            For i = 0 To m_dTableConceptos.Rows.Count - 1
                ' A document with several selected rows is withdrawn once per row, since the rows
                ' are not grouped by document here.
                If Not Information.IsDBNull(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion) = 1 AndAlso m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Aceptado) = 1 AndAlso m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Retirado) = 0 Then
                    iIdExpediente = CInt(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Expediente))
                    iIdDocumento = CInt(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Documento))

                    RetirarDocumento(iIdExpediente, iIdDocumento)
                End If
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: InsertarAceptadoNavision(1) sets Aceptado to 1 locally, which is the
    ''' condition Retirar needs before it withdraws anything.
    ''' </summary>
    Friend Sub InsertarAceptadoYRetirar()
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Try
            InsertarAceptadoNavision(1)
            Retirar()
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sets the accepted flag on the server and locally for every selected row. When accepting, it
    ''' also reports colegiados of those documents that have no matching row in the second table
    ''' returned.
    ''' </summary>
    Friend Sub InsertarAceptadoNavision(ByVal iValorAceptado As Integer)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim dSet As DataSet
        Dim dTable As DataTable
        Dim array As ArrayList
        Dim arrayColegiados As ArrayList
        Dim aRows() As DataRow
        Dim oDocumento As Documento
        Dim i, iColegiado As Integer
        Dim sMensaje As String
        Dim oComponent As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Try
            oComponent = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
            For i = 0 To m_dTableConceptos.Rows.Count - 1
                ' Un-accepting (value 0) skips rows already withdrawn, so a withdrawn document
                ' stays accepted; accepting applies to every selected row.
                If Not Information.IsDBNull(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion)) AndAlso m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Seleccion) = 1 AndAlso _
                    Not (iValorAceptado = 0 And m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Retirado) = 1) Then
                    oComponent.ActualizaRetiradaAceptadaDeEfectosDocumento(CInt(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Expediente)), CInt(m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Id_Documento)), iValorAceptado)
                    ' The local flag is updated so that Retirar and the grid images see the new
                    ' state without reloading.
                    m_dTableConceptos.Rows(i).Item(iColumnsConceptos.Aceptado) = iValorAceptado
                End If
            Next
            ' The colegiado check runs only when accepting; un-accepting ends here.
            If iValorAceptado = 1 Then
                '****************************************
                ' obetener colegiados sin domicil fiscal
                '****************************************
                oDocumento = New Documento
                dTable = GetDocumentosSeleccionados()
                dSet = oDocumento.DameInfoEconomicaColegiadosDeDocumentos(dTable)
                '**********************************************************************
                array = New ArrayList
                arrayColegiados = New ArrayList
                If dSet.Tables.Count > 0 Then
                    For i = 0 To dSet.Tables(0).Rows.Count - 1
                        iColegiado = CInt(dSet.Tables(0).Rows(i).Item("Id_Colegiado"))
                        ' A colegiado is listed when the second table has no row with its id, and
                        ' the array ensures each id is checked and listed only once.
                        aRows = dSet.Tables(1).Select("Id_Colegiado = " & iColegiado)
                        If Not array.Contains(iColegiado) Then
                            If Not aRows Is Nothing AndAlso aRows.Length = 0 Then
                                arrayColegiados.Add(iColegiado)
                            End If
                            array.Add(iColegiado)
                        End If
                    Next
                End If

                ' Ids are joined with ", " after the resource text. For example, ids 12 and 40
                ' produce "<text>12, 40".
                If arrayColegiados.Count > 0 Then
                    '*********************************************
                    'Mostrar Mesaje con lista de colegiados
                    '*********************************************

                    sMensaje = ResourcesPool.GetString("TextColegiadosSinDomic") & arrayColegiados(0)
                    For i = 1 To arrayColegiados.Count - 1
                        sMensaje &= ", " & arrayColegiados(i)
                    Next
                    WinMsgForm.ShowMsg(sMensaje)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComponent = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Styles gridConceptos cells as they are drawn: buttons are hidden everywhere, and in data
    ''' rows the three image columns show the marked bitmap when the hidden flag column reads "1",
    ''' or the empty bitmap otherwise.
    ''' </summary>
    Friend Sub GridConceptos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim gridBase As Gui.Forms.WinDataGrid
        Try
            gridBase = CType(sender, Gui.Forms.WinDataGrid)
            e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
            ' Only rows with an index above Model.Rows.HeaderCount get the images, so header cells
            ' keep their captions.
            If e.RowIndex > gridBase.Model.Rows.HeaderCount Then
                If e.ColIndex = iColumnsConceptos.aceptadoImagen + 1 Then
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    ' Each image column reads its flag from the matching hidden column. For
                    ' example, grid column 18 (aceptadoImagen) reads grid column 15 (Aceptado).
                    If gridBase(e.RowIndex, iColumnsConceptos.Aceptado + 1).Text = "1" Then
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Marcado2))

                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))

                    End If
                End If

                If e.ColIndex = iColumnsConceptos.retiradoImagen + 1 Then
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    If gridBase(e.RowIndex, iColumnsConceptos.Retirado + 1).Text = "1" Then

                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Marcado2))

                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))
                    End If
                End If

                If e.ColIndex = iColumnsConceptos.facturadoImagen + 1 Then
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    If gridBase(e.RowIndex, iColumnsConceptos.Facturado + 1).Text = "1" Then

                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Marcado2))

                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Writes the PDF bytes to the configured temporary folder under sPdf, replacing any older
    ''' file, then prints it or opens it with the default viewer.
    ''' </summary>
    Private Sub CrearPdfTemporalEImprimir(ByVal sPdf As String, ByVal oBytesPdf() As Byte, ByVal bImpresora As Boolean)
        Dim oLogException As Generic.Log.LogSavedException
        Dim oEx As Exception
        Dim RutaFichero As String
        Dim BExiste As Boolean
        Dim bIgual As Boolean
        Try
            'Añadimos la ruta al fichero PDF donde se esta abriendo.
            RutaFichero = IO.Path.Combine(m_sRutaCarpetaTemp, sPdf)
            ' Deleting first means the file opened or printed always holds the bytes just fetched,
            ' not an older file with the same name.
            If System.IO.File.Exists(RutaFichero) Then System.IO.File.Delete(RutaFichero)
            If Not System.IO.File.Exists(RutaFichero) Then
                If Not System.IO.Directory.Exists(m_sRutaCarpetaTemp) Then System.IO.Directory.CreateDirectory(m_sRutaCarpetaTemp)
                Generic.ServiceComponents.IOUtils.CreateFile(oBytesPdf, RutaFichero)
            End If
            If bImpresora Then
                ' The copy count comes from textboxCopias. A non-numeric value makes CInt throw,
                ' which is logged and rethrown like any other error.
                ImprimirPdf(RutaFichero, CInt(m_oForm.textboxCopias.Text))

            Else
                ' Opening leaves the file in the folder; the next request with the same name
                ' replaces it.
                Generic.ServiceComponents.IOUtils.StartFile(RutaFichero)

            End If
        Catch ex2 As Generic.Log.LogSavedException
            Throw ex2
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region


End Class
