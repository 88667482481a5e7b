' Drives the entry form for encargantes of one document in an expediente. It keeps a reference to
' the form, a few ids and two DataSets: m_dSetTipos caches the lookup tables bound to the combos,
' and m_dSetDatosEncargante holds an encargante picked from a search. The constructor stores the
' ids, and ChangeLanguage loads the combos and any loaded data. A search result reaches
' DataSelected, which fetches the full record and fills the controls. Accept validates the input,
' saves through InsertEncargante and clears the form for the next one, with m_bEsNuevoEncargante
' deciding both the organisation-type list and the insert mode.
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad

''' <summary>
''' Every method follows one error pattern. A Generic.Log.LogSavedException is rethrown unchanged,
''' and any other exception is written to the remote log and replaced by a new LogSavedException.
''' Callers therefore only ever see the marker type, and an error is logged once even when it passes
''' up through several of these methods. The photo worker thread is the only place that logs without
''' rethrowing.
''' </summary>
Public Class FormFichaEncarganteCode

#Region "Eventos"
    'Delegados para los eventos
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Tab caption built by EstablecerTituloSolapa from a resource text followed directly by the
    ''' expediente code. It is also copied into the form's Text.
    ''' </summary>
    Public TituloSolapa As String
    ''' <summary>
    ''' Language id current when the combos were last filled. ChangeLanguage compares it with
    ''' ResourcesPool.ActualLanguage to decide whether the language-dependent tables must be fetched
    ''' again.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' False until the first ChangeLanguage call. That call loads the combos even when the language
    ''' has not changed since construction, because the constructor already stored the current
    ''' language.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' Number of encargantes saved since the form opened, incremented in WinButtonAceptar_Click
    ''' after each successful save. While it is zero in TORNERA, Cancel asks for confirmation before
    ''' closing.
    ''' </summary>
    Private m_iEncsIntroducidos As Byte
    ''' <summary>
    ''' Replaced by a new manager on each advanced-search request. Its FormShow and DataSelected
    ''' events are handled by oGestorBusquedaAvanzada_FormShow and
    ''' oGestorBusquedaAvanzada_DataSelected further down.
    ''' </summary>
    Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada

    ''' <summary>
    ''' The form whose controls this class reads and writes. WinButtonCancelar_Click closes and
    ''' disposes it, so nothing here should touch it after that.
    ''' </summary>
    Private m_frmFichaEncargante As FormFichaEncargante

    'Atributos id
    Private m_iIdEncargante As Integer
    ''' <summary>
    ''' Id of the address row of the loaded encargante, set by CargaDireccionEnControles and 0 when
    ''' there is none. GuardarNuevoEncargante sends it back as the first column of DatosDireccion.
    ''' </summary>
    Private m_iIdDomicilio As Integer
    ''' <summary>
    ''' Id of the phone row of the loaded encargante, set by CargaTelefonoEnControles, or 0. It is
    ''' sent as the first column of DatosTelefono.
    ''' </summary>
    Private m_iIdTelefono As Integer
    ''' <summary>
    ''' Id of the mail row of the loaded encargante, set by CargaMailEnControles, or 0. It is sent
    ''' as the first column of DatosEmail.
    ''' </summary>
    Private m_iIdMail As Integer
    ''' <summary>
    ''' Organisation type from the chosen search row. CargarDatosEncarganteEnControles treats -1 as
    ''' a person and any other value as an organisation, and GuardarNuevoEncargante uses the same -1
    ''' for people.
    ''' </summary>
    Private m_iTipoOrganismo As Integer
    ''' <summary>
    ''' Expediente and document ids given to the constructor. They are passed to GetEncargante,
    ''' DameEncargantesDeDocumento and InsertEncargante, so every save belongs to this document.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' Full record of the encargante picked from a search, returned by GetEncargante with tables
    ''' such as DatosBasicos, DatosDireccion, DatosPorcentaje, EntidadesDelegadas and
    ''' ComprobarObraOficial. It is Nothing until a result is chosen, and it is disposed and
    ''' replaced on each new choice. Loaders check for missing tables before reading them.
    ''' </summary>
    Private m_dSetDatosEncargante As DataSet
    ''' <summary>
    ''' Lookup tables for the combos. The geographic tables are fetched once and then filtered in
    ''' memory. TIPOS_Organismos is removed and fetched again on every CargaComboTipos call, and
    ''' CargarCombos replaces the whole DataSet so names come back in the current language.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Expediente code appended to the tab caption.
    ''' </summary>
    Private m_sCodigoExpediente As String
    ''' <summary>
    ''' True while the form holds an encargante typed in by the user, and False right after a search
    ''' result is loaded. It selects the filtered or full organisation-type list, enables the
    ''' duplicate-NIF check, and is passed to InsertEncargante to tell an insert from a link of an
    ''' existing encargante.
    ''' </summary>
    Private m_bEsNuevoEncargante As Boolean

    'Atributos para Foto Colegiado
    Private m_iIdColegiado As Integer

    ''' <summary>
    ''' Results dialog of the current simple or advanced search. Declaring it WithEvents lets
    ''' m_frmResultadosBusqueda_DataSelected receive its selection.
    ''' CerrarFormularioDeResultadosDeBusqueda closes it and sets it back to Nothing.
    ''' </summary>
    Private WithEvents m_frmResultadosBusqueda As FormResultados

#Region "Constantes"
    ''' <summary>
    ''' Resource key of the bitmap shown when there is no member photo or it could not be
    ''' downloaded.
    ''' </summary>
    Private Const KEY_IMG_NO_DISPONIBLE As String = "imgFotoNoDisponiblePequena"

    'CONSTANTES ERRORES
    Private Const KEY_ERROR_EXPR_TFNO As String = "TextErrorExprTfno"
    ''' <summary>
    ''' Resource key of the message for a badly formed mail address.
    ''' </summary>
    Private Const KEY_ERROR_EXPR_EMAIL As String = "TextErrorExprMail"
    ''' <summary>
    ''' Resource key of the combined message used when both the phone and the mail fail validation.
    ''' </summary>
    Private Const KEY_ERROR_EXPR_AMBOS As String = "TextErrorExprTfnoMail"

    'CONSTANTES TIPOS TELEFONO
    Private Const ID_TIPO_TELEFONO_PARTICULAR_FIJO As Integer = 1
    'CONSTANTES TIPOS MAIL
    Private Const ID_TIPO_MAIL_PARTICULAR As Integer = 6
#End Region

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Stores the form, the ids and the current language, then runs CommonInit. The combos are not
    ''' filled here: the first ChangeLanguage call does that because m_bLenguajeCargado is still
    ''' False.
    ''' </summary>
    Friend Sub New(ByVal frmFichaEncargante As FormFichaEncargante, _
                   ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal sCodigoExpediente As String)
        Try
            Me.m_frmFichaEncargante = frmFichaEncargante
            Me.m_iIdExpediente = iIdExpediente
            Me.m_iIdDocumento = iIdDocumento
            Me.m_sCodigoExpediente = sCodigoExpediente
            ' Recorded so that ChangeLanguage can detect a later language switch.
            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            Me.CommonInit()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Podria ser privados"
    ''' <summary>
    ''' Gives m_dSetTipos an empty DataSet so that table lookups such as CargaComboTipos can run
    ''' before CargarCombos, and starts in new-encargante mode.
    ''' </summary>
    Private Sub CommonInit()
        Try
            'Creamos tablas necesarias con combos
            Me.m_dSetTipos = New DataSet

            ' A fresh form starts as a new encargante, so the organisation-type list is filtered
            ' and the duplicate-NIF check is active.
            Me.m_bEsNuevoEncargante = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Eventos de formulario"
    ''' <summary>
    ''' Form load. It refreshes the language marker, applies the component defaults and then the
    ''' combo defaults, and lets the municipality and province combos accept typed text. It also
    ''' colours the simple-search panel from the user's colour setting.
    ''' </summary>
    Friend Sub FormFichaEncargante_Load()
        Try
            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            Me.SeleccionarValoresPorDefectoEnComponentes()
            Me.SeleccionarValoresPorDefectoEnCombos()
            ' DropDown style lets the user type into these two combos instead of only picking from
            ' the list.
            Me.m_frmFichaEncargante.WinComboMunicipio.DropDownStyle = ComboBoxStyle.DropDown
            Me.m_frmFichaEncargante.WinComboProvincia.DropDownStyle = ComboBoxStyle.DropDown

            'Color de fondos
            Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.BackColor = _
                                Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

            ' In TORNERA the delegated-NIF controls are hidden and the postal code is
            ' made editable. Elsewhere the LPO notice check box is hidden instead.
            If (ComponentesDeServidor.Constantes.TORNERA) Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Visible = False
                Me.m_frmFichaEncargante.WinTextBoxCodPostal.CurrentEditionMode = Gui.EditionModes.NotMandatory
            Else
                Me.m_frmFichaEncargante.checkboxAvisoLPO.Visible = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

#Region "Inicialización controles visuales"

    ''' <summary>
    ''' Builds a context-menu group holding one menu whose single item clears the form through
    ''' MenuLimpiarForm. The created item is kept in WinMenuLimpiarForm on the form.
    ''' </summary>
    Friend Sub InitWXPContextMenu()
        Try
            Me.m_frmFichaEncargante.WXPcontextMenuGroup = New Gui.Forms.WinXPContextMenuGroup
            Dim oContMen As New Gui.Forms.WinXPContextMenu
            oContMen.ResourceKeyForText = "TextGeneral"
            Me.m_frmFichaEncargante.WinMenuLimpiarForm = oContMen.AddMenuItem("TextLimpiarFormulario", _
                                AddressOf MenuLimpiarForm)
            Me.m_frmFichaEncargante.WXPcontextMenuGroup.AddContextMenu(oContMen)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub MenuLimpiarForm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Set before LimpiarForm so that CargaComboTipos inside it loads the filtered
            ' organisation types of a new encargante.
            Me.m_bEsNuevoEncargante = True
            Me.LimpiarForm()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Gui Código"
    ''' <summary>
    ''' Event-handler signature that only delegates to VerExpedientesEncarganteMunicipio, which
    ''' holds the real logic.
    ''' </summary>
    Friend Sub MenuVerExpedientesEncarganteMunicipio(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.VerExpedientesEncarganteMunicipio()

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Looks up expedientes of the loaded encargante in the municipality of its first address,
    ''' asking the server for the first page of 25. No match shows a message. One match goes
    ''' straight to the form's LevantarElementosSeleccionados as if the user had picked it. Several
    ''' matches open a tabbed, paged results form whose selection goes to the same form method.
    ''' </summary>
    Private Sub VerExpedientesEncarganteMunicipio()
        Dim dtDatos As DataTable
        Dim frmResultados As FormResultados
        ' iTotal and oOrd are passed to the server call and then used as the grid's ordering
        ' column and direction.
        Dim iTotal As Integer = -1
        Dim iTotalRegistros As Integer
        Dim oOrd As Generic.ServiceComponents.Utilities.DataOrdering
        Dim alFilasSeleccionadas As ArrayList
        Dim oFiltr As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim sFiltroConsulta As String
        Try
            oFiltr = New ComponentesDeServidor.FiltrosPredefinidosServidor

            sFiltroConsulta = Me.DameFiltroConsulta()
            ' The arguments ask for EXPEDIENTES matching the filter, with page size 25 and page 1
            ' in the current language. iTotalRegistros is read afterwards as the total number of
            ' matches, which can be larger than the 25 rows returned.
            dtDatos = oFiltr.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iTotalRegistros, _
                                                                ComponentesDeServidor.Constantes.TiposEntidadesBuscables.EXPEDIENTES, _
                                                                sFiltroConsulta, 25, 1, _
                                                                Generic.Resources.ResourcesPool.ActualLanguage, _
                                                                iTotal, oOrd, 0, True, True)
            If iTotalRegistros > 0 Then
                ' With a single match no list is shown: the one row is wrapped in a one-element
                ' ArrayList, the same shape the results form would send.
                If iTotalRegistros = 1 Then
                    alFilasSeleccionadas = New ArrayList(1)
                    alFilasSeleccionadas.Add(dtDatos.Rows(0))
                    Me.m_frmFichaEncargante.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.EXPEDIENTES, _
                                                                alFilasSeleccionadas)
                Else
                    ' The results form is used only to browse: its select and search buttons are
                    ' hidden and single selection is enforced. RegisterCount gives the grid the
                    ' full total so it can page past the first 25 rows.
                    frmResultados = New FormResultados
                    frmResultados.oWinPaginationDataGrid.OrderingColumn = iTotal
                    frmResultados.oWinPaginationDataGrid.OrderingDirection = oOrd
                    frmResultados.Consulta = sFiltroConsulta
                    frmResultados.buttonSelect.Visible = False
                    frmResultados.buttonSearch.Visible = False
                    frmResultados.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.EXPEDIENTES
                    frmResultados.TabbedForm = True
                    frmResultados.MultipleSelection = False
                    frmResultados.oWinPaginationDataGrid.RegisterCount = iTotalRegistros
                    frmResultados.BasicColumns = frmResultados.DameColumnasBasicas(dtDatos, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.EXPEDIENTES)

                    'enganchamos eventos
                    AddHandler frmResultados.DataSelected, AddressOf Me.m_frmFichaEncargante.LevantarElementosSeleccionados
                    ' Paging, printing and ordering are handled by shared handlers in Utilidades,
                    ' which use the Consulta filter set above.
                    AddHandler frmResultados.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler frmResultados.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler frmResultados.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler frmResultados.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler frmResultados.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn

                    ' The data is bound before the columns are hidden and the basic-column view is
                    ' applied, because those steps work on the bound grid.
                    frmResultados.Bind(dtDatos)
                    frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    frmResultados.ResourceKeyForText = "TextBusquedaExp"
                    frmResultados.ShowBasicColumnsOnly()

                    'B)Muestra el formulario
                    Me.m_frmFichaEncargante.OnFormShow(frmResultados, True)
                    ' The page size matches the 25 rows requested from the server above.
                    frmResultados.RowsPerPage = 25
                End If
            Else
                ' No expedientes of this encargante in that municipality.
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNoExistenExpDeOrganismo"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            If Not oFiltr Is Nothing Then
                oFiltr = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the SQL condition used by VerExpedientesEncarganteMunicipio from the loaded
    ''' encargante's data. Both numbers go through the DBCache QueryLiteral formatter. With
    ''' municipio 15 and encargante 42 the result is "( Datos_Domicilios.id_Municipio= 15 )AND (
    ''' Documentos_Encargantes.id_Encargante= 42 )", each number written as FromNumber renders it.
    ''' If either table is missing or empty, Nothing is returned. m_dSetDatosEncargante must already
    ''' be loaded, or the first line throws and the error is logged.
    ''' </summary>
    Private Function DameFiltroConsulta() As String
        Dim iIdMunicipio As Integer
        Dim iIdEncargante As Integer
        Dim sFiltro As String
        Try

            If Not (Me.m_dSetDatosEncargante.Tables("Direcciones") Is Nothing) _
                            AndAlso (Me.m_dSetDatosEncargante.Tables("Direcciones").Rows.Count > 0) _
                            AndAlso Not (Me.m_dSetDatosEncargante.Tables("DatosBasicos") Is Nothing) _
                            AndAlso (Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows.Count > 0) Then
                ' Only the first address row is used, even when the encargante has several.
                iIdMunicipio = CInt(Me.m_dSetDatosEncargante.Tables("Direcciones").Rows(0)("id_municipio"))

                sFiltro = "( Datos_Domicilios.id_Municipio= "
                sFiltro &= Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdMunicipio))
                sFiltro &= " )"

                ' The encargante id comes from the first DatosBasicos row, not from
                ' m_iIdEncargante.
                iIdEncargante = CInt(Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows(0)("id_entidad"))
                sFiltro &= "AND ( Documentos_Encargantes.id_Encargante= "
                sFiltro &= Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdEncargante))
                sFiltro &= " )"

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return sFiltro
    End Function

    ''' <summary>
    ''' Resets the form for a new entry. It clears the text and check fields, returns to edit mode,
    ''' reloads the organisation types for the current value of m_bEsNuevoEncargante, reapplies all
    ''' defaults, and resets the member photo. It ends by setting m_bEsNuevoEncargante to True, so a
    ''' caller that needs False must set it again after the call, as DataSelected does.
    ''' </summary>
    Private Sub LimpiarForm()
        Try
            With Me.m_frmFichaEncargante
                .ucDatosPersona.WinCheckBoxArquitecto.Checked = False
                .ucDatosPersona.WinCheckBoxEmpleado.Checked = False
                ' The date is set to today and then unchecked. GuardarNuevoEncargante reads the
                ' value only when the picker is checked, so no birth date is sent unless the user
                ' ticks it.
                .ucDatosPersona.WinDateTimePickerNacimiento.Value = Date.Now
                .ucDatosPersona.WinDateTimePickerNacimiento.Checked = False
                .ucDatosPersona.WinRadioButtonHombre.Checked = False
                .ucDatosPersona.WinRadioButtonMujer.Checked = False
                .ucDatosPersona.WinTextBoxNIF.Text = ""
                .ucDatosPersona.WinTextBoxNombre.Text = ""
                .ucDatosPersona.WinTextBoxObservaciones.Text = ""
                .ucDatosPersona.WinTextBoxPApellido.Text = ""
                .ucDatosPersona.WinTextBoxSApellido.Text = ""
                .ucDatosOrganismo.WinTextBoxNIF.Text = ""
                .ucDatosOrganismo.WinTextBoxNombre.Text = ""
                .ucDatosOrganismo.WinTextBoxObservaciones.Text = ""
                .WinTextBoxCalle.Text = ""
                .WinTextBoxCodPostal.Text = ""
                .WinTextBoxMail.Text = ""
                .WinTextBoxNumero.Text = ""
                .WinTextBoxPiso.Text = ""
                .WinTextBoxPorcentaje.Text = ""
                .WinTextBoxTelefono.Text = ""
            End With

            Me.CambiarAModoEdicion()

            ' Must run after the caller has set m_bEsNuevoEncargante, because that flag chooses
            ' between the filtered list with the combo enabled and the full list with the combo
            ' disabled.
            Me.CargaComboTipos()
            Me.SeleccionarValoresPorDefectoEnComponentes()
            Me.SeleccionarValoresPorDefectoEnCombos()
            Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Items.Clear()
            ' The placeholder is shown at once, before any background load can finish.
            Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE)
            ' Setting the id to -1 makes MostrarFotoColegiado drop any photo still arriving for
            ' the previous member, because its id no longer matches.
            Me.m_iIdColegiado = -1
            ' Starts a background load for id -1. Its result, image or placeholder, is applied
            ' because the id still matches.
            Me.CargarFotoColegiado()

            Me.m_bEsNuevoEncargante = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub WinRadiosCheckedChanged()
        Try
            ' Shows the person panel when the person radio is checked and the organisation panel
            ' otherwise, so exactly one panel is visible.
            Me.m_frmFichaEncargante.ucDatosPersona.Visible = Me.m_frmFichaEncargante.WinRadioPersona.Checked
            Me.m_frmFichaEncargante.ucDatosOrganismo.Visible = Not (Me.m_frmFichaEncargante.WinRadioPersona.Checked)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub WinCheckBoxPorcentajeCheckedChanged()
        Try
            ' With the equitable share checked, the percentage box is disabled and has no edit
            ' mode. ComprobarCamposObligatorios then skips the 0 to 100 check, and
            ' GuardarNuevoEncargante sends 0 with the equitable flag set.
            If Me.m_frmFichaEncargante.WinCheckBoxPorcentajeEquitativo.Checked Then
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.Enabled = False
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.None
            Else
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.Enabled = True
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.NotMandatory
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Handles the representative check box. When it is checked, the encargantes already on this
    ''' document are loaded into comboEncargantesDocumento, showing Nombre with Id_Encargante as the
    ''' value. If the document has none, a message is shown and the box is unchecked again.
    ''' </summary>
    Friend Sub CheckBoxRepresentanteCheckedChanged()
        Dim dSetEncargantesDeDocumento As DataSet
        Dim oDocOrigen As Documento
        Try
            If Me.m_frmFichaEncargante.CheckBoxRepresentante.Checked Then
                oDocOrigen = New Documento
                ' The third argument is passed as True. The result must contain at least one
                ' table, because Tables(0) is read next.
                dSetEncargantesDeDocumento = oDocOrigen.DameEncargantesDeDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento, True)
                If dSetEncargantesDeDocumento.Tables(0).Rows.Count > 0 Then
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.DataSource = dSetEncargantesDeDocumento.Tables(0)
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.DisplayMember = "Nombre"
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.ValueMember = "Id_Encargante"
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.Enabled = True
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.Visible = True
                    ' The first encargante is preselected so that SelectedValue is not Nothing,
                    ' and the check in ComprobarCamposObligatorios passes unless the user clears
                    ' it.
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.SelectedValue = dSetEncargantesDeDocumento.Tables(0).Rows(0)("id_Encargante")
                    Me.m_frmFichaEncargante.comboEncargantesDocumento.Focus()
                    ' The municipality-expedientes label shares the space with this combo, so it
                    ' is hidden while the combo is shown and shown again in the Else branch.
                    Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Visible = False
                Else
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageAñadirRepresentanteSinEncargante"))
                    ' Unchecking keeps the form from saving a representative with nothing to
                    ' represent.
                    Me.m_frmFichaEncargante.CheckBoxRepresentante.Checked = False
                End If
            Else
                ' With the box unchecked the combo is disabled and hidden, and
                ' GuardarNuevoEncargante sends -1 as the represented encargante.
                Me.m_frmFichaEncargante.comboEncargantesDocumento.Enabled = False
                Me.m_frmFichaEncargante.comboEncargantesDocumento.CurrentEditionMode = Gui.EditionModes.None
                Me.m_frmFichaEncargante.comboEncargantesDocumento.Visible = False
                Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Visible = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocOrigen = Nothing
            dSetEncargantesDeDocumento = Nothing
        End Try
    End Sub

    Friend Sub WinTextBoxTelefono_KeyUp()
        Try
            ' The phone-type combo is editable only while a number is typed. Emptying the box sets
            ' its mode to None, and ComprobarCamposObligatorios then puts the default type back.
            ' The mode is assigned only when it differs, which avoids reassigning it on every key.
            If Me.m_frmFichaEncargante.WinTextBoxTelefono.Text = "" Then
                If Me.m_frmFichaEncargante.WinComboTipoTelefono.CurrentEditionMode <> Gui.EditionModes.None Then
                    Me.m_frmFichaEncargante.WinComboTipoTelefono.CurrentEditionMode = Gui.EditionModes.None
                End If
            Else
                If Me.m_frmFichaEncargante.WinComboTipoTelefono.CurrentEditionMode <> Gui.EditionModes.NotMandatory Then
                    Me.m_frmFichaEncargante.WinComboTipoTelefono.CurrentEditionMode = Gui.EditionModes.NotMandatory
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub WinTextBoxMail_KeyUp()
        Try
            ' Same rule for the mail box: the mail-type combo is editable only while an address is
            ' typed, and its mode is changed only when it differs.
            If Me.m_frmFichaEncargante.WinTextBoxMail.Text = "" Then
                If Me.m_frmFichaEncargante.WinComboTipoMail.CurrentEditionMode <> Gui.EditionModes.None Then
                    Me.m_frmFichaEncargante.WinComboTipoMail.CurrentEditionMode = Gui.EditionModes.None
                End If
            Else
                If Me.m_frmFichaEncargante.WinComboTipoMail.CurrentEditionMode <> Gui.EditionModes.NotMandatory Then
                    Me.m_frmFichaEncargante.WinComboTipoMail.CurrentEditionMode = Gui.EditionModes.NotMandatory
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' In TORNERA, leaving before any encargante was saved asks first, and answering No
    ''' keeps the form open.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Dim bSalir As Boolean
        Try
            bSalir = True
            ' m_iEncsIntroducidos is raised only by a successful save in WinButtonAceptar_Click,
            ' so zero means nothing has been saved yet.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso Me.m_iEncsIntroducidos = 0 Then
                If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageAniadirEncargantesAntesDeFinalizar"), MessageBoxButtons.YesNo) = DialogResult.No Then
                    Me.m_frmFichaEncargante.Refresh()
                    bSalir = False
                End If
            End If

            ' Repaints after the question box so the form does not keep its leftover image.
            Me.m_frmFichaEncargante.Refresh()
            If bSalir Then
                ' Closing order: the before-close action runs first, then the finalizing action,
                ' then the form is closed and disposed. Each delegate is cleared right after it
                ' runs so it cannot run twice.
                Me.m_frmFichaEncargante.Cursor = Cursors.WaitCursor
                'Realizamos la acción de cierre que corresponda
                If Not (Me.m_frmFichaEncargante.m_dlgBeforeCloseAction Is Nothing) Then
                    ' The delegate is run and then cleared, which keeps a repeated close from
                    ' running it again.
                    Me.m_frmFichaEncargante.m_dlgBeforeCloseAction()
                    Me.m_frmFichaEncargante.m_dlgBeforeCloseAction = Nothing
                End If
                Me.m_frmFichaEncargante.Refresh()

                'Realizamos la acción de finalización de formularios que corresponda
                If Not Me.m_frmFichaEncargante.m_dlgFinalizingAction Is Nothing Then
                    ' The finalizing action runs after the before-close action. Its presence also
                    ' decides the Cancel button caption set in WinButtonAceptar_Click.
                    Me.m_frmFichaEncargante.m_dlgFinalizingAction()
                    Me.m_frmFichaEncargante.m_dlgFinalizingAction = Nothing
                End If
                Me.m_frmFichaEncargante.Cursor = Cursors.Default

                'Close & Dispose
                Me.m_frmFichaEncargante.Close()
                Me.m_frmFichaEncargante.Refresh()
                ' After Dispose the form must not be used. This is the last statement that touches
                ' it.
                Me.m_frmFichaEncargante.Dispose()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub CerrarForm()
        Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Accept. Three checks run in order and stop at the first failure: mandatory fields, a
    ''' duplicate NIF, then phone and mail format. Only then is the encargante saved. A result of -1
    ''' means nothing was saved, so the counter and form stay as they are. After a save, the counter
    ''' grows, the Cancel button is relabelled, any public-works notice is shown, and the form is
    ''' cleared for the next encargante.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Dim iIdEncargante As Integer
        Dim oExp As Expediente
        Dim bEsObraOficial As Boolean
        Try
            ' AndAlso keeps the NIF check from running on incomplete data. That check can show its
            ' own messages and switch the delegated-entity combo to editing, so its position
            ' matters.
            If Me.ComprobarCamposObligatorios() AndAlso _
                        Not Me.bCompruebaNuevoEncarganteExisteNif() AndAlso _
                            Me.bCompruebaTelefonoYMail() Then
                iIdEncargante = Me.GuardarNuevoEncargante()

                If iIdEncargante <> -1 Then
                    ' Read by WinButtonCancelar_Click, where a count above zero lets the form
                    ' close without asking.
                    Me.m_iEncsIntroducidos += 1S
                    ' When a finalizing action is still pending, Cancel is labelled Continue,
                    ' otherwise Finish. Either way it now closes the form through
                    ' WinButtonCancelar_Click.
                    If Not Me.m_frmFichaEncargante.m_dlgFinalizingAction Is Nothing Then
                        Me.m_frmFichaEncargante.WinButtonCancelar.Text = Generic.Resources.ResourcesPool.GetString("TextContinuar")
                    Else
                        Me.m_frmFichaEncargante.WinButtonCancelar.Text = Generic.Resources.ResourcesPool.GetString("TextFinalizar")
                    End If

                    ' Every condition short-circuits, so a typed-in encargante with no loaded
                    ' DataSet, a missing table or an empty table all give False. Only a first row
                    ' whose ComprobarObraOficial value converts to True shows the notice.
                    bEsObraOficial = Me.m_dSetDatosEncargante IsNot Nothing _
                                        AndAlso Me.m_dSetDatosEncargante.Tables("ComprobarObraOficial") IsNot Nothing _
                                        AndAlso Me.m_dSetDatosEncargante.Tables("ComprobarObraOficial").Rows.Count > 0 _
                                        AndAlso CType(Me.m_dSetDatosEncargante.Tables("ComprobarObraOficial").Rows(0)("ComprobarObraOficial"), Boolean)
                    If bEsObraOficial Then
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageControlNifObraOficial"))
                    End If

                    ' The flag is set first, so that LimpiarForm loads the types for a new encargante.
                    Me.m_bEsNuevoEncargante = True
                    Me.LimpiarForm()
                    ' Focus moves to Cancel, which now reads Continue or Finish, so the user can
                    ' leave right after saving.
                    Me.m_frmFichaEncargante.WinButtonCancelar.Focus()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oExp = Nothing
        End Try
    End Sub

    Friend Sub ucdatospersona_FotoClick()
        Try
            ' Shows the current picture box image, cast to Bitmap, in a modal FormFoto with the
            ' shared style. The image may be the member's photo or the placeholder.
            Dim fFotografia As New FormFoto(CType(Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Image, Bitmap), 224, 296, False)
            fFotografia.ApplyStyle(Constantes.oEstilo)
            fFotografia.ShowDialog()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Llamadas a función de multiidioma en solapas"
    Friend Sub EstablecerTituloSolapa()
        Try
            ' The resource text and the expediente code are joined with no separator, so any
            ' spacing must come from the resource text.
            Me.TituloSolapa = Generic.Resources.ResourcesPool.GetString("TextAltaEncargante") & _
                              Me.m_sCodigoExpediente
            Me.m_frmFichaEncargante.Text = Me.TituloSolapa
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Funciones de datos"
    ''' <summary>
    ''' Loads an encargante chosen by either search path. Only the first row is used, since both
    ''' results forms use single selection. The row's ids are kept, the previous DataSet is
    ''' disposed, and the full record is fetched for this expediente and document. The controls are
    ''' then filled and the results form is closed. If the encargante already has a percentage on
    ''' this document, Accept is disabled and a message is shown.
    ''' </summary>
    Private Sub DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                ByVal DataRowsCollection As ArrayList)
        Dim drFila As DataRow
        Dim oEnc As ComponentesDeServidor.Entidades.Encargante
        Try
            ' The collection must hold at least one DataRow. An empty collection throws here and
            ' the error is logged.
            drFila = CType(DataRowsCollection(0), DataRow)

            ' Id_Encargante and TipoOrganismo must be present in the search result row. They feed
            ' GetEncargante and the person or organisation decision.
            Me.m_iIdEncargante = CInt(drFila("Id_Encargante"))
            Me.m_iTipoOrganismo = CInt(drFila("TipoOrganismo"))

            If Not (Me.m_dSetDatosEncargante Is Nothing) Then
                ' The previous record is disposed and set to Nothing first, so a failed fetch
                ' cannot leave the old record in place.
                Me.m_dSetDatosEncargante.Dispose()
                Me.m_dSetDatosEncargante = Nothing
            End If
            oEnc = New ComponentesDeServidor.Entidades.Encargante
            Me.m_dSetDatosEncargante = oEnc.GetEncargante(Me.m_iIdEncargante, Me.m_iTipoOrganismo, Me.m_iIdExpediente, Me.m_iIdDocumento)
            ' The False is set before LimpiarForm so that CargaComboTipos loads the full list.
            ' LimpiarForm sets m_bEsNuevoEncargante back to True at its end, so the False is
            ' set again after this call.
            Me.m_bEsNuevoEncargante = False
            Me.LimpiarForm()
            Me.m_bEsNuevoEncargante = False
            ' The controls are filled only after LimpiarForm has cleared everything, so fields the
            ' new record lacks stay empty rather than keeping the previous values.
            Me.CargarDatosEncarganteEnControles()
            ' The results dialog is closed only after loading, so an error while loading leaves it
            ' open.
            Me.CerrarFormularioDeResultadosDeBusqueda()
            ' A row in DatosPorcentaje means the encargante is already linked to this document, so
            ' Accept is disabled. Otherwise Accept is enabled again, undoing the lock from an
            ' earlier selection.
            If Me.m_dSetDatosEncargante.Tables("DatosPorcentaje").Rows.Count > 0 Then
                Me.m_frmFichaEncargante.WinButtonAceptar.Enabled = False
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextEncarganteYaExisteParaDocumento"))
            Else
                Me.m_frmFichaEncargante.WinButtonAceptar.Enabled = True
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CType(iEntidad, String), _
                                                                     DataRowsCollection.ToString)
            Throw New Generic.Log.LogSavedException
        Finally
            oEnc = Nothing
        End Try
    End Sub
#End Region

#Region "Panel de Busqueda"
    ''' <summary>
    ''' A new manager is created for each search. Because the field is WithEvents, assigning it
    ''' detaches the handlers from the previous manager.
    ''' </summary>
    ''' <summary>
    ''' The simple search's results: a single one is taken as chosen; several are shown in the results
    ''' form, and the rows chosen there come back through m_frmResultadosBusqueda_DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencillaEncargantes_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        Dim DataRowsCollection As System.Collections.ArrayList
        Try
            ' A count of zero shows a message. A single result is wrapped in a one-row collection
            ' and sent through oGestorBusquedaAvanzada_DataSelected, the same route an
            ' advanced-search selection takes.
            If iCuentaResultados = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextBusquedaSinResultados"))
            ElseIf iCuentaResultados = 1 Then
                DataRowsCollection = New System.Collections.ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                oGestorBusquedaAvanzada_DataSelected(Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.EntidadABuscar, DataRowsCollection)
            Else
                ' The new dialog goes into the WithEvents field so that its DataSelected reaches
                ' m_frmResultadosBusqueda_DataSelected. It is shown modally, and a selection
                ' inside it closes it through CerrarFormularioDeResultadosDeBusqueda before
                ' ShowDialog returns.
                m_frmResultadosBusqueda = New FormResultados
                m_frmResultadosBusqueda.EntidadABuscar = Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.EntidadABuscar
                ' Ordering, total count and query are copied from the panel so the dialog can
                ' fetch further pages in the same order.
                m_frmResultadosBusqueda.OrderingColumn = iOrderingColumn
                m_frmResultadosBusqueda.OrderingDirection = iOrderingDirection
                m_frmResultadosBusqueda.RegisterCount = iCuentaResultados
                m_frmResultadosBusqueda.Consulta = Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.Consulta
                m_frmResultadosBusqueda.MultipleSelection = False
                m_frmResultadosBusqueda.BasicColumns = dColumnasBasicas
                m_frmResultadosBusqueda.Bind(dTablaResultados)
                m_frmResultadosBusqueda.ShowBasicColumnsOnly()
                ' Gives the dialog the same tool-window look as the advanced-search results.
                EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
                m_frmResultadosBusqueda.ShowDialog()
            End If
        Catch eLogSaved As Generic.Log.LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            ' The result count and filter are logged as context for the failure.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, iCuentaResultados, sFiltro)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub m_frmResultadosBusqueda_DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles m_frmResultadosBusqueda.DataSelected
        ' Forwards to the handler shared with the advanced search, so both result sources end in
        ' DataSelected.
        oGestorBusquedaAvanzada_DataSelected(iEntidad, DataRowsCollection)
    End Sub

    Friend Sub PanelBusquedaSencillaEncargantes_MostrarBusquedaAvanzada(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        Try
            ' A new manager is built for every request, with the form as owner, the entity as
            ' Integer and the connected user. The results come back through its FormShow and
            ' DataSelected events.
            Me.oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(Me.m_frmFichaEncargante, CInt(iEntidad), EstadoDeUsuario.UsuarioConectado)
            Me.oGestorBusquedaAvanzada.MostrarFiltros()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CType(iEntidad, String))
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Gestor De Busqueda"
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow
        Try
            ' The results form is kept in the WithEvents field so that
            ' CerrarFormularioDeResultadosDeBusqueda can close it after a selection. A form that
            ' is not a FormResultados fails this cast, and the error is logged.
            Me.m_frmResultadosBusqueda = CType(form, FormResultados)
            Me.EstablecerAspectoFormularioResultados(Me.m_frmResultadosBusqueda)
            ' Shown modally with the same look as the simple-search results.
            Me.m_frmResultadosBusqueda.ShowDialog()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                ByVal DataRowsCollection As ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        Try
            ' All selections, from either search, go through DataSelected.
            Me.DataSelected(iEntidadBuscable, DataRowsCollection)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Formulario resultados burqueda"

    Private Sub CerrarFormularioDeResultadosDeBusqueda()
        Try

            ' Does nothing when no dialog is open. Otherwise the dialog is hidden, closed and
            ' disposed, the field is cleared, and the simple-search text is wiped so the next
            ' search starts empty.
            If Not (Me.m_frmResultadosBusqueda Is Nothing) Then
                Me.m_frmResultadosBusqueda.Hide()
                Me.m_frmResultadosBusqueda.Close()
                Me.m_frmResultadosBusqueda.Dispose()
                Me.m_frmResultadosBusqueda = Nothing
                Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.LimpiarTextoBusqueda()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)
        Try

            ' Resizable tool window, centred on screen, without minimise or maximise buttons.
            ' CerrarPulsandoEscape lets Esc close it.
            frmResultados.FormBorderStyle = FormBorderStyle.SizableToolWindow
            frmResultados.StartPosition = FormStartPosition.CenterScreen
            frmResultados.MaximizeBox = False
            frmResultados.MinimizeBox = False
            frmResultados.CerrarPulsandoEscape = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Manejadores de Eventos Genericos"
    Public Sub CerrarPulsandoEscapeKeyDown(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim frm As FormResultados
        Try

            ' Only Escape closes the sender. The sender is converted to FormResultados at run
            ' time, so any other sender type throws, and the error is logged with the sender and
            ' key.
            If e.KeyCode = Keys.Escape Then
                frm = sender
                frm.Hide()
                frm.Close()
                frm.Dispose()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, CStr(e.KeyCode))
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
#End Region

#Region "Carga de datos Encargante"
    ''' <summary>
    ''' Fills the controls from m_dSetDatosEncargante and does nothing while no encargante is
    ''' loaded, which is the case when ChangeLanguage first calls it. The kind, person or
    ''' organisation, follows m_iTipoOrganismo, and both kind radios are then disabled so a loaded
    ''' encargante cannot change kind. Each section is filled only when its table is present.
    ''' </summary>
    Private Sub CargarDatosEncarganteEnControles()
        Try

            'Persona o Organismo
            If Me.m_dSetDatosEncargante IsNot Nothing Then
                If Me.m_dSetDatosEncargante.Tables("DatosBasicos") IsNot Nothing Then
                    If Me.m_iTipoOrganismo = -1 Then
                        'Es Persona
                        Me.m_frmFichaEncargante.WinRadioPersona.Checked = True
                        Me.m_frmFichaEncargante.WinRadioOrganismo.Enabled = False
                        Me.CargaDatosPersonaEnControles()
                    Else
                        'Es Organismo
                        Me.m_frmFichaEncargante.WinRadioOrganismo.Checked = True
                        Me.m_frmFichaEncargante.WinRadioPersona.Enabled = False
                        Me.CargaDatosOrganismoEnControles()
                    End If
                    ' Both radios end disabled whichever branch ran. The per-branch lines disable
                    ' only the opposite one.
                    Me.m_frmFichaEncargante.WinRadioPersona.Enabled = False
                    Me.m_frmFichaEncargante.WinRadioOrganismo.Enabled = False
                    ' The encargante type is chosen in the tree after the person or organisation
                    ' data, from the same DatosBasicos row.
                    Me.CargaDatosTipoEncarganteEnControles()
                End If

                If Me.m_dSetDatosEncargante.Tables("DatosPorcentaje") IsNot Nothing Then
                    'Porcentaje
                    Me.CargaPorcentajeEnControles()
                End If

                If Me.m_dSetDatosEncargante.Tables("DatosDireccion") IsNot Nothing Then
                    'Dirección
                    Me.CargaDireccionEnControles()
                End If

                If Me.m_dSetDatosEncargante.Tables("DatosTelefono") IsNot Nothing Then
                    'Telefono
                    Me.CargaTelefonoEnControles()
                End If

                If Me.m_dSetDatosEncargante.Tables("DatosEmail") IsNot Nothing Then
                    'Mail
                    Me.CargaMailEnControles()
                End If

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' Outside TORNERA, the first cell of Expedientes_En_Concello is read as a
                    ' count of other expedientes of this encargante in the municipality. With 3,
                    ' the label shows the resource text, a space, and "3". The table must have a
                    ' row when it is present.
                    If Me.m_dSetDatosEncargante.Tables("Expedientes_En_Concello") IsNot Nothing AndAlso _
                            Me.m_dSetDatosEncargante.Tables("Expedientes_En_Concello").Rows(0)(0) > 0 Then
                        Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Text = Generic.Resources.ResourcesPool.GetString("TextOtrosExpedientesEncarganteMunicipio") & " " & _
                                CType(Me.m_dSetDatosEncargante.Tables("Expedientes_En_Concello").Rows(0)(0), String)
                        Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Visible = True
                    Else
                        ' A zero count, or a missing table, hides the label and blanks its text.
                        Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Text = Generic.Resources.ResourcesPool.GetString("TextVacio")
                        Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Visible = False

                    End If
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first DatosBasicos row into the person panel. Each text field is set from its
    ''' column, or cleared when there is no row or the value is DBNull. The birth date is checked
    ''' only when present. Architects with a current member id also start a photo load. Architects
    ''' are shown read-only; other people stay editable with the type check boxes disabled.
    ''' </summary>
    Private Sub CargaDatosPersonaEnControles()
        Dim bBasicosConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Datos Personales
            If Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows(0)
                bBasicosConRows = True
            Else
                bBasicosConRows = False
            End If

            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Nif")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNIF.Text = CStr(drDatos("Nif"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNIF.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Observaciones")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxObservaciones.Text = CStr(drDatos("Observaciones"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxObservaciones.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Nombre")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNombre.Text = CStr(drDatos("Nombre"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNombre.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Apellido1")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxPApellido.Text = CStr(drDatos("Apellido1"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxPApellido.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Apellido2")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxSApellido.Text = CStr(drDatos("Apellido2"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxSApellido.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Fecha_Nacimiento")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinDateTimePickerNacimiento.Checked = True
                Me.m_frmFichaEncargante.ucDatosPersona.WinDateTimePickerNacimiento.Value = CDate(drDatos("Fecha_Nacimiento"))
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinDateTimePickerNacimiento.Checked = False
            End If

            ' Both sex radios are cleared first, so a value other than "H" or "M" leaves neither
            ' selected.
            Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonHombre.Checked = False
            Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonMujer.Checked = False
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Sexo")) Then
                If drDatos("Sexo") = "H" Then
                    Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonHombre.Checked = True
                    Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonMujer.Checked = False
                End If
                If drDatos("Sexo") = "M" Then
                    Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonHombre.Checked = False
                    Me.m_frmFichaEncargante.ucDatosPersona.WinRadioButtonMujer.Checked = True
                End If
            End If

            ' The flag columns go through CBool, so they are expected to hold a value whenever a
            ' row exists.
            If bBasicosConRows AndAlso CBool(drDatos("EsEncargante")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEncargante.Checked = True
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEncargante.Checked = False
            End If

            If bBasicosConRows AndAlso CBool(drDatos("EsEmpleado")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEmpleado.Checked = True
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEmpleado.Checked = False
            End If

            If bBasicosConRows AndAlso CBool(drDatos("EsArquitecto")) Then
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxArquitecto.Checked = True

                If bBasicosConRows AndAlso Not IsDBNull(drDatos("id_colegiado_actual")) Then
                    ' The member id is stored before the load starts so that MostrarFotoColegiado
                    ' accepts the photo when it arrives.
                    Me.m_iIdColegiado = CInt(drDatos("id_colegiado_actual"))
                    Me.CargarFotoColegiado()
                    ' The hand cursor marks the picture as clickable. HiloCargarFotoColegiado sets
                    ' the default cursor instead when there is no photo.
                    Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Cursor = Cursors.Hand
                Else
                    Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Cursor = Cursors.Default
                End If
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxArquitecto.Checked = False
            End If

            'Ajustamos modo de visualización
            If Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxArquitecto.Checked Then
                ' Data of architects is shown read-only, both the person panel and the address,
                ' phone and mail group.
                Me.m_frmFichaEncargante.ucDatosPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.View)
            Else
                Me.m_frmFichaEncargante.ucDatosPersona.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ' For non-architects the panel is editable, but the three type check boxes stay
                ' locked, so these flags come only from the loaded record.
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxArquitecto.Enabled = False
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEncargante.Enabled = False
                Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEmpleado.Enabled = False
                Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.Edit)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first DatosBasicos row into the organisation panel: NIF, notes, name and
    ''' organisation type. It then loads the delegated entities and decides between view and edit
    ''' mode.
    ''' </summary>
    Private Sub CargaDatosOrganismoEnControles()
        Dim bBasicosConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Organismo
            If Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows(0)
                bBasicosConRows = True
            Else
                bBasicosConRows = False
            End If

            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Nif")) Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNIF.Text = CStr(drDatos("Nif"))
            Else
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNIF.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Observaciones")) Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxObservaciones.Text = CStr(drDatos("Observaciones"))
            Else
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxObservaciones.Text = ""
            End If
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Nombre")) Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNombre.Text = CStr(drDatos("Nombre"))
            Else
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNombre.Text = ""
            End If

            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Id_Tipo_Organismo")) Then
                ' The organisation-type combo is selected by Id_Tipo_Organismo. For a loaded
                ' encargante CargaComboTipos has loaded the full, unfiltered list, so any stored
                ' type can be found.
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.SelectedValue = drDatos("Id_Tipo_Organismo")
            End If

            ' The delegated-entity combo is filled and then set to no edit mode. That keeps
            ' ComprobarCamposObligatorios from demanding a delegated entity for an existing
            ' organisation, and keeps the NIF check's second-pass condition off.
            Me.CargaEntidadesDelegadasEnControles()
            Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.None

            ' When Id_Tipo_Entidad is present, the organisation type decides the mode:
            ' architecture companies are shown read-only with their address group, and other
            ' organisations stay editable.
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("Id_Tipo_Entidad")) Then
                'Ajustamos modo de visualización
                If drDatos("Id_Tipo_Organismo") = ComponentesDeServidor.Constantes.TiposOrganismos.SociedadesDeArquitectura Then
                    Me.m_frmFichaEncargante.ucDatosOrganismo.ChangeDisplayMode(Gui.DisplayModes.View)
                    Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.View)
                Else
                    Me.m_frmFichaEncargante.ucDatosOrganismo.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.Edit)
                End If
                ' Re-hides the delegated-NIF controls in TORNERA, because changing the display
                ' mode above may have shown them again.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    Me.m_frmFichaEncargante.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                    Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Visible = False
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Selects the encargante-type tree node from id_tipo in the first DatosBasicos row. With no
    ''' row or a null id, the tree keeps its current selection.
    ''' </summary>
    Private Sub CargaDatosTipoEncarganteEnControles()
        Dim bBasicosConRows As Boolean
        Dim drDatos As DataRow
        Dim iTipoEncargante As Integer
        Try
            If Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosBasicos").Rows(0)
                bBasicosConRows = True
            Else
                bBasicosConRows = False
            End If

            ' id_tipo is a child type id, which SeleccionarNodoTipo matches against the
            ' second-level nodes.
            If bBasicosConRows AndAlso Not IsDBNull(drDatos("id_tipo")) Then
                iTipoEncargante = CInt(drDatos("id_tipo"))

                'Seleccionamos el nodo de los tipos de encargante
                Me.SeleccionarNodoTipo(iTipoEncargante)

            Else
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the stored percentage of the first DatosPorcentaje row, or an empty box when there is
    ''' no row or the value is null.
    ''' </summary>
    Private Sub CargaPorcentajeEnControles()
        Dim bPorcentajeConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Porcentaje
            If Me.m_dSetDatosEncargante.Tables("DatosPorcentaje").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosPorcentaje").Rows(0)
                bPorcentajeConRows = True
            Else
                bPorcentajeConRows = False
            End If

            If bPorcentajeConRows AndAlso Not IsDBNull(drDatos("Porcentaje")) Then
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.Text = CStr(drDatos("Porcentaje"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxPorcentaje.Text = ""
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first address row into the controls and keeps its Id_domicilio in m_iIdDomicilio,
    ''' using 0 when there is none. Country, region, province and municipality are set in that
    ''' order, top to bottom of the hierarchy, and each only when present, so a null value leaves
    ''' that combo as it was.
    ''' </summary>
    Private Sub CargaDireccionEnControles()
        Dim bDireccionConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Dirección
            If Me.m_dSetDatosEncargante.Tables("DatosDireccion").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosDireccion").Rows(0)
                bDireccionConRows = True
            Else
                bDireccionConRows = False
            End If

            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Id_domicilio")) Then
                ' 0 marks a missing address id, and GuardarNuevoEncargante sends it as is.
                Me.m_iIdDomicilio = CInt(drDatos("Id_domicilio"))
            Else
                Me.m_iIdDomicilio = 0
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Calle")) Then
                Me.m_frmFichaEncargante.WinTextBoxCalle.Text = CStr(drDatos("Calle"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxCalle.Text = ""
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Numero")) Then
                Me.m_frmFichaEncargante.WinTextBoxNumero.Text = CStr(drDatos("Numero"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxNumero.Text = ""
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Piso")) Then
                Me.m_frmFichaEncargante.WinTextBoxPiso.Text = CStr(drDatos("Piso"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxPiso.Text = ""
            End If

            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Pais")) Then
                ' Combo values are assigned from the DataRow objects as they are, so their types
                ' must match the combos' value members.
                Me.m_frmFichaEncargante.WinComboPais.SelectedValue = drDatos("Pais")
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Region")) Then
                Me.m_frmFichaEncargante.WinComboRegion.SelectedValue = drDatos("Region")
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Provincia")) Then
                Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue = drDatos("Provincia")
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("Municipio")) Then
                Me.m_frmFichaEncargante.WinComboMunicipio.SelectedValue = drDatos("Municipio")
            End If

            If bDireccionConRows AndAlso Not IsDBNull(drDatos("CP")) Then
                Me.m_frmFichaEncargante.WinTextBoxCodPostal.Text = CStr(drDatos("CP"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxCodPostal.Text = ""
            End If
            If bDireccionConRows AndAlso Not IsDBNull(drDatos("TipoDomicilio")) Then
                Me.m_frmFichaEncargante.WinComboTipoDomicilio.SelectedValue = drDatos("TipoDomicilio")
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first phone row into the controls and keeps its id in m_iIdTelefono, or 0 when
    ''' there is none. The phone type is selected only when present.
    ''' </summary>
    Private Sub CargaTelefonoEnControles()
        Dim bTelefonoConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Teléfono
            If Me.m_dSetDatosEncargante.Tables("DatosTelefono").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosTelefono").Rows(0)
                bTelefonoConRows = True
            Else
                bTelefonoConRows = False
            End If

            If bTelefonoConRows AndAlso Not IsDBNull(drDatos("Id_telefono")) Then
                Me.m_iIdTelefono = CInt(drDatos("Id_telefono"))
            Else
                Me.m_iIdTelefono = 0
            End If
            If bTelefonoConRows AndAlso Not IsDBNull(drDatos("Telefono")) Then
                Me.m_frmFichaEncargante.WinTextBoxTelefono.Text = CStr(drDatos("Telefono"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxTelefono.Text = ""
            End If
            If bTelefonoConRows AndAlso Not IsDBNull(drDatos("Id_Tipo_Telefono")) Then
                Me.m_frmFichaEncargante.WinComboTipoTelefono.SelectedValue = drDatos("Id_Tipo_Telefono")
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first mail row into the controls and keeps its id in m_iIdMail, or 0 when there
    ''' is none. The mail type is selected only when present.
    ''' </summary>
    Private Sub CargaMailEnControles()
        Dim bMailConRows As Boolean
        Dim drDatos As DataRow
        Try
            'Mail
            If Me.m_dSetDatosEncargante.Tables("DatosEmail").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("DatosEmail").Rows(0)
                bMailConRows = True
            Else
                bMailConRows = False
            End If

            If bMailConRows AndAlso Not IsDBNull(drDatos("Id_mail")) Then
                Me.m_iIdMail = CInt(drDatos("Id_mail"))
            Else
                Me.m_iIdMail = 0
            End If
            If bMailConRows AndAlso Not IsDBNull(drDatos("Mail")) Then
                Me.m_frmFichaEncargante.WinTextBoxMail.Text = CStr(drDatos("Mail"))
            Else
                Me.m_frmFichaEncargante.WinTextBoxMail.Text = ""
            End If
            If bMailConRows AndAlso Not IsDBNull(drDatos("Id_Tipo_Mail")) Then
                Me.m_frmFichaEncargante.WinComboTipoMail.SelectedValue = drDatos("Id_Tipo_Mail")
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds EntidadesDelegadas to the delegated-entity combo when it has rows, then selects
    ''' Id_entidad_Padre from the first EntidadPadre row. Both tables are read without a presence
    ''' check, so they must exist in the loaded DataSet.
    ''' </summary>
    Private Sub CargaEntidadesDelegadasEnControles()
        Dim bConRows As Boolean
        Dim drDatos As DataRow
        Try
            If Me.m_dSetDatosEncargante.Tables("EntidadesDelegadas").Rows.Count > 0 Then
                bConRows = True
            Else
                bConRows = False
            End If

            If bConRows Then
                Me.CargaComboEntidadesDelegadas(Me.m_dSetDatosEncargante.Tables("EntidadesDelegadas"))
            End If

            If Me.m_dSetDatosEncargante.Tables("EntidadPadre").Rows.Count > 0 Then
                drDatos = Me.m_dSetDatosEncargante.Tables("EntidadPadre").Rows(0)
                bConRows = True
            Else
                bConRows = False
            End If
            If bConRows Then
                ' The parent entity is selected by value, so it shows only if it is among the
                ' bound delegated entities.
                Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.SelectedValue = drDatos("Id_entidad_Padre")
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Carga de Combos"
    ''' <summary>
    ''' Reloads every language-dependent lookup. It fills the countries, which cascade to regions,
    ''' provinces and municipalities, then the organisation types, then the tree of encargante types
    ''' built from XML, and then the domicile, phone and mail type combos. Any existing selections
    ''' are lost, which is why ChangeLanguage reapplies the defaults afterwards.
    ''' </summary>
    Private Sub CargarCombos()
        Dim oDB As CacheBDCliente
        Try
            '------------<Tipos>-------------------------
            Me.m_dSetTipos = New DataSet
            oDB = New CacheBDCliente
            Me.CargaComboPaises()
            Me.CargaComboTipos()

            ' The tree needs TiposEncargantes in m_dSetTipos before sXMLTiposEncargantes can turn
            ' it into XML. It is rendered after its settings are assigned.
            Me.CargarDataSetTiposEncargantes()
            Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.ShowXMLRootNode = False
            Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.XMLHierarchyText = Me.sXMLTiposEncargantes()
            ' Id is the attribute sXMLTiposEncargantes writes on each child element, holding the
            ' child's id_tipo.
            Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.XMLValueAttribute = "Id"
            Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.RenderTree(False)

            'Tipo de Domicilio
            oDB.DameTablaAgrupadaEnIdioma(Me.m_dSetTipos, _
                                          "TIPOS_Domicilios", _
                                          "ID_TIPO_DOMICILIO", _
                                          Generic.Resources.ResourcesPool.ActualLanguage, _
                                          ComponentesDeServidor.Constantes.AgrupadoresTipos.Encargante)

            Me.m_frmFichaEncargante.WinComboTipoDomicilio.DataSource = Me.m_dSetTipos.Tables("TIPOS_Domicilios")
            Me.m_frmFichaEncargante.WinComboTipoDomicilio.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.WinComboTipoDomicilio.ValueMember = "Tipos_Domicilios.Id_Tipo_Domicilio"

            'Tipo de Telefono
            oDB.DameTablaEnIdioma(Me.m_dSetTipos, _
                                          "TIPOS_Telefonos", _
                                          "Id_Tipo_Telefono", _
                                          Generic.Resources.ResourcesPool.ActualLanguage)

            Me.m_frmFichaEncargante.WinComboTipoTelefono.DataSource = Me.m_dSetTipos.Tables("TIPOS_Telefonos")
            Me.m_frmFichaEncargante.WinComboTipoTelefono.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.WinComboTipoTelefono.ValueMember = "tipos_telefonos.Id_Tipo_Telefono"

            'Tipo de mail
            oDB.DameTablaEnIdioma(Me.m_dSetTipos, _
                                          "TIPOS_Mail", _
                                          "Id_Tipo_Mail", _
                                          Generic.Resources.ResourcesPool.ActualLanguage)

            Me.m_frmFichaEncargante.WinComboTipoMail.DataSource = Me.m_dSetTipos.Tables("TIPOS_Mail")
            Me.m_frmFichaEncargante.WinComboTipoMail.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.WinComboTipoMail.ValueMember = "tipos_mail.Id_Tipo_Mail"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDB = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads the organisation-type combo. For a new encargante, four organisation types are
    ''' excluded by a NOT IN filter and the combo is enabled. For a loaded one the full list is used
    ''' and the combo is disabled, so its stored type can be shown but not changed.
    ''' </summary>
    Private Sub CargaComboTipos()
        Dim oDBCache As CacheBDCliente
        Dim strWhereTipoOrganismo As String
        Try
            oDBCache = New CacheBDCliente

            If Me.m_bEsNuevoEncargante Then
                ' The filter reads like "TIPOS_Organismos.Id_Tipo_Organismo not IN (a, b, c, d)",
                ' where a to d are the numeric values of the four constants in that order.
                strWhereTipoOrganismo = "TIPOS_Organismos.Id_Tipo_Organismo not IN (" & _
                        CStr(ComponentesDeServidor.Constantes.TiposOrganismos.ORGANISMO_PÚBLICO) & _
                        ", " & CStr(ComponentesDeServidor.Constantes.TiposOrganismos.JUNTA_GOBIERNO_COLEGIO) & _
                        ", " & CStr(ComponentesDeServidor.Constantes.TiposOrganismos.CONSEJERIA_SOLDEREL) & _
                        ", " & CStr(ComponentesDeServidor.Constantes.TiposOrganismos.DSNGP_DIPUTACION_SEVILLA) & ")"
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.Enabled = True
            Else
                strWhereTipoOrganismo = ""
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.Enabled = False
            End If

            'Tipo de Organismo
            If Not (Me.m_dSetTipos.Tables("TIPOS_Organismos") Is Nothing) Then
                Me.m_dSetTipos.Tables.Remove("TIPOS_Organismos")
            End If
            oDBCache.DameTablaEnIdioma(Me.m_dSetTipos, _
                                        "TIPOS_Organismos", _
                                        "Id_Tipo_Organismo", _
                                        Generic.Resources.ResourcesPool.ActualLanguage, _
                                        strWhereTipoOrganismo)
            Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.DataSource = Me.m_dSetTipos.Tables("TIPOS_Organismos")
            Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.ValueMember = "TIPOS_Organismos.Id_Tipo_Organismo"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDBCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the municipality combo with the children of a province. The full municipality table is
    ''' fetched once per m_dSetTipos and then filtered in memory. A parent of 0 or less, the default
    ''' -1, only clears the selection and keeps the previous list bound.
    ''' </summary>
    Private Sub CargaComboMunicipios(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim dsTmp As DataSet
        Dim drArrTmp As DataRow()
        Dim oDBCache As CacheBDCliente
        Try
            oDBCache = New CacheBDCliente
            If Me.m_dSetTipos.Tables("TIPOS_Municipios") Is Nothing Then
                oDBCache.DameTablaSelect(Me.m_dSetTipos, _
                                                "TIPOS_Municipios", _
                                                Consultas.sQuerySelectAreasGeograficas( _
                                                Generic.Resources.ResourcesPool.ActualLanguage, _
                                                ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Municipio))
            End If

            ' 0 arrives when the province combo has no selection, because CInt(Nothing) gives 0.
            If iIdAreaGeograficaPadre <= 0 Then
                Me.m_frmFichaEncargante.WinComboMunicipio.SelectedValue = -1
            Else
                ' The parent id goes through QueryLiteral into a DataTable.Select expression, and
                ' the rows come back sorted by Nombre.
                drArrTmp = Me.m_dSetTipos.Tables("TIPOS_Municipios").Select("ID_Padre_area = " & _
                                      Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdAreaGeograficaPadre)), _
                                      "Nombre ASC")

                dsTmp = New DataSet
                ' Merge copies the selected rows with their schema and key into a new DataSet,
                ' leaving the cached table unchanged, and that set becomes the data source.
                dsTmp.Merge(drArrTmp, True, MissingSchemaAction.AddWithKey)

                Me.m_frmFichaEncargante.WinComboMunicipio.DataSource = dsTmp
                Me.m_frmFichaEncargante.WinComboMunicipio.DisplayMember = "Nombre"
                Me.m_frmFichaEncargante.WinComboMunicipio.ValueMember = "Id_Area"
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iIdAreaGeograficaPadre))
            Throw New Generic.Log.LogSavedException
        Finally
            oDBCache = Nothing
            If Not dsTmp Is Nothing Then
                dsTmp.Dispose()
            End If
            dsTmp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the province combo with the children of a region, the same way as municipalities, then
    ''' cascades to the municipality combo. With no region the municipality combo is disabled. When
    ''' a region has no provinces, the previous list stays bound.
    ''' </summary>
    Private Sub CargaComboProvincias(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim dsTmp As DataSet
        Dim drArrTmp As DataRow()
        Dim oDBCache As CacheBDCliente
        Try
            oDBCache = New CacheBDCliente
            If (Me.m_dSetTipos.Tables("TIPOS_Provincias") Is Nothing) Then
                oDBCache.DameTablaSelect(Me.m_dSetTipos, _
                                                "TIPOS_Provincias", _
                                                Consultas.sQuerySelectAreasGeograficas( _
                                                Generic.Resources.ResourcesPool.ActualLanguage, _
                                                ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Provincia))
            End If

            iIdAreaGeograficaPadre = iIdAreaGeograficaPadre

            If iIdAreaGeograficaPadre <= 0 Then
                Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue = -1
                Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = False
            Else
                drArrTmp = Me.m_dSetTipos.Tables("TIPOS_Provincias").Select( _
                                        "ID_Padre_area = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdAreaGeograficaPadre)), _
                                        "Nombre ASC")
                If drArrTmp.Length > 0 Then
                    dsTmp = New DataSet
                    dsTmp.Merge(drArrTmp, True, MissingSchemaAction.AddWithKey)

                    Me.m_frmFichaEncargante.WinComboProvincia.DataSource = dsTmp
                    Me.m_frmFichaEncargante.WinComboProvincia.DisplayMember = "Nombre"
                    Me.m_frmFichaEncargante.WinComboProvincia.ValueMember = "Id_Area"
                End If
            End If
            ' Cascades with whatever province is now selected. When nothing is selected
            ' CInt(Nothing) gives 0, and CargaComboMunicipios only clears the municipality
            ' selection.
            Me.CargaComboMunicipios(CInt(Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iIdAreaGeograficaPadre))
            Throw New Generic.Log.LogSavedException
        Finally
            oDBCache = Nothing
            If Not dsTmp Is Nothing Then
                dsTmp.Dispose()
            End If
            dsTmp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the region combo with the children of a country and cascades to provinces. Unlike the
    ''' other levels, the region table is fetched only when a positive country id is given. With no
    ''' country the province combo is disabled.
    ''' </summary>
    Private Sub CargaComboRegiones(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim dsTmp As DataSet
        Dim drArrTmp As DataRow()
        Dim oDBCache As CacheBDCliente
        Try
            oDBCache = New CacheBDCliente

            If iIdAreaGeograficaPadre <= 0 Then
                Me.m_frmFichaEncargante.WinComboRegion.SelectedValue = -1
                Me.m_frmFichaEncargante.WinComboProvincia.Enabled = False
            Else

                If Me.m_dSetTipos.Tables("Regiones") Is Nothing Then
                    oDBCache.DameTablaSelect(Me.m_dSetTipos, "Regiones", _
                        Consultas.sQuerySelectAreasGeograficas(Generic.Resources.ResourcesPool.ActualLanguage, ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Region))
                End If

                drArrTmp = Me.m_dSetTipos.Tables("Regiones").Select("ID_Padre_area = " & _
                                        Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdAreaGeograficaPadre)), _
                                         "Nombre ASC")
                If drArrTmp.Length > 0 Then
                    dsTmp = New DataSet
                    dsTmp.Merge(drArrTmp, True, MissingSchemaAction.AddWithKey)

                    Me.m_frmFichaEncargante.WinComboRegion.DataSource = dsTmp
                    Me.m_frmFichaEncargante.WinComboRegion.DisplayMember = "Nombre"
                    Me.m_frmFichaEncargante.WinComboRegion.ValueMember = "Id_Area"
                End If
            End If
            ' Cascades with the region now selected, or 0 when there is none.
            Me.CargaComboProvincias(CInt(Me.m_frmFichaEncargante.WinComboRegion.SelectedValue))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iIdAreaGeograficaPadre))
            Throw New Generic.Log.LogSavedException
        Finally
            oDBCache = Nothing
            If Not dsTmp Is Nothing Then
                dsTmp.Dispose()
            End If
            dsTmp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds the full country table, fetched once per m_dSetTipos, and starts the cascade from the
    ''' selected country through regions, provinces and municipalities.
    ''' </summary>
    Private Sub CargaComboPaises()
        Dim oDBCache As CacheBDCliente
        Try
            oDBCache = New CacheBDCliente
            If Me.m_dSetTipos.Tables("Paises") Is Nothing Then
                oDBCache.DameTablaSelect(Me.m_dSetTipos, "Paises", _
                        Consultas.sQuerySelectAreasGeograficas(Generic.Resources.ResourcesPool.ActualLanguage, ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Pais))
            End If

            Me.m_frmFichaEncargante.WinComboPais.DataSource = Me.m_dSetTipos.Tables("Paises")
            Me.m_frmFichaEncargante.WinComboPais.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.WinComboPais.ValueMember = "Id_Area"

            Me.CargaComboRegiones(CInt(Me.m_frmFichaEncargante.WinComboPais.SelectedValue))

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Private Sub CargaComboEntidadesDelegadas(ByVal dTableSource As DataTable)
        Try
            ' Delegated entities show Nombre and use Id_Entidad as their value. That value is what
            ' GuardarNuevoEncargante sends as Id_entidad_Padre.
            Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.DataSource = dTableSource
            Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.DisplayMember = "Nombre"
            Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.ValueMember = "Id_Entidad"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Arbol de tipos de encargantes"
    ''' <summary>
    ''' Loads TiposEncargantes into m_dSetTipos as rows of parent name, child name and child
    ''' id_tipo. Each child type, one with nivel2 set, is paired with the top-level type of the same
    ''' nivel1, and both names are taken in the current language. There is no ORDER BY, and
    ''' sXMLTiposEncargantes groups only consecutive rows with the same parent name.
    ''' </summary>
    Private Sub CargarDataSetTiposEncargantes()
        Dim sb As Text.StringBuilder
        Dim cmdCommandSelect As IDbCommand

        Try
            'Carga del Dataset con la consulta de datos  
            sb = New Text.StringBuilder(460)
            sb.Append("SELECT padre_idioma.nombre , hijo_idioma.nombre , hijo_idioma.id_tipo ")
            sb.Append("")
            sb.Append("FROM tipos_encargantes AS hijo , tipos_encargantes AS padre , tipos_encargantes_idiomas ")
            sb.Append("AS hijo_idioma , tipos_encargantes_idiomas AS padre_idioma ")
            sb.Append("WHERE padre.nivel1 = hijo.nivel1 AND padre.nivel2 IS NULL AND hijo.nivel2 ")
            sb.Append("IS NOT NULL AND padre.id_tipo = padre_idioma.id_tipo AND padre_idioma.id_idioma ")
            ' The language id is written straight into the SQL text as a number, once for the
            ' parent names and once for the child names.
            sb.Append("=" & CStr(Generic.Resources.ResourcesPool.ActualLanguage) & " AND hijo.id_tipo = hijo_idioma.id_tipo AND hijo_idioma.id_idioma = ")
            sb.Append(CInt(Generic.Resources.ResourcesPool.ActualLanguage))
            cmdCommandSelect = Generic.Databases.Database.Item("DBCache").NewCommand(sb.ToString)

            ' Keeps the query from failing if called before any DataSet exists.
            If Me.m_dSetTipos Is Nothing Then
                m_dSetTipos = New DataSet
            End If
            Generic.Databases.Database.Item("DBCache").GetDataSetFromQuery(cmdCommandSelect, Me.m_dSetTipos, "TiposEncargantes")

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing
            If Not cmdCommandSelect Is Nothing Then
                ' The command is disposed in Finally, so it is released on both success and
                ' failure.
                cmdCommandSelect.Dispose() : cmdCommandSelect = Nothing
            End If
        End Try
    End Sub

    'Vinculado a CargarDataSetTiposEncargantes
    Private Function sXMLTiposEncargantes() As String
        ' i walks the rows, j numbers the parent elements and k numbers the children within the
        ' current parent. k restarts at 0 for each parent.
        Dim i, j, k As Integer
        Dim sPadreTmp As String
        Dim bIguales As Boolean
        Dim sb As Text.StringBuilder
        Dim sRetVal As String
        Try
            'Creamos un String Builder con la estructura del XML
            If Not Me.m_dSetTipos.Tables("TiposEncargantes") Is Nothing Then

                ' Example: rows (A,x,5), (A,y,6), (B,z,7) give
                ' <TIPOS><PADRE_0><![CDATA[A]]><HIJO_0 Id="5" ><![CDATA[x]]></HIJO_0><HIJO_1
                ' Id="6" ><![CDATA[y]]></HIJO_1></PADRE_0><PADRE_1><![CDATA[B]]><HIJO_0 Id="7"
                ' ><![CDATA[z]]></HIJO_0></PADRE_1></TIPOS>. Element names carry their position,
                ' and names are wrapped in CDATA.
                sb = New Text.StringBuilder
                sb.Append("<?xml version=""1.0"" encoding=""ISO-8859-1""?>")
                sb.Append("<TIPOS>")

                ' True means the current row opens a new PADRE element. The first row always opens
                ' one.
                bIguales = True

                'Recorremos el DataSet que recibimos de construir el arbol de referencias padre-hijo
                For i = 0 To Me.m_dSetTipos.Tables("TiposEncargantes").Rows.Count - 1
                    'Gestión de elementos hijo
                    If bIguales Then
                        k = 0
                        sb.Append("<PADRE_" & CType(j, String) & ">")
                        ' The parent name is remembered so that the next row can be compared with
                        ' it.
                        sPadreTmp = CStr(Me.m_dSetTipos.Tables("TiposEncargantes").Rows(i).Item(0))
                        sb.Append("<![CDATA[" & sPadreTmp & "]]>")
                    End If

                    sb.Append("<HIJO_" & CType(k, String) & " " & _
                              "Id" & _
                              "=""" & Me.m_dSetTipos.Tables("TiposEncargantes").Rows(i).Item(2) & _
                              """" & " >")
                    sb.Append("<![CDATA[" & Me.m_dSetTipos.Tables("TiposEncargantes").Rows(i).Item(1) & "]]>")
                    sb.Append("</HIJO_" & CType(k, String) & ">")

                    k += 1

                    ' If the next row has the same parent name, the element stays open. Otherwise
                    ' it is closed and j advances. The last row always closes the open parent.
                    If i < Me.m_dSetTipos.Tables("TiposEncargantes").Rows.Count - 1 Then
                        If sPadreTmp = Me.m_dSetTipos.Tables("TiposEncargantes").Rows(i + 1).Item(0) Then
                            bIguales = False
                        Else
                            bIguales = True
                            sb.Append("</PADRE_" & CType(j, String) & ">")
                            j = j + 1
                        End If
                    Else
                        sb.Append("</PADRE_" & CType(j, String) & ">")
                    End If
                Next
                sb.Append("</TIPOS>")
                sRetVal = sb.ToString
                'Pasamos a XmlTree el String Builder
            Else
            End If

            ' Returns Nothing when TiposEncargantes was never loaded, and the tree then gets no
            ' hierarchy.
            Return sRetVal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
#End Region

#Region "Selección de valores por defecto"
    ''' <summary>
    ''' Applies the default selections of a fresh form: organisation type PÚBLICO, fixed country and
    ''' region ids, province and municipality set to 0 for no selection, domicile type 1, and the
    ''' private fixed phone and private mail types. The province combo is enabled and the
    ''' municipality combo disabled until a province is picked.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefectoEnCombos()
        Dim iAreaID As Integer = 100
        Dim iProvinciaID As Integer = 71
        Dim iTipoDomicilioID As Integer = 1
        Try
            Me.m_frmFichaEncargante.ucDatosOrganismo.WinComboBoxTipos.SelectedValue = ComponentesDeServidor.Constantes.TiposOrganismos.PÚBLICO
            Me.m_frmFichaEncargante.WinComboPais.SelectedValue = iAreaID

            ' iProvinciaID is assigned to the region combo.
            Me.m_frmFichaEncargante.WinComboRegion.SelectedValue = iProvinciaID
            Me.m_frmFichaEncargante.WinComboProvincia.Enabled = True

            'PROVINCIA
            Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue = 0
            Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = False

            'MUNICIPIO
            Me.m_frmFichaEncargante.WinComboMunicipio.SelectedValue = 0
            Me.m_frmFichaEncargante.WinComboTipoDomicilio.SelectedValue = iTipoDomicilioID
            Me.m_frmFichaEncargante.WinComboTipoTelefono.SelectedValue = ID_TIPO_TELEFONO_PARTICULAR_FIJO
            Me.m_frmFichaEncargante.WinComboTipoMail.SelectedValue = ID_TIPO_MAIL_PARTICULAR

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Resets the non-combo controls for a new entry. It selects the person kind, points the simple
    ''' search at ENCARGANTES with Enter to search, and ticks encargante while locking the three
    ''' type boxes. It re-enables both kind radios, undoing the lock from
    ''' CargarDatosEncarganteEnControles, checks the equitable share, unchecks representative, and
    ''' hides the municipality label.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefectoEnComponentes()
        Try
            Me.m_frmFichaEncargante.WinRadioPersona.Checked = True
            Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.ENCARGANTES
            Me.m_frmFichaEncargante.PanelBusquedaSencillaEncargantes.HabilitaRetornoParaBuscar = True

            ' A typed-in person is always an encargante and never an architect or employee,
            ' because these boxes are locked.
            Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEncargante.Checked = True
            Me.m_frmFichaEncargante.ucDatosPersona.WinLabelTipoPersona.Enabled = False
            Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxArquitecto.Enabled = False
            Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEmpleado.Enabled = False
            Me.m_frmFichaEncargante.ucDatosPersona.WinCheckBoxEncargante.Enabled = False

            Me.m_frmFichaEncargante.WinRadioPersona.Enabled = True
            Me.m_frmFichaEncargante.WinRadioOrganismo.Enabled = True

            Me.m_frmFichaEncargante.WinCheckBoxPorcentajeEquitativo.Checked = True

            Me.m_frmFichaEncargante.CheckBoxRepresentante.Checked = False
            Me.m_frmFichaEncargante.LabelNumeroExpedientesMunicipio.Visible = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Selección de nodo tipo"
    ''' <summary>
    ''' Selects the tree node whose Tag equals the given type id. It searches only the two levels
    ''' built by sXMLTiposEncargantes, parents and their children, and does not stop at a match, so
    ''' the last match wins. With no match, both selection properties are cleared and the tree is
    ''' rendered again.
    ''' </summary>
    Private Sub SeleccionarNodoTipo(ByVal iTipoEncargante As Integer)
        Dim bNoEncontrado As Boolean
        Dim i, j As Integer
        Try
            bNoEncontrado = True
            For i = 0 To Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.Nodes.Count - 1
                For j = 0 To Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.Nodes(i).Nodes.Count - 1
                    ' Tags are compared as Integer, so every child node needs a numeric Tag.
                    If iTipoEncargante = CInt(Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.Nodes(i).Nodes(j).Tag) Then
                        bNoEncontrado = False
                        Me.m_frmFichaEncargante.WinComboTreeTipo.SelectedNode = Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.Nodes(i).Nodes(j)
                        Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.SelectedNode = Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.Nodes(i).Nodes(j)
                    End If
                Next
            Next
            'Si no encuentra el nodo en db que desmarque el último seleccionado
            If bNoEncontrado Then
                Me.m_frmFichaEncargante.WinComboTreeTipo.SelectedNode = Nothing
                Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.SelectedNode = Nothing
                'BUG1438
                Me.m_frmFichaEncargante.WinComboTreeTipo.m_tree.RenderTree(False)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Peculiaridades de control multiidioma propio"
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' Reloads only on the first call or after a language change. The order matters: the
            ' combos are loaded, the defaults applied, and then the loaded encargante's values
            ' written over them.
            If Me.m_iCurrentLanguage <> Generic.Resources.ResourcesPool.ActualLanguage OrElse Not Me.m_bLenguajeCargado Then
                Me.EstablecerTituloSolapa()
                Me.CargarCombos()
                Me.SeleccionarValoresPorDefectoEnCombos()
                Me.CargarDatosEncarganteEnControles()
            End If
            ' Marks the load as done and records the language, so the next call with the same
            ' language does nothing.
            Me.m_bLenguajeCargado = True
            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Modos de Vista"
    ''' <summary>
    ''' Puts the form in read-only mode: Accept is disabled, the radio of the kind not chosen is
    ''' hidden, and every panel and group is switched to view mode. In TORNERA the delegated-NIF
    ''' controls stay hidden.
    ''' </summary>
    Private Sub CambiarAModoVista()
        Try
            Me.m_frmFichaEncargante.WinButtonAceptar.Enabled = False

            If Me.m_frmFichaEncargante.WinRadioPersona.Checked Then
                Me.m_frmFichaEncargante.WinRadioPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmFichaEncargante.WinRadioOrganismo.Visible = False
            End If
            If Me.m_frmFichaEncargante.WinRadioOrganismo.Checked Then
                Me.m_frmFichaEncargante.WinRadioOrganismo.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmFichaEncargante.WinRadioPersona.Visible = False
            End If
            Me.m_frmFichaEncargante.ucDatosPersona.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_frmFichaEncargante.ucDatosOrganismo.ChangeDisplayMode(Gui.DisplayModes.View)

            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Visible = False
            End If

            Me.m_frmFichaEncargante.WinGroupCaracteristicasEncargante.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.View)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Contracted layout for entering data, with Accept enabled. The delegated-NIF controls stay
    ''' hidden in TORNERA.
    ''' </summary>
    Private Sub CambiarAModoEdicion()
        Try
            ' Accept is enabled here, which DataSelected then overrides when the encargante is
            ' already on this document.
            Me.m_frmFichaEncargante.WinButtonAceptar.Enabled = True
            Me.m_frmFichaEncargante.WinRadioPersona.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmFichaEncargante.WinRadioOrganismo.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmFichaEncargante.ucDatosPersona.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmFichaEncargante.ucDatosOrganismo.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmFichaEncargante.WinGroupCaracteristicasEncargante.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmFichaEncargante.WinGroupDireccionTelefonoMail.ChangeDisplayMode(Gui.DisplayModes.Edit)

            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_frmFichaEncargante.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Visible = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Guarda Encargante"
#Region "Validación"
    ''' <summary>
    ''' Checks the required fields and returns True when the form can be saved.
    ''' bMaximoNumeroEncargantes goes False when a more specific message has already been shown,
    ''' which suppresses the generic missing-data message at the end. Empty phone or mail boxes also
    ''' get their default types here, as a side effect.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bsalir As Boolean
        Dim bMaximoNumeroEncargantes As Boolean
        Dim julcuantia As Single
        Try
            bsalir = True
            bMaximoNumeroEncargantes = True

            With Me.m_frmFichaEncargante
                ' A person needs NIF, name and first surname. An organisation needs NIF, name and
                ' a type.
                If .WinRadioPersona.Checked Then
                    'Si ha seleccionado la moralidad de Persona, requiere el id, el nombre y el primer apellido
                    If .ucDatosPersona.WinTextBoxNIF.Text.Trim = "" OrElse _
                        .ucDatosPersona.WinTextBoxNombre.Text.Trim = "" OrElse _
                            .ucDatosPersona.WinTextBoxPApellido.Text.Trim = "" Then

                        bsalir = False
                    End If
                Else
                    'Si es el contrario la moralidad de Organismo, requiere el id, el nombre y el Tipo de Organismo
                    If .ucDatosOrganismo.WinTextBoxNIF.Text.Trim = "" OrElse _
                        .ucDatosOrganismo.WinTextBoxNombre.Text.Trim = "" OrElse _
                            .ucDatosOrganismo.WinComboBoxTipos.SelectedValue Is Nothing Then
                        bsalir = False
                    End If

                    'Si es organismo, require nif entidad delegada
                    If .ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory Then
                        If .ucDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing Then
                            bsalir = False
                        End If
                    End If
                End If

                'Si no han introducido teléfono/mail, ponemos telefono/mail por defecto
                If .WinTextBoxTelefono.Text.Trim = "" Then
                    ' Empty phone and mail get a default type and no edit mode, so
                    ' GuardarNuevoEncargante always sends a type id.
                    .WinComboTipoTelefono.SelectedValue = ID_TIPO_TELEFONO_PARTICULAR_FIJO
                    .WinComboTipoTelefono.CurrentEditionMode = Gui.EditionModes.None
                End If
                If .WinTextBoxMail.Text.Trim = "" Then
                    .WinComboTipoMail.SelectedValue = ID_TIPO_MAIL_PARTICULAR
                    .WinComboTipoMail.CurrentEditionMode = Gui.EditionModes.None
                End If

                ' This ElseIf chain stops at the first missing item: type node, percentage when
                ' not equitable, street, domicile type, municipality, and a type for any typed
                ' phone or mail.
                If .WinComboTreeTipo.SelectedNode Is Nothing Then
                    bsalir = False
                ElseIf .WinTextBoxPorcentaje.Text.Trim = "" AndAlso _
                            Not .WinCheckBoxPorcentajeEquitativo.Checked Then
                    bsalir = False
                ElseIf .WinTextBoxCalle.Text.Trim = "" OrElse .WinComboTipoDomicilio.SelectedValue Is Nothing _
                            OrElse .WinComboMunicipio.SelectedValue Is Nothing Then
                    'Requiere calle, tipo de domicilio y municipio
                    bsalir = False
                ElseIf .WinTextBoxTelefono.Text.Trim <> "" AndAlso .WinComboTipoTelefono.SelectedValue Is Nothing Then
                    'Si ha introducido algún dato de teléfono, requiere su tipo
                    bsalir = False
                ElseIf .WinTextBoxMail.Text.Trim <> "" AndAlso .WinComboTipoMail.SelectedValue Is Nothing Then
                    'Si ha introducido algún dato de mail, requiere su tipo
                    bsalir = False
                End If

                'This Condition review if Porcentaje isn't a numeric field not is equitative 
                'Then do this rutine
                If Not .WinCheckBoxPorcentajeEquitativo.Checked Then
                    Try
                        ' -1 is stored before parsing. CSng uses the current culture, so "12,5" or
                        ' "12.5" is accepted depending on the machine's settings.
                        julcuantia = -1.0F
                        julcuantia = CSng(.WinTextBoxPorcentaje.Text.Trim)
                    Catch
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextNoEsPorcentaje"))
                        .WinTextBoxPorcentaje.Focus()
                        bsalir = False
                        bMaximoNumeroEncargantes = False
                    End Try

                    'This Condition review if Porcentaje isn't over to one hundred
                    If julcuantia < 0 Or julcuantia > 100 Then
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextNoEsPorcentaje"))
                        .WinTextBoxPorcentaje.Focus()
                        bsalir = False
                        bMaximoNumeroEncargantes = False
                    End If
                End If

                'Si ha chequeado el check de Representante, requiere que haya seleccionado un encargante
                If .CheckBoxRepresentante.Checked And .comboEncargantesDocumento.SelectedValue Is Nothing Then
                    bsalir = False
                End If

                ' Postal code is mandatory only in TORNERA, where Load also makes the
                ' field editable.
                If ComponentesDeServidor.Constantes.TORNERA AndAlso .WinTextBoxCodPostal.Text = "" Then
                    bsalir = False
                End If

                ' An architecture company must be confirmed. Answering No clears the whole form,
                ' moves focus to the person NIF box, and suppresses the generic message.
                If bsalir And .WinRadioOrganismo.Checked Then
                    If Not (.ucDatosOrganismo.WinComboBoxTipos.SelectedValue Is Nothing) AndAlso .ucDatosOrganismo.WinComboBoxTipos.SelectedValue = ComponentesDeServidor.Constantes.TiposOrganismos.SociedadesDeArquitectura Then
                        If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageEncarganteSociedadArquitectura"), _
                                                                MessageBoxButtons.YesNo) = DialogResult.No Then
                            .Refresh()
                            bsalir = False
                            bMaximoNumeroEncargantes = False
                            Me.LimpiarForm()
                            .ucDatosPersona.WinTextBoxNIF.Focus()
                        End If
                    End If
                End If
            End With

            ' The generic missing-data message appears only when no specific message was already
            ' shown.
            If bsalir = False AndAlso bMaximoNumeroEncargantes Then
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
            End If

            Return bsalir

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
#End Region

#Region "Guardar"

    ''' <summary>
    ''' Builds a DataSet of seven single-row tables from the controls and the stored ids. These are
    ''' basic data, percentage, address, phone, mail, representative and delegated entity. It passes
    ''' them to InsertEncargante with the new-encargante flag, the expediente, the document and the
    ''' connected user. The return value is the encargante id, and WinButtonAceptar_Click treats -1
    ''' as failure.
    ''' </summary>
    Private Function GuardarNuevoEncargante() As Integer
        Dim iRetVal As Integer
        Dim dSetDatosEnc As DataSet
        Dim dTableDB, dTablePor, dTableDir, dTableTel, dTableMail, dTableRep, dTableEntDel As DataTable
        Dim dLoadDateTime As DateTime
        Dim iId As Integer
        Dim fPor As Single
        Dim objEnc As ComponentesDeServidor.Entidades.Encargante
        Dim objEnt As ComponentesDeServidor.Entidad
        Dim objFirma As ComponentesDeServidor.Seguridad.FirmaDigital
        ' Each array's upper bound is one less than its table's column count. For example
        ' dTupla(12) has 13 slots for the 13 DatosBasicos columns.
        Dim dTupla(12) As Object
        Dim dTuplaPorcentaje(1) As Object
        Dim dTuplaLocalizacion(6) As Object
        Dim dTuplaTelefono(2) As Object
        Dim dTuplaMail(2) As Object
        Dim dTuplaRepresentante(1) As Object
        Dim dTuplaEntidadDelegada(1) As Object
        Dim sTitulo, sTexto, sDescripcion As String
        Try
            dSetDatosEnc = New DataSet

            dTableDB = New DataTable("DatosBasicos")
            dTablePor = New DataTable("DatosPorcentaje")
            dTableDir = New DataTable("DatosDireccion")
            dTableTel = New DataTable("DatosTelefono")
            dTableMail = New DataTable("DatosEmail")
            dTableRep = New DataTable("Representante")
            dTableEntDel = New DataTable("EntidadesDelegadas")

            With dTableDB
                .Columns.Add("Id_entidad", GetType(System.Int32))
                .Columns.Add("Id_tipo_entidad", GetType(System.Int32))
                .Columns.Add("Id_tipo_organismo", GetType(System.Int32))
                .Columns.Add("nif", GetType(System.String))
                .Columns.Add("nombre", GetType(System.String))
                .Columns.Add("apellido1", GetType(System.String))
                .Columns.Add("apellido2", GetType(System.String))
                .Columns.Add("fecha_nacimiento", GetType(System.DateTime))
                .Columns.Add("observaciones", GetType(System.String))
                .Columns.Add("sexo", GetType(System.String))
                .Columns.Add("esArquitecto", GetType(System.Boolean))
                .Columns.Add("esEmpleado", GetType(System.Boolean))
                .Columns.Add("esEncargante", GetType(System.Boolean))
            End With

            With dTablePor
                .Columns.Add("porcentaje", GetType(System.Single))
                .Columns.Add("porcentajeEquitativo", GetType(System.Boolean))
            End With

            With dTableDir
                .Columns.Add("id_domicilio", GetType(System.Int32))
                .Columns.Add("id_tipo_domicilio", GetType(System.Int32))
                .Columns.Add("calle", GetType(System.String))
                .Columns.Add("numero", GetType(System.String))
                .Columns.Add("piso", GetType(System.String))
                .Columns.Add("codigopostal", GetType(System.String))
                .Columns.Add("municipio", GetType(System.Int32))
            End With

            With dTableTel
                .Columns.Add("id_telefono", GetType(System.Int32))
                .Columns.Add("id_tipo_telefono", GetType(System.Int32))
                .Columns.Add("telefono", GetType(System.String))
            End With

            With dTableMail
                .Columns.Add("id_mail", GetType(System.Int32))
                .Columns.Add("id_tipo_mail", GetType(System.Int32))
                .Columns.Add("mail", GetType(System.String))
            End With

            With dTableRep
                .Columns.Add("EsRepresentante", GetType(System.Boolean))
                .Columns.Add("id_Encargante_Existente_En_Documento", GetType(System.Int32))
            End With

            With dTableEntDel
                ' These two columns have no type, so they default to String. The delegated id is
                ' stored as its text.
                .Columns.Add("Id_entidad")
                .Columns.Add("Id_entidad_Padre")
            End With

            'Datos encargante
            dTupla(0) = Me.m_iIdEncargante
            With Me.m_frmFichaEncargante
                If .WinRadioPersona.Checked Then
                    ' The encargante type is the Tag of the selected tree node.
                    ' ComprobarCamposObligatorios has already made sure a node is selected.
                    dTupla(1) = .WinComboTreeTipo.SelectedNode.Tag
                    ' -1 as organisation type marks a person, the same convention m_iTipoOrganismo
                    ' follows.
                    dTupla(2) = -1
                    dTupla(3) = .ucDatosPersona.WinTextBoxNIF.Text.Trim
                    dTupla(4) = .ucDatosPersona.WinTextBoxNombre.Text.Trim
                    dTupla(5) = .ucDatosPersona.WinTextBoxPApellido.Text.Trim
                    dTupla(6) = .ucDatosPersona.WinTextBoxSApellido.Text.Trim
                    ' The birth date is set only when the picker is checked. An unset slot stays
                    ' Nothing, and DataRowCollection.Add stores the column default, DBNull, for
                    ' it.
                    If .ucDatosPersona.WinDateTimePickerNacimiento.Checked Then
                        dTupla(7) = .ucDatosPersona.WinDateTimePickerNacimiento.Value
                    End If

                    dTupla(8) = .ucDatosPersona.WinTextBoxObservaciones.Text.Trim
                    ' With neither radio checked, sex stays Nothing and is stored as DBNull.
                    If .ucDatosPersona.WinRadioButtonHombre.Checked Then
                        dTupla(9) = "H"
                    ElseIf .ucDatosPersona.WinRadioButtonMujer.Checked Then
                        dTupla(9) = "M"
                    End If

                    If .ucDatosPersona.WinCheckBoxArquitecto.Checked Then
                        ' The flags are written as 1 or 0 and converted to the Boolean columns
                        ' when the row is added.
                        dTupla(10) = 1
                    Else
                        dTupla(10) = 0
                    End If

                    If .ucDatosPersona.WinCheckBoxEmpleado.Checked Then
                        dTupla(11) = 1
                    Else
                        dTupla(11) = 0
                    End If

                    If .ucDatosPersona.WinCheckBoxEncargante.Checked Then
                        dTupla(12) = 1
                    Else
                        dTupla(12) = 0
                    End If
                Else
                    ' For an organisation, the surname, birth-date, sex and flag slots stay
                    ' Nothing and become DBNull in the row.
                    dTupla(1) = .WinComboTreeTipo.SelectedNode.Tag
                    dTupla(2) = .ucDatosOrganismo.WinComboBoxTipos.SelectedValue
                    dTupla(3) = .ucDatosOrganismo.WinTextBoxNIF.Text.Trim
                    dTupla(4) = .ucDatosOrganismo.WinTextBoxNombre.Text.Trim
                    dTupla(8) = .ucDatosOrganismo.WinTextBoxObservaciones.Text.Trim

                    'en Comunidades de vecinos (y otros) no hay Nif Delegado
                    If Not (.ucDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing) Then
                        dTuplaEntidadDelegada(1) = .ucDatosOrganismo.comboNifDelegado.SelectedValue
                    Else
                        dTuplaEntidadDelegada(1) = DBNull.Value
                    End If
                End If

                ' When the equitable box is checked the text may be empty, so the failed parse
                ' gives 0. The equitable flag is sent next to it.
                Try
                    fPor = CSng(.WinTextBoxPorcentaje.Text.Trim)
                Catch
                    fPor = 0
                End Try
                'DATOS PORCENTAJE
                dTuplaPorcentaje(0) = fPor
                dTuplaPorcentaje(1) = .WinCheckBoxPorcentajeEquitativo.Checked

                'DATOS DIRECCION
                dTuplaLocalizacion(0) = Me.m_iIdDomicilio
                dTuplaLocalizacion(1) = .WinComboTipoDomicilio.SelectedValue
                dTuplaLocalizacion(2) = .WinTextBoxCalle.Text.Trim
                dTuplaLocalizacion(3) = .WinTextBoxNumero.Text.Trim
                dTuplaLocalizacion(4) = .WinTextBoxPiso.Text.Trim

                dTuplaLocalizacion(5) = .WinTextBoxCodPostal.Text.Trim
                dTuplaLocalizacion(6) = .WinComboMunicipio.SelectedValue

                'DATOS TELEFONO
                dTuplaTelefono(0) = Me.m_iIdTelefono
                dTuplaTelefono(1) = .WinComboTipoTelefono.SelectedValue
                dTuplaTelefono(2) = .WinTextBoxTelefono.Text.Trim

                'DATOS EMAIL
                dTuplaMail(0) = Me.m_iIdMail
                dTuplaMail(1) = .WinComboTipoMail.SelectedValue
                dTuplaMail(2) = .WinTextBoxMail.Text.Trim

                'REPRESENTANTE
                dTuplaRepresentante(0) = .CheckBoxRepresentante.Checked
                ' With representative unchecked, -1 is sent as the existing encargante.
                If (.CheckBoxRepresentante.Checked) Then
                    dTuplaRepresentante(1) = .comboEncargantesDocumento.SelectedValue
                Else
                    dTuplaRepresentante(1) = -1
                End If

            End With

            ' Rows.Add converts each slot to its column type. A value that cannot be converted
            ' throws here, and the error is logged.
            dTableDB.Rows.Add(dTupla)
            dTablePor.Rows.Add(dTuplaPorcentaje)
            dTableDir.Rows.Add(dTuplaLocalizacion)
            dTableTel.Rows.Add(dTuplaTelefono)
            dTableMail.Rows.Add(dTuplaMail)
            dTableRep.Rows.Add(dTuplaRepresentante)
            dTableEntDel.Rows.Add(dTuplaEntidadDelegada)

            dSetDatosEnc.Tables.Add(dTableDB)
            dSetDatosEnc.Tables.Add(dTablePor)
            dSetDatosEnc.Tables.Add(dTableDir)
            dSetDatosEnc.Tables.Add(dTableTel)
            dSetDatosEnc.Tables.Add(dTableMail)
            dSetDatosEnc.Tables.Add(dTableRep)
            dSetDatosEnc.Tables.Add(dTableEntDel)


            objEnc = New ComponentesDeServidor.Entidades.Encargante
            ' InsertEncargante gets the current m_bEsNuevoEncargante, so a loaded encargante is
            ' saved in the non-new mode for this expediente and document.
            iRetVal = objEnc.InsertEncargante(dSetDatosEnc, _
                                                   Me.m_bEsNuevoEncargante, _
                                                   Me.m_iIdExpediente, Me.m_iIdDocumento, _
                                                   EstadoDeUsuario.UsuarioConectado)


            'Actualizar nif en instancias nuevas
            Try
                ' Runs only in TORNERA, and takes the NIF from the person panel. Any
                ' error here is logged, and the save result is returned either way.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' Passes -1, the NIF from the person panel, the new encargante id, the
                    ' connected user in an object array, and Nothing.
                    objFirma = New ComponentesDeServidor.Seguridad.FirmaDigital()
                    objFirma.ReemplazaEnInstanciasNuevaFirmasEntidadInexistente(-1, _
                                                                                     Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNIF.Text.Trim, _
                                                                                     iRetVal, _
                                                                                     New Object() {EstadoDeUsuario.UsuarioConectado}, _
                                                                                     Nothing)
                End If


            Catch ex As System.Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            End Try


            ' Returns the id from InsertEncargante, whatever happened in the NIF step above.
            Return iRetVal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


#End Region
#End Region

#Region "Acciones Combos Geográficos"
    Friend Sub WinComboPais_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Regions are reloaded for the new country. The region combo is enabled only for a
            ' positive country id, and province and municipality stay disabled until a region is
            ' chosen.
            Me.CargaComboRegiones(CInt(Me.m_frmFichaEncargante.WinComboPais.SelectedValue))
            ' SelectedValue is compared with 0 through late binding. Nothing compares as 0, so no
            ' selection disables the region combo.
            If Me.m_frmFichaEncargante.WinComboPais.SelectedValue <= 0 Then
                Me.m_frmFichaEncargante.WinComboRegion.Enabled = False
            Else
                Me.m_frmFichaEncargante.WinComboRegion.Enabled = True
            End If
            Me.m_frmFichaEncargante.WinComboProvincia.Enabled = False
            Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Friend Sub WinComboRegion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Provinces are reloaded for the new region. A positive region enables the province
            ' combo and clears its selection and text, so the user must pick a province. The
            ' municipality combo stays disabled until then.
            Me.CargaComboProvincias(CInt(Me.m_frmFichaEncargante.WinComboRegion.SelectedValue))

            If Me.m_frmFichaEncargante.WinComboRegion.SelectedValue <= 0 Then
                Me.m_frmFichaEncargante.WinComboProvincia.Enabled = False
            Else
                Me.m_frmFichaEncargante.WinComboProvincia.Enabled = True
                Me.m_frmFichaEncargante.WinComboProvincia.SelectedIndex = -1
                Me.m_frmFichaEncargante.WinComboProvincia.Text = ""
            End If
            Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    Friend Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Municipalities are reloaded for the new province. A positive province enables the
            ' municipality combo and clears its selection and text. Otherwise the municipality
            ' combo stays disabled.
            Me.CargaComboMunicipios(CInt(Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue))

            If Me.m_frmFichaEncargante.WinComboProvincia.SelectedValue <= 0 Then
                Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = False
            Else
                Me.m_frmFichaEncargante.WinComboMunicipio.Enabled = True
                Me.m_frmFichaEncargante.WinComboMunicipio.SelectedIndex = -1
                Me.m_frmFichaEncargante.WinComboMunicipio.Text = ""
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
#End Region

#Region "Foto colegiado"

    Private Sub CargarFotoColegiado()
        Dim thCargarFoto As Threading.Thread
        Try

            'Llamada ligera -> necesitamos minimo información de id_encargante del colegiado (que tenemos) y id_tipo_colegiado de su tipo de arquitecto (que tenemos)
            'Llamada asincrona
            thCargarFoto = New Threading.Thread(AddressOf Me.HiloCargarFotoColegiado)
            ' A background thread does not keep the process running when the application exits.
            ' The name identifies it in a debugger.
            thCargarFoto.IsBackground = True
            thCargarFoto.Name = "HiloCargarFotoColegiado"
            thCargarFoto.Start()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Downloads the member photo on the worker thread. The URL is built from four application
    ''' settings and the member id. A copy of the image is handed to the UI thread through
    ''' BeginInvoke, together with the hand cursor. A WebException, such as a missing file on the
    ''' server, shows the placeholder with the default cursor instead.
    ''' </summary>
    Private Sub HiloCargarFotoColegiado()
        Dim oStream As System.IO.Stream
        Dim oSolicitud As System.Net.WebRequest
        Dim oRespuesta As System.Net.WebResponse
        Dim frmFoto As Bitmap
        Dim sUrl As String
        Dim sBufferRuta As String
        Dim sUrlPrefijo As String
        Dim sExtensionFoto As String
        Dim bCargarFotosAlta As Boolean
        ' The id is copied at the start, so changes to m_iIdColegiado on the UI thread do not
        ' change which photo is requested or which id travels with the result.
        Dim iIdColegiado As Integer = Me.m_iIdColegiado
        Try
            'Lee la configuración
            sUrlPrefijo = CType(ConfigurationSettings.AppSettings("URLFotosColegiado"), String)
            ' A missing CargarFotosAlta setting converts to False, which selects the
            ' ExtensionFotosBaja extension.
            bCargarFotosAlta = CType(ConfigurationSettings.AppSettings("CargarFotosAlta"), Boolean)
            If bCargarFotosAlta Then
                sExtensionFoto = CType(ConfigurationSettings.AppSettings("ExtensionFotosAlta"), String)
            Else
                sExtensionFoto = CType(ConfigurationSettings.AppSettings("ExtensionFotosBaja"), String)
            End If
            sBufferRuta = CType(ConfigurationSettings.AppSettings("PrefijoArchivoFoto"), String)

            ' Example: with prefix "P/", file prefix "f", id 42 and extension ".jpg", the URL is
            ' "P/f42.jpg".
            sUrl = sUrlPrefijo & sBufferRuta & iIdColegiado.ToString() & sExtensionFoto

            'Obtenemos un stream en la url indicada según el nombre del archivo del documento
            oSolicitud = System.Net.WebRequest.Create(sUrl)
            oRespuesta = oSolicitud.GetResponse()
            oStream = oRespuesta.GetResponseStream()
            ' The copy does not depend on the response stream, which is closed below.
            Using oFotoOrigen As New Bitmap(oStream)
                ' A new Bitmap is drawn from the decoded one, so the image passed to the UI no
                ' longer depends on the stream.
                frmFoto = New Bitmap(oFotoOrigen)
            End Using

            ' BeginInvoke runs MostrarFotoColegiado on the UI thread without waiting, passing the
            ' copied image, the hand cursor and the captured id.
            Me.m_frmFichaEncargante.BeginInvoke(New MostrarFotoColegiadoDelegate(AddressOf Me.MostrarFotoColegiado), _
                                                New Object() {frmFoto, Cursors.Hand, iIdColegiado})

        Catch ex As System.Net.WebException
            'Excepcion de que no existe la foto en el servidor
            Try
                ' If even the placeholder cannot be posted, for example because the form is
                ' already gone, the error is ignored on this thread.
                Me.m_frmFichaEncargante.BeginInvoke(New MostrarFotoColegiadoDelegate(AddressOf Me.MostrarFotoColegiado), _
                                                    New Object() {Generic.Resources.ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE), Cursors.Default, iIdColegiado})
            Catch
            End Try
            ' Leaving from inside the Catch still runs the Finally block, which closes the stream
            ' and the response.
            Exit Sub
        Catch ex As Generic.Log.LogSavedException
            ' Already logged; nothing is rethrown on the worker thread.
        Catch ex As System.Exception
            ' The error is only logged. Rethrowing it on this thread would have no caller to catch
            ' it.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            If Not oStream Is Nothing Then
                ' The stream and response are closed whether the download succeeded or failed.
                oStream.Close()
                oStream = Nothing
            End If

            If Not oRespuesta Is Nothing Then
                oRespuesta.Close()
                oRespuesta = Nothing
            End If

            If Not oSolicitud Is Nothing Then
                oSolicitud = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Its signature matches MostrarFotoColegiado, so that method can be invoked through
    ''' BeginInvoke with an object array of image, cursor and id.
    ''' </summary>
    Private Delegate Sub MostrarFotoColegiadoDelegate(ByVal oImagen As Image, ByVal oCursor As Cursor, ByVal iIdColegiado As Integer)

    ''' <summary>
    ''' Runs on the UI thread. The picture is applied only when it belongs to the member id
    ''' currently selected.
    ''' </summary>
    Private Sub MostrarFotoColegiado(ByVal oImagen As Image, ByVal oCursor As Cursor, ByVal iIdColegiado As Integer)
        ' Example: the user loads member 10 and then member 20 before 10's photo arrives. The late
        ' callback carries 10, which differs from 20, so it returns without changing the picture.
        If iIdColegiado <> Me.m_iIdColegiado Then
            Return
        End If
        ' The image is stretched to fill the picture box whatever its size.
        Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
        Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Image = oImagen
        Me.m_frmFichaEncargante.ucDatosPersona.WinPictureBoxFotoCol.Cursor = oCursor
    End Sub
#End Region

#Region "Telefono y Mail"
    Private Function CheckTelefono(ByVal o As Object) As Boolean
        Dim bRetVal As Boolean
        Dim objShared As Generic.ServiceComponents.RegExpValidation
        objShared = New Generic.ServiceComponents.RegExpValidation
        Try
            ' Validation uses the shared regular-expression validator with the Telephone pattern.
            bRetVal = objShared.Validate(o, Generic.ServiceComponents.RegExpValidation.TypeValidation.Telephone)
            Return bRetVal
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Private Function CheckMail(ByVal o As Object) As Boolean
        Dim bRetVal As Boolean
        Dim objShared As Generic.ServiceComponents.RegExpValidation
        objShared = New Generic.ServiceComponents.RegExpValidation
        Try
            ' Validation uses the shared regular-expression validator with the Mail pattern.
            bRetVal = objShared.Validate(o, Generic.ServiceComponents.RegExpValidation.TypeValidation.Mail)
            Return bRetVal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Validates the phone and mail formats, skipping empty fields, and shows at most one error
    ''' message. If only the phone fails, the phone key is used. If only the mail fails, the mail
    ''' key is used. If both fail, the combined key is used.
    ''' </summary>
    Private Function bCompruebaTelefonoYMail() As Boolean
        Dim bRetVal As Boolean
        Dim sTextoError As String
        Try
            bRetVal = True

            ' Text is compared untrimmed, so a box holding only spaces is still validated.
            If Me.m_frmFichaEncargante.WinTextBoxTelefono.Text <> "" Then
                bRetVal = Me.CheckTelefono(Me.m_frmFichaEncargante.WinTextBoxTelefono.Text)
                If Not bRetVal Then
                    sTextoError = KEY_ERROR_EXPR_TFNO
                End If
            End If

            If Me.m_frmFichaEncargante.WinTextBoxMail.Text <> "" Then
                ' CheckMail runs even after the phone failed. When the mail fails and the phone
                ' key is already set, the combined key replaces it.
                If Not Me.CheckMail(Me.m_frmFichaEncargante.WinTextBoxMail.Text) Then
                    bRetVal = False
                    If sTextoError = KEY_ERROR_EXPR_TFNO Then
                        sTextoError = KEY_ERROR_EXPR_AMBOS
                    Else
                        sTextoError = KEY_ERROR_EXPR_EMAIL
                    End If
                End If
            End If

            ' sTextoError is set whenever bRetVal is False, so a resource key is always available
            ' here.
            If Not bRetVal Then
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(sTextoError))
            End If

            Return bRetVal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
#End Region

#Region "Existe Encargante Con Nuevo Nif Insertado"
    ''' <summary>
    ''' Returns True when the NIF typed for a new encargante already exists, which stops the save in
    ''' WinButtonAceptar_Click. Existing encargantes skip the check. Outside TORNERA, the
    ''' first hit on an organisation loads that NIF's delegated entities into comboNifDelegado and
    ''' puts the combo in editing mode. On the next Accept the editing-mode condition skips this
    ''' check, and ComprobarCamposObligatorios demands a delegated entity instead.
    ''' </summary>
    Private Function bCompruebaNuevoEncarganteExisteNif() As Boolean
        Dim bRetVal As Boolean
        Dim dDatosEnc As DataSet
        Dim objEntidad As ComponentesDeServidor.Entidad
        Dim sNif As String
        Try
            ' And evaluates both sides. The check is skipped for a loaded encargante, and for an
            ' organisation whose delegated combo was already switched to NotMandatory by an
            ' earlier run.
            If Me.m_bEsNuevoEncargante AndAlso Not (Me.m_frmFichaEncargante.WinRadioOrganismo.Checked And Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory) Then
                sNif = ""
                If Me.m_frmFichaEncargante.WinRadioPersona.Checked Then
                    sNif = Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNIF.Text.Trim
                ElseIf Me.m_frmFichaEncargante.WinRadioOrganismo.Checked Then
                    sNif = Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNIF.Text.Trim
                End If
                objEntidad = New ComponentesDeServidor.Entidad
                ' The NIF is sent even when empty. The result's ExisteNif table must contain a
                ' row, because its first row is read next.
                dDatosEnc = objEntidad.CompruebaExisteNIFDevuelveEntidadesDelegadas(sNif)
                ' The flag is compared with True through late binding.
                If dDatosEnc.Tables("ExisteNif").Rows(0)("ExisteNif") = True Then
                    'True=>Existe  False => No existe
                    bRetVal = True
                    If Me.m_frmFichaEncargante.WinRadioPersona.Checked Then
                        Me.m_frmFichaEncargante.ucDatosPersona.WinTextBoxNIF.Focus()
                    ElseIf Me.m_frmFichaEncargante.WinRadioOrganismo.Checked Then
                        Me.m_frmFichaEncargante.ucDatosOrganismo.WinTextBoxNIF.Focus()
                    End If
                    ' For a person, or in TORNERA, an existing NIF is simply reported as
                    ' an error.
                    If Not (ComponentesDeServidor.Constantes.TORNERA) AndAlso Me.m_frmFichaEncargante.WinRadioOrganismo.Checked AndAlso Not (dDatosEnc.Tables("EntidadesDelegadas") Is Nothing) Then
                        ' The delegated entities of the existing NIF are bound and the combo is
                        ' made mandatory. The next Accept then skips this check and asks for a
                        ' delegated entity instead.
                        Me.CargaComboEntidadesDelegadas(dDatosEnc.Tables("EntidadesDelegadas"))
                        Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageIndicarEntidadPadre"))
                        Me.m_frmFichaEncargante.ucDatosOrganismo.comboNifDelegado.Focus()
                    Else
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextExisteNif"))
                    End If
                End If
            End If

            ' bRetVal is False unless the NIF was found, so a missing NIF lets the save go ahead.
            Return bRetVal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

End Class
