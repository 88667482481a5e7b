' Attaches architects to one document of a case file: finds one, shows their data and warnings,
' takes their functions and share, and saves the assignment on the server. Both search paths end
' in DataSelected, whose MostrarColegiado fetches m_dSetDatosColegiado. The control loaders, the
' function pickers and AñadirColegiadoEnDocumento all read that DataSet, which is disposed
' whenever the architect is replaced or rejected. Accept validates, saves and clears the form for
' the next architect, while the photo downloads on a background thread. Most methods log
' unexpected exceptions remotely and throw LogSavedException, passing one already thrown straight
' on so each error is logged once.
Option Strict Off
Option Explicit On

Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.UtilityForms
Imports Generic.ServiceComponents.Utilities
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad

''' <summary>
''' Holds the behaviour of FormFichaColegiadosDocumento, which it reaches through m_frm. Its Friend
''' methods are named after that form's controls and events and are the entry points the form calls,
''' while the Private ones share the state kept in the fields below.
''' </summary>
Public Class FormFichaColegiadosDocumentoCode

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Tab title built by EstablecerTituloSolapa from the localized 'TextAltaColegiado' text and
    ''' the case file code. It is rebuilt on every ChangeLanguage call and copied into the form's
    ''' caption.
    ''' </summary>
    Public TituloSolapa As String

    ''' <summary>
    ''' Created anew for each advanced search. Because the field is WithEvents, assigning a new
    ''' instance detaches the handlers below from the previous one and attaches them to the new one,
    ''' so only the latest search can deliver FormShow or DataSelected.
    ''' </summary>
    Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada

    ''' <summary>
    ''' Number of assignments saved while this form has been open. Cancel reads it in
    ''' TORNERA.
    ''' </summary>
    Private m_iColsIntroducidos As Byte
    ''' <summary>
    ''' Functions the current document allows, as returned by Utilidades.ObtenerFunciones and
    ''' replaced on each call to ObtenerFunciones. The function picker offers these rows, and in
    ''' TORNERA Accept looks in it for the DirectorObra function.
    ''' </summary>
    Private m_dTableFunciones As DataTable
    Private m_frm As FormFichaColegiadosDocumento
    ''' <summary>
    ''' Architect whose photo is fetched and whose id drives the server fetch in MostrarColegiado.
    ''' LimpiarForm sets it to -1, and DataSelected and the Load auto-selection set it to the chosen
    ''' id. CargaDatosPersonaEnControles later overwrites it with id_colegiado_actual from the
    ''' fetched data. The photo thread compares its own copy against this field before touching the
    ''' picture box.
    ''' </summary>
    Private m_iIdColegiado As Integer
    ''' <summary>
    ''' Case file and document the architects are added to. They are fixed by the constructor and
    ''' passed to every server call that reads or writes the assignment.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' Server data for the architect on display, with tables such as Colegiados, Documento,
    ''' ColegiadoEnDocumento, Entidades, Personas, Organismos, the Info warning tables and
    ''' ColegiadosSociedad. It is Nothing until an architect is chosen, and several methods then
    ''' fall back to the current date instead of the document's entry date.
    ''' </summary>
    Private m_dSetDatosColegiado As DataSet
    ''' <summary>
    ''' Holds the localized TIPOS_Organismos table that backs the organism type combo.
    ''' CargaComboTipos drops any earlier copy of that table before loading it again.
    ''' </summary>
    Private m_dSetTipos As DataSet
    Private m_sCodigoExpediente As String
    ''' <summary>
    ''' True while no architect is loaded. Only CargaComboTipos reads it: true limits the organism
    ''' type combo to a fixed set of types and enables it, while false lists every type and locks
    ''' the combo. MostrarColegiado clears it, and the clear menu and the rejection paths in
    ''' CargarDatosColegiadoEnControles set it.
    ''' </summary>
    Private m_bEsNuevoColegiado As Boolean

    Private m_iWizardEncIdColegiado As Integer

    ''' <summary>
    ''' Language the combos were last loaded in, with m_bLenguajeCargado marking whether they were
    ''' loaded at all. ChangeLanguage compares both so it can skip reloading when nothing changed.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Results dialog currently open for a simple or advanced search. It is stored before the
    ''' dialog is shown so that DataSelected, firing while the dialog is still modal, can hide,
    ''' close and dispose it.
    ''' </summary>
    Private WithEvents m_frmResultadosBusqueda As FormResultados
    Private WithEvents m_oFormWizardRepresentantes As Generic.UtilityForms.FormWizard

    ''' <summary>
    ''' Comma-separated ids of the chosen functions, sent as they are to
    ''' DardeAltaColegiadoDeDocumento. For example, picking rows with ids 7 and 9 in the function
    ''' picker leaves "7,9". FuncionesIniciales resets it, and ObtenerFunciones sets a single id
    ''' when only one function exists.
    ''' </summary>
    Private m_iIdsFunciones As String

#Region "Constantes"
    ''' <summary>
    ''' Resource key of the not-available bitmap shown when the form is cleared or no photo can be
    ''' downloaded.
    ''' </summary>
    Const KEY_IMG_NO_DISPONIBLE As String = "imgFotoNoDisponiblePequena"
    Const KEY_FUNCION_AUTOR_DIRECTOR As Integer = 0
#End Region

    ''' <summary>
    ''' Only stores the ids and the case file code and prepares defaults. Nothing is read from the
    ''' server or shown until Load and ChangeLanguage run.
    ''' </summary>
    Friend Sub New(ByVal m_frm As FormFichaColegiadosDocumento, _
                   ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal sCodigoExpediente As String)
        Try
            Me.m_frm = m_frm
            Me.m_iIdExpediente = iIdExpediente
            Me.m_iIdDocumento = iIdDocumento
            Me.m_sCodigoExpediente = sCodigoExpediente
            CommonInit()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, so the callers
            ' above, which rethrow that type untouched, do not log it a second time. The same
            ' two-branch pattern closes most methods in this class.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts the instance in new-architect mode with an empty DataSet for the type tables. It
    ''' records the current language but leaves m_bLenguajeCargado false, so the first
    ''' ChangeLanguage still loads the combos.
    ''' </summary>
    Private Sub CommonInit()
        Try
            Me.m_dSetTipos = New DataSet

            Me.m_bEsNuevoColegiado = True

            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '
    'Form: Actuaciones (Ficha de Colegiado)
    '
    Friend Sub FormFichaColegiadosDocumento_Load()
        ' Prepares the form when it first shows. It applies defaults and selection mode, then
        ' shows or hides the check boxes according to TORNERA and to whether the document is
        ' mandatory. It loads the initial functions and may load an architect straight away when
        ' GetArqAutorizados returns exactly one row marked as owner.
        Dim iIdColegiado As Integer
        Dim oFilaColegiado As DataRow
        Dim oDTableResultadoFunciones As DataTable
        Dim oDSetDatosColegiado As DataTable
        Dim objDocumento As New Documento
        Dim iCuentaArquitectos As Integer
        Dim objArquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim bExisteEstatusActivo As Boolean
        Try

            SeleccionarValoresPorDefectoEnComponentes()
            m_frm.PanelBusquedaSencillaColegiados.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

            ModoSeleccion()

            ' Outside TORNERA the compatibility and voluntary-document boxes are hidden, and the
            ' signers box takes the compatibility box's place. In TORNERA the voluntary box is
            ' hidden only for a mandatory document. A failure of that check shows the
            ' 'TextMessageFaltanTipos' error and closes and disposes the form.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_frm.WinCheckBoxCompatibilidad.Visible = False
                m_frm.WinCheckBoxColegiadosFirmantes.Top = m_frm.WinCheckBoxCompatibilidad.Top
                m_frm.WinCheckBoxDocVoluntario.Visible = False
            Else
                Try
                    If (objDocumento.bDocumentoObligatorio(m_iIdExpediente, m_iIdDocumento)) Then
                        m_frm.WinCheckBoxDocVoluntario.Visible = False
                        m_frm.WinCheckBoxColegiadosFirmantes.Top = m_frm.WinCheckBoxDocVoluntario.Top
                    End If
                Catch ex As Exception
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTipos"))
                    Me.m_frm.Close()
                    Me.m_frm.Dispose()
                End Try
            End If
            m_frm.buttonFuncionesold.Text = "..."
            ' At this point m_dSetDatosColegiado is still Nothing, so FuncionesIniciales chooses
            ' the function set by today's date.
            FuncionesIniciales()
            m_frm.wincomboFuncion.Visible = False

            ' Counts rows whose espropietario is "1" and keeps the last one's id. Each row
            ' returned by GetSociedadesDeColegiado is then checked with DameEstatusColegial, and a
            ' first status row other than BAJA sets bExisteEstatusActivo, which stops the preload.
            ' With no society rows the loop does nothing and the architect is shown. A failure
            ' anywhere in this block is ignored and Load goes on.
            Try
                'Si el colegiado en sesión es el único arquitecto autorizado se le mostrará ya en alta.
                oDSetDatosColegiado = objArquitecto.GetArqAutorizados().Tables(0)

                For Each oFilaColegiado In oDSetDatosColegiado.Rows
                    If oFilaColegiado("espropietario") = "1" Then
                        iIdColegiado = oFilaColegiado("id_colegiado")
                        iCuentaArquitectos = iCuentaArquitectos + 1
                    End If
                Next

                ' The preload needs exactly one owner row and a nonzero id, and the architect must
                ' not already be on the document. With two owners, or none, nothing is preloaded.
                If iCuentaArquitectos = 1 And iIdColegiado <> 0 Then
                    If Not objDocumento.ExisteColegiadoEnDocumento(m_iIdExpediente, m_iIdDocumento, iIdColegiado) Then
                        oDSetDatosColegiado = objArquitecto.GetSociedadesDeColegiado(iIdColegiado)

                        For Each oFilaColegiado In oDSetDatosColegiado.Rows
                            'Comprobamos si están dados de alta y dados de baja
                            oDTableResultadoFunciones = objArquitecto.DameEstatusColegial(oFilaColegiado("arq_colegiados.id_colegiado")).Tables("Estatus_Colegial")
                            If oDTableResultadoFunciones.Rows.Count > 0 Then
                                'Si el colegiado está dado de baja por sancion o voluntariamente no pueden ejercer
                                If oDTableResultadoFunciones.Rows(0)("id_estatus_colegial") <> CType(ComponentesDeServidor.Constantes.TiposEstatusColegial.BAJA, ComponentesDeServidor.Constantes.TiposEstatusColegial) Then
                                    bExisteEstatusActivo = True
                                End If
                            End If
                        Next

                        If Not bExisteEstatusActivo Then
                            ' The field is set before MostrarColegiado because the fetch inside it
                            ' reads m_iIdColegiado, not its parameter.
                            Me.m_iIdColegiado = iIdColegiado
                            MostrarColegiado(Me.m_iIdColegiado)
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try

            ' The functions button is painted in the mandatory-field colour. The
            ' collection-management combo and its label are hidden, yet the combo keeps the value
            ' CargaComboTipos selects, and ComprobarCamposObligatorios and
            ' AñadirColegiadoEnDocumento still read it.
            m_frm.buttonFunciones.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorTextboxMandatory)
            m_frm.buttonFuncionesold.Refresh()
            m_frm.wincomboGestionCobro.Visible = False
            m_frm.labelGestionCobro.Visible = False

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objArquitecto = Nothing
            objDocumento = Nothing
        End Try
    End Sub

    'Propiedades

    Friend Sub InitWXPContextMenu()
        ' Builds a context menu group holding one menu titled by 'TextGeneral'. That menu has a
        ' single item, 'TextLimpiarFormulario', which calls MenuLimpiarForm. The group and the
        ' item are kept on the form.
        Try
            m_frm.WXPcontextMenuGroup = New WinXPContextMenuGroup
            Dim oWXPmenu As New WinXPContextMenu

            'Elementos del menú
            oWXPmenu.ResourceKeyForText = "TextGeneral"
            m_frm.WinMenuLimpiarForm = oWXPmenu.AddMenuItem("TextLimpiarFormulario", AddressOf MenuLimpiarForm)

            m_frm.WXPcontextMenuGroup.AddContextMenu(oWXPmenu)
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns to new-architect mode before clearing, so the next combo load offers the restricted
    ''' organism types again. LimpiarForm itself leaves that flag alone.
    ''' </summary>
    Friend Sub MenuLimpiarForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_bEsNuevoColegiado = True
            LimpiarForm()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry point that only delegates to VerExpedientesColegiadoMunicipio inside the usual
    ''' logging wrapper.
    ''' </summary>
    Friend Sub MenuVerExpedientesColegiadoMunicipio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            VerExpedientesColegiadoMunicipio()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the first page of 25 case files matching DameFiltroConsulta, in the
    ''' current language, with EstadoBaja.NOFILTER. The count, ordering column and ordering
    ''' direction variables are read after the call, so they act as its outputs. One result goes
    ''' straight to the form's LevantarElementosSeleccionados, more open a tabbed results grid, and
    ''' none shows 'TextNoExistenExpDeOrganismo'.
    ''' </summary>
    Private Sub VerExpedientesColegiadoMunicipio()
        Dim iCuentaResultados As Integer
        Dim objFiltrosPredefinidosServidor As SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim dTableResultadosSinColumnasBasicas As DataTable

        Dim iColumnaOrdenacion As Integer = -1
        Dim iTipoOrdenacion As Generic.ServiceComponents.Utilities.DataOrdering
        Dim ResultadosBusqueda As FormResultados
        Dim sFiltro As String
        Dim dColumnasBasicas As ArrayList

        Try

            objFiltrosPredefinidosServidor = New SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor
            sFiltro = DameFiltroConsulta()
            dTableResultadosSinColumnasBasicas = objFiltrosPredefinidosServidor.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion _
                                                                            (iCuentaResultados, _
                                                                            ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes, _
                                                                            sFiltro, _
                                                                            25, _
                                                                            1, _
                                                                            (CType(ResourcesPool.ActualLanguage, Integer)), _
                                                                            iColumnaOrdenacion, _
                                                                            iTipoOrdenacion, _
                                                                            sqlHelper.EstadoBaja.NOFILTER, _
                                                                            True, _
                                                                            True)


            If iCuentaResultados > 0 Then
                ' A single match skips the grid and is handed over as a one-row list, the same
                ' shape the grid's DataSelected event delivers.
                If iCuentaResultados = 1 Then
                    dColumnasBasicas = New ArrayList(1)
                    dColumnasBasicas.Add(dTableResultadosSinColumnasBasicas.Rows(0))

                    m_frm.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes, dColumnasBasicas)
                Else

                    ' The grid opens as a tab through the form's OnFormShow, with its select and
                    ' search buttons hidden. Paging, printing and ordering go to the shared
                    ' handlers in Entidades.Utilidades, and a row chosen in the grid reaches
                    ' LevantarElementosSeleccionados just like the single-match case.
                    ResultadosBusqueda = New FormResultados

                    ResultadosBusqueda.oWinPaginationDataGrid.OrderingColumn = iColumnaOrdenacion
                    ResultadosBusqueda.oWinPaginationDataGrid.OrderingDirection = iTipoOrdenacion
                    ResultadosBusqueda.Consulta = sFiltro

                    ResultadosBusqueda.buttonSelect.Visible = False
                    ResultadosBusqueda.buttonSearch.Visible = False

                    ResultadosBusqueda.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes
                    ResultadosBusqueda.TabbedForm = True
                    ResultadosBusqueda.MultipleSelection = False
                    ResultadosBusqueda.oWinPaginationDataGrid.RegisterCount = iCuentaResultados
                    ResultadosBusqueda.BasicColumns = ResultadosBusqueda.DameColumnasBasicas(dTableResultadosSinColumnasBasicas, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes)

                    AddHandler ResultadosBusqueda.DataSelected, AddressOf m_frm.LevantarElementosSeleccionados
                    AddHandler ResultadosBusqueda.PreviousPage, AddressOf Entidades.Utilidades.frmResultados_PaginarResultados
                    AddHandler ResultadosBusqueda.NextPage, AddressOf Entidades.Utilidades.frmResultados_PaginarResultados
                    AddHandler ResultadosBusqueda.BeforePrintPreview, AddressOf Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler ResultadosBusqueda.BeforePrint, AddressOf Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler ResultadosBusqueda.OrderByColumn, AddressOf Entidades.Utilidades.frmResultados_OrderByColumn

                    ResultadosBusqueda.Bind(dTableResultadosSinColumnasBasicas)

                    'La primera columna es la que se muestra cuando existe una select
                    'Se oculta la segunda porque es la que identifica a la entidad
                    ResultadosBusqueda.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    ResultadosBusqueda.ResourceKeyForText = "TextBusquedaExp"
                    ResultadosBusqueda.ShowBasicColumnsOnly()
                    m_frm.OnFormShow(ResultadosBusqueda, True)

                    'the first page is shown
                    ResultadosBusqueda.RowsPerPage = 25
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenExpDeOrganismo"))
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not objFiltrosPredefinidosServidor Is Nothing Then
                objFiltrosPredefinidosServidor = Nothing
            End If
        End Try
    End Sub

    Private Function DameFiltroConsulta() As String
        Try

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the visible fields to the empty state: person and organism boxes blanked, defaults
    ''' reapplied, not-available photo, no architect id, initial functions and Accept disabled. It
    ''' neither disposes m_dSetDatosColegiado nor changes m_bEsNuevoColegiado. MostrarColegiado
    ''' calls it right after fetching and before loading the controls, so the new data is painted
    ''' onto a clean form.
    ''' </summary>
    Private Sub LimpiarForm()
        Try
            With m_frm
                .UcDatosPersona1.WinCheckBoxArquitecto.Checked = False
                .UcDatosPersona1.WinCheckBoxEmpleado.Checked = False
                ' The date is reset and then unchecked, so the picker shows no birth date rather
                ' than today's.
                .UcDatosPersona1.WinDateTimePickerNacimiento.Value = DateTime.Now
                .UcDatosPersona1.WinDateTimePickerNacimiento.Checked = False
                .UcDatosPersona1.WinRadioButtonHombre.Checked = False
                .UcDatosPersona1.WinRadioButtonMujer.Checked = False
                .UcDatosPersona1.WinTextBoxNIF.Text = ""
                .UcDatosPersona1.WinTextBoxNombre.Text = ""
                .UcDatosPersona1.WinTextBoxObservaciones.Text = ""
                .UcDatosPersona1.WinTextBoxPApellido.Text = ""
                .UcDatosPersona1.WinTextBoxSApellido.Text = ""
                .UcDatosOrganismo1.WinTextBoxNIF.Text = ""
                .UcDatosOrganismo1.WinTextBoxNombre.Text = ""
                .UcDatosOrganismo1.WinTextBoxObservaciones.Text = ""
            End With

            SeleccionarValoresPorDefectoEnComponentes()
            m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Image = ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE)
            ' This must come before CargarFotoColegiado, which copies the field into the thread it
            ' starts.
            m_iIdColegiado = -1
            FuncionesIniciales()
            CargarFotoColegiado()
            m_frm.WinButtonAceptar.Enabled = False

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Equal share disables the percentage box and drops its edit mode; otherwise the box becomes
    ''' editable but not mandatory. With equal share, ComprobarCamposObligatorios skips the
    ''' percentage and AñadirColegiadoEnDocumento sends 0.
    ''' </summary>
    Friend Sub WinCheckBoxPorcentajeCheckedChanged()
        Try
            If m_frm.WinCheckBoxPorcentajeEquitativo.Checked Then
                m_frm.wintextBoxPorcentaje.Enabled = False
                m_frm.wintextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.None
            Else
                m_frm.wintextBoxPorcentaje.Enabled = True
                m_frm.wintextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.NotMandatory
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' bMostrarAviso decides whether the form actually closes. When it does, the before-close
    ''' delegate runs once and is cleared, then the finalizing delegate runs, and then the form
    ''' closes.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Dim bMostrarAviso As Boolean
        Try
            bMostrarAviso = True


            If ComponentesDeServidor.Constantes.TORNERA Then
                ' In TORNERA, closing before any architect was added asks first.
                ' Answering No keeps the form open.
                If Me.m_iColsIntroducidos = 0 Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageAniadirColegiadosAntesDeFinalizar"), MessageBoxButtons.YesNo) = DialogResult.No Then
                        m_frm.Refresh()
                        bMostrarAviso = False
                    End If
                End If
            End If

            If bMostrarAviso Then
                m_frm.Refresh()

                ' Clearing the delegate after invoking it keeps a later close from running it
                ' again. Its presence also sets the Cancel caption after each save:
                ' 'TextContinuar' while it is set, 'TextFinalizar' otherwise.
                If Not Me.m_frm.m_dlgBeforeCloseAction Is Nothing Then
                    m_frm.m_dlgBeforeCloseAction.Invoke()
                    Me.m_frm.m_dlgBeforeCloseAction = Nothing
                End If
                If Not Me.m_frm.m_dlgFinalizingAction Is Nothing Then
                    Me.m_frm.m_dlgFinalizingAction.Invoke()
                End If

                m_frm.Close()
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Enables Accept only when all of these hold: an architect is loaded with a non-empty
    ''' Colegiados table, ColegiadoEnDocumento is empty, id_entidad is above 0, and both the
    ''' compatibility and voluntary-document boxes are checked. For example, a loaded architect with
    ''' compatibility checked but the voluntary box clear leaves Accept disabled.
    ''' </summary>
    Friend Sub WinCheckBoxCompatibilidad_CheckedChanged()
        Try
            If Not m_dSetDatosColegiado Is Nothing AndAlso _
                (Not m_dSetDatosColegiado.Tables("Colegiados").Rows.Count = 0 AndAlso _
                m_dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows.Count = 0) AndAlso _
                m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_entidad") > 0 Then
                If m_frm.WinCheckBoxCompatibilidad.Checked And DirectCast(m_frm.WinCheckBoxDocVoluntario, WinCheckBox).Checked Then
                    m_frm.WinButtonAceptar.Enabled = True
                Else
                    m_frm.WinButtonAceptar.Enabled = False
                End If
            Else
                m_frm.WinButtonAceptar.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enables Accept when both the voluntary-document and compatibility boxes are checked and
    ''' disables it otherwise. Unlike the compatibility handler, it does not look at
    ''' m_dSetDatosColegiado.
    ''' </summary>
    Friend Sub WinCheckBoxDocVoluntario_CheckedChanged()
        Try
            If DirectCast(m_frm.WinCheckBoxDocVoluntario, WinCheckBox).Checked And m_frm.WinCheckBoxCompatibilidad.Checked Then
                m_frm.WinButtonAceptar.Enabled = True
            Else
                m_frm.WinButtonAceptar.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the function picker. The rule set follows the document's entry date, or today when no
    ''' architect is loaded, and ObtenerFunciones refreshes m_dTableFunciones first. The loaded
    ''' architect's type and number are passed to the picker. A Nothing result leaves the current
    ''' choice; otherwise the label and m_iIdsFunciones are rebuilt from the returned rows.
    ''' </summary>
    Friend Sub buttonFunciones_Click()
        Dim msgFunciones As String
        Dim dRowFila As DataRow
        Dim bEntradaEnVigorNuevoCalculoComplejidad As Boolean = True
        Dim itipoColegiado As ComponentesDeServidor.Constantes.TiposColegiados
        Dim separador As String
        Dim dRowsSeleccionadas As DataTable
        Try

            If Not m_dSetDatosColegiado Is Nothing Then
                bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(m_dSetDatosColegiado.Tables("Documento").Rows(0)("fecha_entrada"))
            Else
                bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(Now)
            End If

            ObtenerFunciones(bEntradaEnVigorNuevoCalculoComplejidad)

            itipoColegiado = ComponentesDeServidor.Constantes.TiposColegiados.COLEGIADO
            separador = ""

            If Not Me.m_dSetDatosColegiado Is Nothing Then
                itipoColegiado = CType(m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_tipo_colegiado"), ComponentesDeServidor.Constantes.TiposColegiados)
                ' Builds the text "  Col. " followed by id_colegiado_Actual. With no architect
                ' loaded, the type stays COLEGIADO and the text stays empty.
                separador = "  Col. " & m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_colegiado_Actual")
            End If

            dRowsSeleccionadas = Utilidades.MostrarSeleccionFunciones(bEntradaEnVigorNuevoCalculoComplejidad, m_dTableFunciones, m_frm.labelfunciones.Text, _
                                       itipoColegiado, separador, "Nombre")

            If Not dRowsSeleccionadas Is Nothing Then
                msgFunciones = ""
                Me.m_iIdsFunciones = ""

                ' Each row appends its name and id with a trailing comma. Two rows named A (id 3)
                ' and B (id 5) give "A,B," and "3,5,", which become "A,B" and "3,5" below.
                For Each dRowFila In dRowsSeleccionadas.Rows
                    msgFunciones = msgFunciones & dRowFila("Nombre") & ","
                    Me.m_iIdsFunciones &= dRowFila("tipos_documentos_funciones_colegiados.id_funcion") & ","
                Next

                ' A returned table with no rows falls back to the name "PRO" and the id 30. Both
                ' get trailing commas so the trimming below treats them like built values.
                If msgFunciones = "" Then
                    msgFunciones = "PRO,"
                    Me.m_iIdsFunciones = "30,"
                End If

                If msgFunciones <> "" Then
                    ' Trim removes only spaces, so the trailing comma is still the last character
                    ' and Substring drops it.
                    msgFunciones = msgFunciones.Trim
                    msgFunciones = msgFunciones.Substring(0, msgFunciones.Length - 1)
                    Me.m_iIdsFunciones = Me.m_iIdsFunciones.Substring(0, (Me.m_iIdsFunciones.Length - 1))
                    m_frm.labelfunciones.Text = msgFunciones
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    '
    'Method for close the form
    '
    Friend Sub CerrarForm()
        Try
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the loaded architect. Validation runs first. In TORNERA there is also a confirmation
    ''' when the document offers DirectorObra but it is not among the chosen functions, and
    ''' answering No reopens the function picker and saves nothing. Otherwise the assignment is
    ''' saved, the form is cleared for the next architect and focus moves to Cancel.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Dim bContinuar As Boolean
        Dim objDocumento As Documento
        Dim oDsetComprobaciones As DataSet
        Try
            bContinuar = True

            If ComprobarCamposObligatorios() Then

                'Comprobaciones especiales para TORNERA
                If ComponentesDeServidor.Constantes.TORNERA Then
                    If Not m_dTableFunciones Is Nothing Then
                        ' The DirectorObra row is looked up in m_dTableFunciones, and its id is
                        ' searched for as text inside the comma-separated m_iIdsFunciones.
                        If Not m_dTableFunciones.Select("Tipos_documentos_funciones_colegiados.id_funcion=  " & _
                                                         CStr(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.DirectorObra)).Length = 0 Then

                            If Not (Me.m_iIdsFunciones.Contains(CStr(m_dTableFunciones.Select("Tipos_documentos_funciones_colegiados.id_funcion=  " & _
                                                         CStr(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.DirectorObra))(0)("Tipos_documentos_funciones_colegiados.id_funcion")))) Then

                                objDocumento = New Documento
                                oDsetComprobaciones = New DataSet

                                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageSinDirectorObraEnEncargoEdificacion"), MessageBoxButtons.YesNo) = DialogResult.No Then
                                    m_frm.Refresh()
                                    bContinuar = False
                                    buttonFunciones_Click()
                                End If
                            End If
                        End If
                    End If
                End If

                If bContinuar Then
                    ' Saving comes before LimpiarForm because AñadirColegiadoEnDocumento reads the
                    ' equal-share box, the percentage and m_iIdsFunciones, all of which the clear
                    ' resets.
                    AñadirColegiadoEnDocumento()
                    LimpiarForm()
                    m_frm.WinButtonCancelar.Focus()
                    m_frm.WinButtonAceptar.Enabled = False
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objDocumento = Nothing
            oDsetComprobaciones = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the picture box's current image, the not-available one included, enlarged in a modal
    ''' FormFoto styled with the shared style.
    ''' </summary>
    Friend Sub UcDatosPersona1_FotoClick()
        Try
            Dim FormFoto As New Entidades.FormFoto(m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Image, _
                                        224, 296, False)
            FormFoto.ApplyStyle(Constantes.oEstilo)
            FormFoto.ShowDialog()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the title from the current language's text, so ChangeLanguage calls it on every
    ''' language change.
    ''' </summary>
    Friend Sub EstablecerTituloSolapa()
        Try
            Me.TituloSolapa = ResourcesPool.GetString("TextAltaColegiado") & " " & m_sCodigoExpediente
            m_frm.Text = Me.TituloSolapa
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    'Objetivo: Muestra los resultados de búsqueda
    'Parámetros de entrada: Datatable, resultados de búsqueda, iEntidad, tipo de la entidad
    Friend Sub PanelBusquedaSencillaColegiados_ResultadosDisponibles( _
                        ByVal dTablaResultados As DataTable, _
                        ByVal iCuentaResultados As Integer, _
                        ByVal dColumnasBasicas As ArrayList, _
                        ByVal sFiltro As String, _
                        ByVal iColumnaOrdenacion As Integer, _
                        ByVal iTipoOrdenacion As Generic.ServiceComponents.Utilities.DataOrdering)
        ' Shows the outcome of a simple search. No rows gives 'TextBusquedaSinResultados', and one
        ' row is handed to DataSelected without a dialog. More rows open a modal, non-tabbed
        ' FormResultados for architects with 25 rows per page, the panel's query, the filter text,
        ' paging handlers and Escape to close. ShowDialog returns once DataSelected closes it or
        ' the user dismisses it.
        Try
            If iCuentaResultados = 0 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBusquedaSinResultados"))
            Else

                'Si solo hay un colegiado no hace falta mostrarlo
                If iCuentaResultados = 1 Then
                    ' With a single match no results dialog exists, so
                    ' CerrarFormularioDeResultadosDeBusqueda finds nothing to close and the search
                    ' text stays in the panel.
                    Dim ocolegiados As New ArrayList(1)
                    ocolegiados.Add(dTablaResultados.Rows(0))
                    DataSelected(m_frm.PanelBusquedaSencillaColegiados.EntidadABuscar, ocolegiados)
                Else
                    Dim m_Resultados As FormResultados

                    m_Resultados = New FormResultados

                    m_Resultados.oWinPaginationDataGrid.OrderingColumn = iColumnaOrdenacion
                    m_Resultados.oWinPaginationDataGrid.OrderingDirection = iTipoOrdenacion
                    ' Stored before ShowDialog because DataSelected runs while the dialog is still
                    ' open and closes it through this field.
                    Me.m_frmResultadosBusqueda = m_Resultados

                    m_Resultados.Consulta = m_frm.PanelBusquedaSencillaColegiados.Consulta

                    m_Resultados.buttonSearch.Visible = True

                    m_Resultados.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
                    m_Resultados.TabbedForm = False
                    m_Resultados.MultipleSelection = False
                    m_Resultados.oWinPaginationDataGrid.RegisterCount = iCuentaResultados
                    m_Resultados.BasicColumns = m_Resultados.DameColumnasBasicas(dTablaResultados, m_Resultados.EntidadABuscar)

                    AddHandler m_Resultados.DataSelected, AddressOf DataSelected
                    AddHandler m_Resultados.PreviousPage, AddressOf Entidades.Utilidades.frmResultados_PaginarResultados
                    AddHandler m_Resultados.NextPage, AddressOf Entidades.Utilidades.frmResultados_PaginarResultados
                    AddHandler m_Resultados.BeforePrintPreview, AddressOf Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler m_Resultados.BeforePrint, AddressOf Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler m_Resultados.OrderByColumn, AddressOf Entidades.Utilidades.frmResultados_OrderByColumn

                    m_Resultados.Bind(dTablaResultados)

                    'La primera columna es la que se muestra cuando existe una select
                    'Se oculta la segunda porque es la que identifica a la entidad
                    m_Resultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    m_Resultados.ResourceKeyForText = "TextBusquedaColegiados"
                    m_Resultados.ShowBasicColumnsOnly()
                    EstablecerAspectoFormularioResultados(m_Resultados)
                    m_Resultados.ChangeLanguage(ResourcesPool.Manager)
                    m_Resultados.labelFilter.Text = sFiltro


                    'se muestra la primera pagina
                    m_Resultados.RowsPerPage = 25

                    'Esta asignación debe estar situada antes del código que tenga la función DataSelected
                    AddHandler Me.m_frmResultadosBusqueda.KeyDown, AddressOf m_frmResultadosBusqueda.CerrarPulsandoEscapeKeyDown

                    m_Resultados.ShowDialog()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, New String() {dTablaResultados.ToString, CStr(iCuentaResultados), dColumnasBasicas.ToArray.ToString, sFiltro})
            Throw New LogSavedException
        End Try
    End Sub

    ' Objetivo: Recoge el registro seleccionado en el formulario de búsqueda
    'Parámetros de entrada: Entidad y resultado de búsqueda
    Private Sub DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                             ByVal DataRowsCollection As ArrayList)
        ' Common end of both search paths. It takes the first selected row only, reads its
        ' id_colegiado into m_iIdColegiado, loads that architect and then closes the results
        ' dialog if one is stored. An empty collection makes Item(0) throw, which is logged like
        ' any other failure.
        Dim filaColegiado As DataRow
        Dim oDocumento As Documento

        Try

            filaColegiado = CType(DataRowsCollection.Item(0), DataRow)
            Me.m_iIdColegiado = CType(filaColegiado.Item("id_colegiado"), Integer)
            MostrarColegiado(m_iIdColegiado)
            CerrarFormularioDeResultadosDeBusqueda()

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, New String() {CStr(iEntidad), DataRowsCollection.ToString})
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the shown architect. It disposes any previous DataSet, fetches
    ''' DameColegiadoEnDocumento for this case file and document, leaves new-architect mode, clears
    ''' the form, loads the controls and refreshes the functions. The fetch reads the field rather
    ''' than the parameter, and both callers set the field first. The fetch must also precede
    ''' LimpiarForm, which resets the field to -1.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)
        Dim objDocumento As Documento

        Try

            If Not m_dSetDatosColegiado Is Nothing Then
                m_dSetDatosColegiado.Dispose()
                m_dSetDatosColegiado = Nothing
            End If

            objDocumento = New Documento
            m_dSetDatosColegiado = objDocumento.DameColegiadoEnDocumento(m_iIdColegiado, m_iIdExpediente, m_iIdDocumento)

            Me.m_bEsNuevoColegiado = False

            ' LimpiarForm runs after the fetch, so FuncionesIniciales inside it already sees the
            ' new document's entry date and work group.
            LimpiarForm()
            CargarDatosColegiadoEnControles()
            ' ObtenerFunciones is passed True whatever the document's date. When it yields one
            ' function, that function is preselected.
            ObtenerFunciones(True)

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objDocumento = Nothing
        End Try
    End Sub

    'Objetivo: Mostrar el formulario de búsqueda avanzada
    'Parámetros de entrada: entidad a buscar
    Friend Sub PanelBusquedaSencillaColegiados_MostrarBusquedaAvanzada(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        ' Opens the advanced search for the given entity as the connected user. Its results come
        ' back through the FormShow and DataSelected handlers below.
        Try
            oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(m_frm, iEntidad, EstadoDeUsuario.UsuarioConectado)
            oGestorBusquedaAvanzada.MostrarFiltros()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, New String() {CStr(iEntidad)})
            Throw New LogSavedException
        End Try
    End Sub

    'Objetivo: Mostrar el formulario de resultados de búsqueda cuando se elige Búsqueda Avanzada 
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow
        ' The advanced search supplies a ready FormResultados. It is stored so DataSelected can
        ' close it, given the same look as the simple-search dialog and shown modally.
        Try
            Me.m_frmResultadosBusqueda = CType(form, FormResultados)

            EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)

            m_frmResultadosBusqueda.ShowDialog()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Objetivo: Trasladar el resultado seleccionado
    'Parámetros de entrada entidad elegida y resultados de búsqueda
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                                     ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        ' Routes an advanced-search choice through the same DataSelected as the simple search, so
        ' both paths load the architect and close the stored dialog the same way.
        Try
            DataSelected(iEntidadBuscable, DataRowsCollection)
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Objetivo: Cerrar el formulario de búsqueda de resultados
    Private Sub CerrarFormularioDeResultadosDeBusqueda()
        ' Does nothing when no dialog is stored, as after a single-match search. Otherwise the
        ' dialog is hidden, closed, disposed and forgotten, and the panel's search text is
        ' cleared.
        Try
            If Not Me.m_frmResultadosBusqueda Is Nothing Then
                ' Es obligatorio ocultarlo, porque si no se ocultase, el formulario
                ' permanece de manera invisible
                Me.m_frmResultadosBusqueda.Hide()
                Me.m_frmResultadosBusqueda.Close()
                Me.m_frmResultadosBusqueda.Dispose()
                Me.m_frmResultadosBusqueda = Nothing
                'Borra lo que queda en el filtro de texto cuando se devuelve el resultado al formulario.
                m_frm.PanelBusquedaSencillaColegiados.LimpiarTextoBusqueda()
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Makes results dialogs a centred, resizable tool window that has no minimize or maximize
    ''' buttons and closes on Escape.
    ''' </summary>
    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)
        Try
            frmResultados.FormBorderStyle = FormBorderStyle.SizableToolWindow
            frmResultados.StartPosition = FormStartPosition.CenterScreen
            frmResultados.MaximizeBox = False
            frmResultados.MinimizeBox = False
            frmResultados.CerrarPulsandoEscape = True
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Closes the sending results dialog on Escape, hiding it first as
    ''' CerrarFormularioDeResultadosDeBusqueda does. The sender must be a FormResultados, or the
    ''' cast fails and the failure is logged.
    ''' </summary>
    Public Sub CerrarPulsandoEscapeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Escape Then
                Dim sender1 As FormResultados = CType(sender, FormResultados)
                sender1.Hide()
                sender1.Close()
                sender1.Dispose()
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, New String() {sender.ToString, CStr(e.KeyCode)})
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Paints the loaded architect and decides Accept. An architect whose Colegiados row has
    ''' SocAnterior set, or who is already on the document, gets a message and is dropped:
    ''' new-architect mode, cleared form, disposed DataSet. Otherwise the organism or person data,
    ''' the percentage and the collection mode are shown, and Accept follows the compatibility box.
    ''' Warnings are collected while Accept is enabled. ChangeLanguage also calls this method, and
    ''' with no DataSet it changes nothing.
    ''' </summary>
    Private Sub CargarDatosColegiadoEnControles()

        Dim sCadena As String

        Dim i As Integer
        Dim sCadenaIncompatibilidades As String
        Dim sCadenaSanciones As String
        Dim sCadenaAvisos As String
        Dim iMostrarAceptar As Boolean = True

        Try
            If Me.m_dSetDatosColegiado IsNot Nothing AndAlso _
                Not Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count = 0 AndAlso _
                Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("SocAnterior") Then

                m_frm.WinButtonAceptar.Enabled = False

                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageIndicarSociedadProfesionalOMultidisciplinar"))

                Me.m_bEsNuevoColegiado = True
                LimpiarForm()

                If Not Me.m_dSetDatosColegiado Is Nothing Then
                    Me.m_dSetDatosColegiado.Dispose()
                    Me.m_dSetDatosColegiado = Nothing
                End If

                iMostrarAceptar = False
            End If

            If Not Me.m_dSetDatosColegiado Is Nothing AndAlso Me.m_dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextColegiadoYaExisteParaDocumento"))

                Me.m_bEsNuevoColegiado = True
                LimpiarForm()

                If Not Me.m_dSetDatosColegiado Is Nothing Then
                    Me.m_dSetDatosColegiado.Dispose()
                    m_dSetDatosColegiado = Nothing
                End If

                iMostrarAceptar = False
            End If

            If iMostrarAceptar Then

                If Not m_dSetDatosColegiado Is Nothing Then

                    ' The Organismos table is preferred, and the Personas table is used only when
                    ' there is no organism row. The lookup of "personas" in lower case still finds
                    ' the Personas table, because table names are matched without case when only
                    ' one table fits.
                    If Not Me.m_dSetDatosColegiado.Tables("Entidades") Is Nothing Then
                        If Not Me.m_dSetDatosColegiado.Tables("Organismos") Is Nothing AndAlso _
                           Me.m_dSetDatosColegiado.Tables("Organismos").Rows.Count > 0 Then
                            m_frm.UcDatosPersona1.Visible = False
                            m_frm.UcDatosOrganismo1.Visible = True
                            CargaDatosOrganismoEnControles()
                        ElseIf Not Me.m_dSetDatosColegiado.Tables("Personas") Is Nothing AndAlso _
                           Me.m_dSetDatosColegiado.Tables("personas").Rows.Count > 0 Then
                            m_frm.UcDatosPersona1.Visible = True
                            m_frm.UcDatosOrganismo1.Visible = False
                            CargaDatosPersonaEnControles()
                        End If
                    End If

                    If Not Me.m_dSetDatosColegiado.Tables("ColegiadoEnDocumento") Is Nothing Then
                        CargaPorcentajeEnControles()
                    End If

                    ' The collection combo is set only from a non-null first value of
                    ' GestionCobro; otherwise it keeps its default.
                    If m_dSetDatosColegiado.Tables("GestionCobro").Rows.Count > 0 Then
                        If Not m_dSetDatosColegiado.Tables("GestionCobro").Rows(0)(0) Is System.DBNull.Value Then
                            m_frm.wincomboGestionCobro.SelectedValue = Me.m_dSetDatosColegiado.Tables("GestionCobro").Rows(0)(0)
                        End If
                    End If

                    If Me.m_dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextColegiadoYaExisteParaDocumento"))
                        m_frm.WinButtonAceptar.Enabled = False
                    Else
                        ' Accept becomes enabled only when compatibility is already checked.
                        ' Otherwise it keeps its state, which after MostrarColegiado is disabled
                        ' by LimpiarForm.
                        If m_frm.WinCheckBoxCompatibilidad.Checked Then
                            m_frm.WinButtonAceptar.Enabled = True
                        End If
                    End If

                    ' Warnings are collected only while Accept is enabled. Outside TORNERA they
                    ' come as separate messages for incompatibilities, sanctions and notes,
                    ' followed by one combined status message. TORNERA uses the block further
                    ' down.
                    If m_frm.WinButtonAceptar.Enabled Then
                        If Not ComponentesDeServidor.Constantes.TORNERA Then
                            'Se muestran diferentes avisos
                            If Me.m_dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows.Count > 0 Then
                                ' Each Descripcion is joined with ", " and the last two characters
                                ' are cut: rows X and Y give "X, Y, " and then "X, Y".
                                For i = 0 To m_dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows.Count - 1
                                    sCadenaIncompatibilidades = sCadenaIncompatibilidades & m_dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows(i)("Descripcion").ToString & ", "
                                Next

                                If sCadenaIncompatibilidades.Trim <> "" Then
                                    sCadenaIncompatibilidades = sCadenaIncompatibilidades.Substring(0, sCadenaIncompatibilidades.Length - 2)
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextIncompatibilidadesColegiado") & ": " & sCadenaIncompatibilidades)

                                End If
                            End If

                            If Me.m_dSetDatosColegiado.Tables("InfoSanciones").Rows.Count > 0 Then
                                For i = 0 To m_dSetDatosColegiado.Tables("InfoSanciones").Rows.Count - 1
                                    sCadenaSanciones = sCadenaSanciones & m_dSetDatosColegiado.Tables("InfoSanciones").Rows(i)("Descripcion").ToString & ", "
                                Next

                                If sCadenaSanciones.Trim <> "" Then
                                    sCadenaSanciones = sCadenaSanciones.Substring(0, sCadenaSanciones.Length - 2)
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSancionesColegiado") & ":" & sCadenaSanciones)

                                    ' ModoSeleccion disables Accept, so an architect with
                                    ' sanctions is left with Accept disabled while the remaining
                                    ' warnings are still shown.
                                    ModoSeleccion()
                                End If
                            End If

                            If Me.m_dSetDatosColegiado.Tables("Infoavisos").Rows.Count > 0 Then
                                For i = 0 To m_dSetDatosColegiado.Tables("Infoavisos").Rows.Count - 1
                                    sCadenaAvisos = sCadenaAvisos & m_dSetDatosColegiado.Tables("Infoavisos").Rows(i)("Descripcion").ToString & ", "
                                Next

                                If sCadenaAvisos.Trim <> "" Then
                                    sCadenaAvisos = sCadenaAvisos.Substring(0, sCadenaAvisos.Length - 2)
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("Textobservaciones") & ":" & sCadenaAvisos)
                                End If
                            End If

                            'Se mira si el estatus colegial del colegiado es el de baja y
                            'si el estatus laboral no es el de ejerciente
                            sCadena = ""

                            ' Status lines build up in sCadena, each ending in a line break. The
                            ' checks run in this order: BAJA colegial status; a labour status
                            ' other than EJERCIENTE, split into ActivoNoEjerciente or not active;
                            ' then the economic, discount, mail and treasury checks below. The
                            ' values are compared late-bound because Option Strict is off.
                            If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_colegial") = CType(ComponentesDeServidor.Constantes.TiposEstatusColegial.BAJA, ComponentesDeServidor.Constantes.TiposEstatusColegial) Then
                                sCadena = " - " & ResourcesPool.GetString("TextMensajeColegiadoDeBaja") & vbNewLine
                            End If

                            If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") <> CType(ComponentesDeServidor.Constantes.TiposEstatusLaboral.EJERCIENTE, ComponentesDeServidor.Constantes.TiposEstatusLaboral) Then
                                If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") = CType(ComponentesDeServidor.Constantes.TiposEstatusLaboral.ActivoNoEjerciente, ComponentesDeServidor.Constantes.TiposEstatusLaboral) Then
                                    sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoActivoNoejerciente") & vbNewLine
                                Else
                                    sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoNoActivo") & vbNewLine
                                End If
                            End If

                            ' A first InfoEstatusEconomico value of 2 adds the
                            ' 'TextMensajeColegiadoMoroso' line. Any other value, or an empty
                            ' table, adds nothing.
                            If Me.m_dSetDatosColegiado.Tables("InfoEstatusEconomico").Rows.Count > 0 AndAlso Me.m_dSetDatosColegiado.Tables("InfoEstatusEconomico").Rows(0)(0) = 2 Then
                                sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoMoroso") & vbNewLine
                            End If

                            ' Any InfoDescuentosPersonales row whose identificador_descuento
                            ' equals TipoDescuentoUniversidad adds the university-agreement line.
                            If m_dSetDatosColegiado.Tables("InfoDescuentosPersonales").Select("identificador_descuento=" & CStr(ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoUniversidad) & "").GetLength(0) > 0 Then
                                sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoConvenioUniversidad") & vbNewLine
                            End If

                            ' MailVisadosTortafen must have at least one row. If it is empty,
                            ' Rows(0) throws, and the whole load is logged and ends in
                            ' LogSavedException.
                            If (m_dSetDatosColegiado.Tables("MailVisadosTortafen").Rows(0)("Mail") Is System.DBNull.Value) Then
                                sCadena &= " - " & ResourcesPool.GetString("TextMessageColegiadoSinMailVisado")
                            End If

                            'Mostramos aviso de que el tesorero ha bloqueado al colegiado para documentos.
                            'Solo ejecutamos esto para los casos distintos de TORNERA
                            If Not ComponentesDeServidor.Constantes.TORNERA Then
                                If Me.m_dSetDatosColegiado.Tables("VisadoBloqueadoTesoreria") IsNot Nothing Then
                                    If Me.m_dSetDatosColegiado.Tables("VisadoBloqueadoTesoreria").Rows.Count > 0 Then
                                        sCadena &= " - " & ResourcesPool.GetString("TextMessageColegiadoBloqueadoTesoreriaParaDocumento")
                                    End If
                                End If
                            End If

                            ' All status lines go out in a single message, and only when at least
                            ' one was added.
                            If sCadena.Trim <> "" Then
                                WinMsgForm.ShowMsg(sCadena)
                            End If
                        Else
                            ' In TORNERA the warnings come from this block instead,
                            ' and any failure inside it is swallowed. In that case Accept
                            ' keeps the state it had.
                            Try
                                ' The TORNERA status checks guard each column against DBNull. The
                                ' missing-mail line is added only when id_Estatus_habilitado is
                                ' not null. Here Accept is enabled after the message, whatever the
                                ' compatibility box says.
                                If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count <> 0 Then
                                    If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_entidad") > 0 Then
                                        sCadena = ""
                                        If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count > 0 AndAlso _
                                           Not Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_colegial") Is System.DBNull.Value Then
                                            If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_colegial") = ComponentesDeServidor.Constantes.TiposEstatusColegial.BAJA Then
                                                sCadena = " - " & ResourcesPool.GetString("TextMensajeColegiadoDeBaja") & vbNewLine
                                            End If
                                        End If

                                        If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count > 0 AndAlso _
                                            Not Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") Is System.DBNull.Value Then
                                            If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") <> ComponentesDeServidor.Constantes.TiposEstatusLaboral.EJERCIENTE Then
                                                If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") = ComponentesDeServidor.Constantes.TiposEstatusLaboral.ActivoNoEjerciente Then
                                                    sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoActivoNoejerciente") & vbNewLine
                                                Else
                                                    sCadena = sCadena & " - " & ResourcesPool.GetString("TextMensajeColegiadoNoActivo") & vbNewLine
                                                End If
                                            End If
                                        End If

                                        If Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count > 0 AndAlso _
                                            Not Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_habilitado") Is System.DBNull.Value Then
                                            If Me.m_dSetDatosColegiado.Tables("MailVisadosTortafen").Rows(0)("Mail") Is System.DBNull.Value Then
                                                sCadena &= " - " & ResourcesPool.GetString("TextMessageColegiadoSinMailVisado")
                                            End If
                                        End If

                                        If sCadena.Trim <> "" Then
                                            WinMsgForm.ShowMsg(sCadena)
                                        End If
                                        m_frm.WinButtonAceptar.Enabled = True
                                    Else
                                        ' An architect without a positive id_entidad gets
                                        ' 'TextMessageColegiadoNoSincronizadoEnDocumento', Accept
                                        ' is disabled and the whole form is closed.
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoSincronizadoEnDocumento"))
                                        m_frm.WinButtonAceptar.Enabled = False
                                        m_frm.Refresh()
                                        m_frm.Close()
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reloads m_dTableFunciones for the document. The work group, municipal authorization and
    ''' phase are read from the first Documento row only when the group is not null; otherwise all
    ''' three stay at their zero defaults. When exactly one function comes back, it is written to
    ''' the label and m_iIdsFunciones. With several, the previous choice stays.
    ''' </summary>
    Private Sub ObtenerFunciones(ByVal bActivarTrabajos As Boolean)
        Dim oCacheBDCliente As New CacheBDCliente
        Dim dSetFunciones As DataSet

        Dim itipoGrupo As ComponentesDeServidor.Constantes.tiposGrupostematicos
        Dim itipoAutorizacion As ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal
        Dim iTipoFase As Integer

        dSetFunciones = New DataSet

        Try
            Dim dFechaEntrada As Date = Now
            If Not m_dSetDatosColegiado Is Nothing Then
                dFechaEntrada = m_dSetDatosColegiado.Tables("documento").Rows(0)("fecha_entrada")

                If Not m_dSetDatosColegiado.Tables("documento").Rows(0)("id_tipo_grupo_obra") Is System.DBNull.Value Then
                    itipoGrupo = m_dSetDatosColegiado.Tables("documento").Rows(0)("id_tipo_grupo_obra")
                    itipoAutorizacion = m_dSetDatosColegiado.Tables("documento").Rows(0)("id_tipo_autorizacion_municipal")
                    iTipoFase = m_dSetDatosColegiado.Tables("documento").Rows(0)("id_tipo_fase")
                End If
            End If
            m_dTableFunciones = Utilidades.ObtenerFunciones(bActivarTrabajos, itipoGrupo, itipoAutorizacion, iTipoFase)

            If m_dTableFunciones.Rows.Count = 1 Then
                m_frm.labelfunciones.Text = m_dTableFunciones.Rows(0)("Nombre")
                Me.m_iIdsFunciones = m_dTableFunciones.Rows(0)("Tipos_documentos_Funciones_colegiados.id_funcion")
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first Entidades and Personas rows into the person panel. A missing row or a
    ''' DBNull value blanks the box or unchecks the date. Gender shows only the matching radio
    ''' button for "H" or "M", and any other value leaves both unchecked. The employee and architect
    ''' boxes appear only when their flag is set, and the signers box is hidden for persons.
    ''' </summary>
    Private Sub CargaDatosPersonaEnControles()
        Dim FilaEntidad As DataRow
        Dim FilaPersona As DataRow
        Dim bExisteEntidad As Boolean
        Dim bExistePersona As Boolean

        Try
            If Me.m_dSetDatosColegiado.Tables("Entidades").Rows.Count > 0 Then
                FilaEntidad = Me.m_dSetDatosColegiado.Tables("Entidades").Rows(0)
                bExisteEntidad = True
            Else
                bExisteEntidad = False
            End If

            If Me.m_dSetDatosColegiado.Tables("Personas").Rows.Count > 0 Then
                FilaPersona = Me.m_dSetDatosColegiado.Tables("Personas").Rows(0)
                bExistePersona = True
            Else
                bExistePersona = False
            End If


            If (bExisteEntidad AndAlso Not IsDBNull(FilaEntidad.Item("Nif"))) Then
                m_frm.UcDatosPersona1.WinTextBoxNIF.Text = FilaEntidad.Item("Nif")
            Else
                m_frm.UcDatosPersona1.WinTextBoxNIF.Text = ""
            End If

            If (bExisteEntidad AndAlso Not IsDBNull(FilaEntidad.Item("Observaciones"))) Then
                m_frm.UcDatosPersona1.WinTextBoxObservaciones.Text = FilaEntidad.Item("Observaciones")
            Else
                m_frm.UcDatosPersona1.WinTextBoxObservaciones.Text = ""
            End If


            If (bExistePersona AndAlso Not IsDBNull(FilaPersona.Item("Nombre"))) Then
                m_frm.UcDatosPersona1.WinTextBoxNombre.Text = FilaPersona.Item("Nombre")
            Else
                m_frm.UcDatosPersona1.WinTextBoxNombre.Text = ""
            End If
            If (bExistePersona AndAlso Not IsDBNull(FilaPersona.Item("Apellido1"))) Then
                m_frm.UcDatosPersona1.WinTextBoxPApellido.Text = FilaPersona.Item("Apellido1")
            Else
                m_frm.UcDatosPersona1.WinTextBoxPApellido.Text = ""
            End If
            If (bExistePersona AndAlso Not IsDBNull(FilaPersona.Item("Apellido2"))) Then
                m_frm.UcDatosPersona1.WinTextBoxSApellido.Text = FilaPersona.Item("Apellido2")
            Else
                m_frm.UcDatosPersona1.WinTextBoxSApellido.Text = ""
            End If
            If (bExistePersona AndAlso Not IsDBNull(FilaPersona.Item("Fecha_Nacimiento"))) Then
                m_frm.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = True
                m_frm.UcDatosPersona1.WinDateTimePickerNacimiento.Value = FilaPersona.Item("Fecha_Nacimiento")
            Else
                m_frm.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = False
            End If

            ' Both buttons are unchecked first, so the previous architect's gender does not remain
            ' when the new value is DBNull or unexpected.
            m_frm.UcDatosPersona1.WinRadioButtonHombre.Checked = False
            m_frm.UcDatosPersona1.WinRadioButtonMujer.Checked = False

            If (bExistePersona AndAlso Not IsDBNull(FilaPersona.Item("Sexo"))) Then
                If FilaPersona.Item("Sexo") = "H" Then
                    m_frm.UcDatosPersona1.WinRadioButtonHombre.Visible = True
                    m_frm.UcDatosPersona1.WinRadioButtonMujer.Visible = False
                    m_frm.UcDatosPersona1.WinRadioButtonHombre.Checked = True
                    m_frm.UcDatosPersona1.WinRadioButtonMujer.Checked = False
                End If
                If FilaPersona.Item("Sexo") = "M" Then
                    m_frm.UcDatosPersona1.WinRadioButtonHombre.Visible = False
                    m_frm.UcDatosPersona1.WinRadioButtonMujer.Visible = True
                    m_frm.UcDatosPersona1.WinRadioButtonHombre.Checked = False
                    m_frm.UcDatosPersona1.WinRadioButtonMujer.Checked = True
                End If
            End If

            m_frm.UcDatosPersona1.WinCheckBoxEmpleado.Visible = False
            m_frm.UcDatosPersona1.WinCheckBoxArquitecto.Visible = False
            m_frm.UcDatosPersona1.WinCheckBoxEncargante.Visible = False

            If bExistePersona AndAlso FilaPersona.Item("EsEmpleado") Then
                m_frm.UcDatosPersona1.WinCheckBoxEmpleado.Checked = True
                m_frm.UcDatosPersona1.WinCheckBoxEmpleado.Visible = True
            Else
                m_frm.UcDatosPersona1.WinCheckBoxEmpleado.Checked = False
            End If

            If bExistePersona AndAlso FilaPersona.Item("EsArquitecto") Then
                m_frm.UcDatosPersona1.WinCheckBoxArquitecto.Checked = True
                m_frm.UcDatosPersona1.WinCheckBoxArquitecto.Visible = True

                If bExistePersona AndAlso Me.m_dSetDatosColegiado.Tables("Colegiados").Rows.Count > 0 Then
                    ' For an architect, m_iIdColegiado is replaced by id_colegiado_actual before
                    ' the photo thread starts, so the photo is fetched for that number. Any thread
                    ' started earlier with another id, such as LimpiarForm's with -1, then no
                    ' longer matches.
                    m_iIdColegiado = Me.m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_colegiado_actual")
                    CargarFotoColegiado()
                    m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Cursor = System.Windows.Forms.Cursors.Hand
                Else
                    m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Cursor = System.Windows.Forms.Cursors.Default
                End If
            Else
                m_frm.UcDatosPersona1.WinCheckBoxArquitecto.Checked = False
            End If

            m_frm.WinCheckBoxColegiadosFirmantes.Visible = False

            m_frm.UcDatosPersona1.ChangeDisplayMode(DisplayModes.View)

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Copies the first Entidades and Organismos rows into the organism panel, with the same rule
    ''' of blanking on a missing row or DBNull. The type combo is set only when a type is present.
    ''' The signers box is then shown and checked, which makes dTableDameColegiadosSociedad set
    ''' Firma to 1 for every society member without a dialog.
    ''' </summary>
    Private Sub CargaDatosOrganismoEnControles()

        Dim FilaEntidad As DataRow
        Dim FilaOrganismo As DataRow
        Dim bExisteEntidad As Boolean
        Dim bExisteOrganismo As Boolean
        Try
            If Me.m_dSetDatosColegiado.Tables("Entidades").Rows.Count > 0 Then
                FilaEntidad = Me.m_dSetDatosColegiado.Tables("Entidades").Rows(0)
                bExisteEntidad = True
            Else
                bExisteEntidad = False
            End If

            If Me.m_dSetDatosColegiado.Tables("Organismos").Rows.Count > 0 Then
                FilaOrganismo = Me.m_dSetDatosColegiado.Tables("Organismos").Rows(0)
                bExisteOrganismo = True
            Else
                bExisteOrganismo = False
            End If

            If (bExisteEntidad AndAlso Not IsDBNull(FilaEntidad.Item("Nif"))) Then
                m_frm.UcDatosOrganismo1.WinTextBoxNIF.Text = FilaEntidad.Item("Nif")
            Else
                m_frm.UcDatosOrganismo1.WinTextBoxNIF.Text = ""
            End If

            If (bExisteEntidad AndAlso Not IsDBNull(FilaEntidad.Item("Observaciones"))) Then
                m_frm.UcDatosOrganismo1.WinTextBoxObservaciones.Text = FilaEntidad.Item("Observaciones")
            Else
                m_frm.UcDatosOrganismo1.WinTextBoxObservaciones.Text = ""
            End If

            If (bExisteOrganismo AndAlso Not IsDBNull(FilaOrganismo.Item("Nombre"))) Then
                m_frm.UcDatosOrganismo1.WinTextBoxNombre.Text = FilaOrganismo.Item("Nombre")
            Else
                m_frm.UcDatosOrganismo1.WinTextBoxNombre.Text = ""
            End If
            If bExisteOrganismo AndAlso Not IsDBNull(FilaOrganismo.Item("Id_Tipo_Organismo")) Then
                m_frm.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue = FilaOrganismo.Item("Id_Tipo_Organismo")
            End If
            m_frm.WinCheckBoxColegiadosFirmantes.Visible = True
            CType(m_frm.WinCheckBoxColegiadosFirmantes, WinCheckBox).Checked = True
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Shows the stored percentage from the first ColegiadoEnDocumento row, or an empty box when
    ''' there is no row or the value is DBNull.
    ''' </summary>
    Private Sub CargaPorcentajeEnControles()

        Dim FilaColegiadoEnDocumento As DataRow
        Dim bExisteColegiadoEnDocumento As Boolean

        Try

            If Me.m_dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then
                FilaColegiadoEnDocumento = Me.m_dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows(0)
                bExisteColegiadoEnDocumento = True
            Else
                bExisteColegiadoEnDocumento = False
            End If

            If (bExisteColegiadoEnDocumento AndAlso Not IsDBNull(FilaColegiadoEnDocumento.Item("Porcentaje"))) Then
                m_frm.wintextBoxPorcentaje.Text = FilaColegiadoEnDocumento.Item("Porcentaje")
            Else
                m_frm.wintextBoxPorcentaje.Text = ""
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts with a fresh DataSet each time, so on this path the TIPOS_Organismos removal in
    ''' CargaComboTipos finds no table to remove.
    ''' </summary>
    Private Sub CargarCombos()
        Dim ColegiadosCache As CacheBDCliente
        Try
            Me.m_dSetTipos = New DataSet

            CargaComboTipos()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ColegiadosCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds three combos. Organism types come from the client cache in the current language: in
    ''' new-architect mode they are filtered to a fixed list and the combo is enabled, otherwise
    ''' they are unfiltered and the combo is locked. Functions come from the server's
    ''' ObtenerFuncionesColegiados, and collection modes come from the cache. Column names here
    ''' carry the table name as a prefix, as the ValueMember strings show.
    ''' </summary>
    Private Sub CargaComboTipos()
        Dim cBDC As CacheBDCliente
        Dim sConsulta As String
        Try
            cBDC = New CacheBDCliente

            If Me.m_bEsNuevoColegiado Then
                sConsulta = "TIPOS_Organismos.Id_Tipo_Organismo IN (" & CStr(3) & ", " & _
                        CStr(4) & ", " & _
                        CStr(1) & ", " & _
                        CStr(2) & ")"

                m_frm.UcDatosOrganismo1.WinComboBoxTipos.Enabled = True
            Else
                sConsulta = ""
                m_frm.UcDatosOrganismo1.WinComboBoxTipos.Enabled = False
            End If

            If Not Me.m_dSetTipos.Tables("TIPOS_Organismos") Is Nothing Then
                Me.m_dSetTipos.Tables.Remove("TIPOS_Organismos")
            End If

            cBDC.DameTablaEnIdioma(Me.m_dSetTipos, _
                                    "TIPOS_Organismos", _
                                    "Id_Tipo_Organismo", _
                                    ResourcesPool.ActualLanguage, _
                                    sConsulta)

            m_frm.UcDatosOrganismo1.WinComboBoxTipos.DataSource = m_dSetTipos.Tables("TIPOS_Organismos")

            m_frm.UcDatosOrganismo1.WinComboBoxTipos.DisplayMember = "Nombre"
            m_frm.UcDatosOrganismo1.WinComboBoxTipos.ValueMember = "TIPOS_Organismos.Id_Tipo_Organismo"


            Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim dSetFunciones As DataSet

            dSetFunciones = oDocumento.ObtenerFuncionesColegiados(ResourcesPool.ActualLanguage)

            Dim oDSetGestionCobro As DataSet
            oDSetGestionCobro = New DataSet
            cBDC = New CacheBDCliente
            cBDC.DameTablaEnIdioma(oDSetGestionCobro, _
                                    "TIPOS_Gestion_Cobro", _
                                    "Id_Gestion_Cobro", _
                                    ResourcesPool.ActualLanguage)


            m_frm.wincomboFuncion.DataSource = dSetFunciones.Tables("Funciones")
            m_frm.wincomboFuncion.DisplayMember = "nombre"
            m_frm.wincomboFuncion.ValueMember = "id_funcion"
            ' The function combo gets 0 and the collection combo gets 1 preselected, each only
            ' when its table has rows.
            If dSetFunciones.Tables("Funciones").Rows.Count > 0 Then
                m_frm.wincomboFuncion.SelectedValue = 0
            End If
            m_frm.wincomboGestionCobro.DataSource = oDSetGestionCobro.Tables("TIPOS_Gestion_Cobro")
            m_frm.wincomboGestionCobro.DisplayMember = "nombre"
            m_frm.wincomboGestionCobro.ValueMember = "TIPOS_Gestion_Cobro.Id_Gestion_Cobro"
            If oDSetGestionCobro.Tables("TIPOS_Gestion_Cobro").Rows.Count > 0 Then
                m_frm.wincomboGestionCobro.SelectedValue = 1
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cBDC = Nothing
        End Try
    End Sub

    ' inicializa los valores por defecto de los componentes del formulario
    ' Parametros de entrada: Ninguno
    ' Valor de retorno : Ninguno
    Private Sub SeleccionarValoresPorDefectoEnComponentes()
        ' Resets the search panel to architects, with Enter starting a search. It checks the
        ' architect and equal-share boxes, hides the signers box and puts the person panel in view
        ' mode. Both Load and LimpiarForm call it.
        Try
            ' Busqueda combos
            m_frm.PanelBusquedaSencillaColegiados.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
            m_frm.PanelBusquedaSencillaColegiados.HabilitaRetornoParaBuscar = True
            m_frm.UcDatosPersona1.WinCheckBoxArquitecto.Checked = True
            m_frm.WinCheckBoxPorcentajeEquitativo.Checked = True
            m_frm.WinCheckBoxColegiadosFirmantes.Visible = False
            m_frm.UcDatosPersona1.ChangeDisplayMode(DisplayModes.View)
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '
    'Method invoked when language has been changed
    '
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        ' The title is refreshed on every call, but the combos and the shown architect reload only
        ' on the first call or after the language changed. Combos load before
        ' CargarDatosColegiadoEnControles so the collection combo has its data source when the
        ' architect's value is selected.
        Try
            Me.EstablecerTituloSolapa()
            If Me.m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not Me.m_bLenguajeCargado Then

                CargarCombos()
                CargarDatosColegiadoEnControles()
                m_bLenguajeCargado = True
                Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Funcionalidad: pone algunos controles del formulario en estado no visibles y no activos
    '                para trabajar con el formulario
    ' Parametros de entrada: ninguno
    ' Valor de retorno: ninguno
    Private Sub ModoSeleccion()
        ' Disables Accept and shows the person and organism panels read-only, leaving the
        ' characteristics group and the equal-share box editable. Load calls it at start, and
        ' CargarDatosColegiadoEnControles calls it when sanctions are found.
        Try
            m_frm.WinButtonAceptar.Enabled = False
            m_frm.UcDatosPersona1.ChangeDisplayMode(DisplayModes.View)
            m_frm.UcDatosOrganismo1.ChangeDisplayMode(DisplayModes.View)
            m_frm.WinGroupCaracteristicasColegiado.ChangeDisplayMode(DisplayModes.Edit)
            m_frm.WinCheckBoxPorcentajeEquitativo.ChangeDisplayMode(DisplayModes.Edit)
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    '
    ' Funcionalidad: Carga en un thread una imagen de la foto del colegiado
    'Parámetros de entrada. Ninguno
    'Parámetros de salida. Ninguno
    Private Sub CargarFotoColegiado()
        Try
            ' Each call starts a new thread, and none is waited for or stopped. An outdated result
            ' is discarded by the id check inside HiloCargarFotoColegiado.
            Dim Hilo As New System.Threading.Thread(AddressOf Me.HiloCargarFotoColegiado)
            'Indicamos que el Hilo se pueda cerrar bruscamente en caso de que se deba cerrar la aplicación
            Hilo.IsBackground = True
            'Damos nombre al Hilo para su administración
            Hilo.Name = "HiloCargarFotoColegiado"
            Hilo.Start()
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '
    ' Funcionalidad: Metodo que se ejecuta en el hilo
    ' Parametros de entrada: ninguno
    ' Valor de retorno: Ninguno
    Private Sub HiloCargarFotoColegiado()
        ' Downloads the photo of the architect captured in iIdColegiado. The URL joins
        ' URLFotosColegiado, PrefijoArchivoFoto, the id and an extension chosen by CargarFotosAlta
        ' (ExtensionFotosAlta or ExtensionFotosBaja), all from appSettings. With prefix P, id 125
        ' and extension E, the name ends in P125E. A WebException shows the not-available image,
        ' and other failures are logged.
        Dim CargarFotosAlta As Boolean
        Dim URLFotos As String
        Dim PrefijoArchivo As String
        Dim ExtensionArchivo As String
        Dim ArchivoFoto As String

        Dim ImagenStream As IO.Stream = Nothing
        Dim Peticion As System.Net.WebRequest = Nothing
        Dim MyWebResponse As System.Net.WebResponse = Nothing
        ' The architect this thread loads the photo of. The form clear (-1) and the architect
        ' loaded after it each start a thread, so a photo is shown only while its id is the
        ' form's.
        Dim iIdColegiado As Integer = m_iIdColegiado

        Try

            URLFotos = System.Configuration.ConfigurationSettings.AppSettings("URLFotosColegiado")
            CargarFotosAlta = CBool(System.Configuration.ConfigurationSettings.AppSettings("CargarFotosAlta"))
            If CargarFotosAlta Then
                ExtensionArchivo = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFotosAlta")
            Else
                ExtensionArchivo = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFotosBaja")
            End If
            PrefijoArchivo = System.Configuration.ConfigurationSettings.AppSettings("PrefijoArchivoFoto")
            ArchivoFoto = URLFotos & PrefijoArchivo & iIdColegiado.ToString & ExtensionArchivo

            Peticion = System.Net.WebRequest.Create(ArchivoFoto)
            MyWebResponse = Peticion.GetResponse
            ImagenStream = MyWebResponse.GetResponseStream

            Dim ImagenBitmap As New System.Drawing.Bitmap(ImagenStream)

            ' The picture box is set on the form's thread. A form closed meanwhile has nothing
            ' to show it on.
            Try
                ' Invoke runs the update on the form's thread and waits for it, so the picture box
                ' is not touched from this background thread.
                m_frm.Invoke(New MethodInvoker(Sub()
                                                   If iIdColegiado <> m_iIdColegiado Then Return
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Image = ImagenBitmap
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Cursor = System.Windows.Forms.Cursors.Hand
                                               End Sub))
            Catch exCerrado As InvalidOperationException
            End Try
        Catch ex As System.Net.WebException
            ' A WebException, such as one for a missing photo, shows the not-available image and a
            ' plain cursor, again only if the id still matches.
            Try
                m_frm.Invoke(New MethodInvoker(Sub()
                                                   If iIdColegiado <> m_iIdColegiado Then Return
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Image = ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE)
                                                   m_frm.UcDatosPersona1.WinPictureBoxFotoCol.Cursor = System.Windows.Forms.Cursors.Default
                                               End Sub))
            Catch exRecovery As Exception
                ' En caso de que no se encuentre la imagen asociada al colegiado, dejamos el cuadro de foto
                ' en blanco
            End Try
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The stream and the response are closed whichever path was taken.
            If Not ImagenStream Is Nothing Then
                ImagenStream.Close()
                ImagenStream = Nothing
            End If
            If Not MyWebResponse Is Nothing Then
                MyWebResponse.Close()
                MyWebResponse = Nothing
            End If
            If Not Peticion Is Nothing Then
                Peticion = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the society members to send with the save, or Nothing when the architect has no
    ''' ColegiadosSociedad rows. With the signers box clear, a FormSeleccionElementos dialog with a
    ''' Firma column and its Cancel disabled is shown, and the dialog's table is returned. With the
    ''' box checked, a Firma column is added whose expression is the constant 1, so every row gets
    ''' 1, and a copy is returned.
    ''' </summary>
    Private Function dTableDameColegiadosSociedad() As DataTable
        Dim frm As FormSeleccionElementos
        Dim dTableColegiadosSocieada As DataTable

        Try
            If Not Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad") Is Nothing AndAlso Not Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad").Rows.Count = 0 Then
                If Not m_frm.WinCheckBoxColegiadosFirmantes.Checked Then
                    frm = New FormSeleccionElementos(Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad"), True, ResourcesPool.GetString("TextColegiadosFirmantesSociedad"), _
                                                        New String() {"Firma"})

                    frm.DisabledButtonCancelar = True
                    frm.ChangeLanguage(ResourcesPool.Manager)
                    frm.ShowDialog()

                    dTableColegiadosSocieada = frm.dTableOriginal

                    frm.Dispose()
                Else
                    If Not Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad").Columns.Contains("firma") Then
                        Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad").Columns.Add("Firma", Type.GetType("System.Int16"), CStr(1))
                        dTableColegiadosSocieada = Me.m_dSetDatosColegiado.Tables("ColegiadosSociedad").Copy
                    End If
                End If
            End If

            Return dTableColegiadosSocieada

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Saves the assignment when Colegiados has a row. DardeAltaColegiadoDeDocumento receives the
    ''' architect id, m_iIdsFunciones, the percentage (0 with equal share, else the box's value),
    ''' the collection mode, the society members, the user's delegation, the equal-share flag and
    ''' the connected user. Evaluating dTableDameColegiadosSociedad for the argument list may open
    ''' the signers dialog before the server call. Afterwards the counter grows and the Cancel
    ''' caption changes.
    ''' </summary>
    Private Sub AñadirColegiadoEnDocumento()
        Dim iIdColegiado As Integer
        Dim iIdFuncion As Integer
        Dim iIdGestionCobro As Integer
        Dim iPorcentaje As Single
        Dim obj As Documento

        Try
            ' Nothing is saved and no caption changes when Colegiados has no row.
            If Not m_dSetDatosColegiado.Tables("Colegiados") Is Nothing AndAlso Not m_dSetDatosColegiado.Tables("Colegiados").Rows.Count = 0 Then
                iIdColegiado = CType(m_dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_colegiado"), Integer)
                iIdFuncion = CType(m_frm.wincomboFuncion.SelectedValue, Integer)
                iIdGestionCobro = CType(m_frm.wincomboGestionCobro.SelectedValue, Integer)

                If m_frm.WinCheckBoxPorcentajeEquitativo.Checked Then
                    iPorcentaje = 0
                Else
                    ' CSng converts the text ComprobarCamposObligatorios has already checked, so
                    ' "40" gives 40.
                    iPorcentaje = CSng(m_frm.wintextBoxPorcentaje.Text)
                End If

                obj = New Documento
                obj.DardeAltaColegiadoDeDocumento(m_iIdExpediente, m_iIdDocumento, iIdColegiado, m_iIdsFunciones, _
                                                  iPorcentaje, iIdGestionCobro, dTableDameColegiadosSociedad(), _
                                                  EstadoDeUsuario.CodigoDelegacion, m_frm.WinCheckBoxPorcentajeEquitativo.Checked, _
                                                  New Object() {EstadoDeUsuario.UsuarioConectado})

                ' The counter lets Cancel in TORNERA skip its add-architects-first question once
                ' at least one save has succeeded.
                m_iColsIntroducidos += 1

                If Not Me.m_frm.m_dlgBeforeCloseAction Is Nothing Then
                    m_frm.WinButtonCancelar.Text = ResourcesPool.GetString("TextContinuar")
                Else
                    m_frm.WinButtonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Funcionalidad: Comprueba si los campos obligatorios se han rellenado
    ' Parametros de entrada: Ninguno
    ' Valor de retorno: false, si alguno de los campos obligatorios
    '                   no esta relleno. True en otro caso
    Private Function ComprobarCamposObligatorios() As Boolean
        ' Returns False when any rule fails. Without equal share, the percentage must convert to
        ' an integer from 0 to 100; a collection mode must be selected; the functions label must
        ' not be empty; and compatibility must be checked. Missing functions shows its own error
        ' and reopens the picker. bPorcentajeIncorrecto marks that a specific message was shown,
        ' which suppresses the generic 'TextFaltanDatos'.
        Dim iPorcentaje As Integer
        Dim bCamposObligatorios As Boolean
        Dim bFuncionesIncorrrecto As Boolean
        Dim bPorcentajeIncorrecto As Boolean

        Try
            bCamposObligatorios = True

            If DirectCast(m_frm.WinCheckBoxPorcentajeEquitativo, WinCheckBox).Checked = False Then
                Try
                    ' Text that does not convert only moves the focus, with no specific message,
                    ' so the generic one appears below.
                    iPorcentaje = CType(m_frm.wintextBoxPorcentaje.Text, Integer)
                Catch e As Exception
                    DirectCast(m_frm.wintextBoxPorcentaje, WinTextBox).Focus()
                    bCamposObligatorios = False
                End Try
                ' For example, "150" converts but is out of range, so 'TextNoEsPorcentaje' is
                ' shown and the generic message is suppressed.
                If bCamposObligatorios AndAlso Not (iPorcentaje >= 0 And iPorcentaje <= 100) Then
                    bCamposObligatorios = False

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextNoEsPorcentaje"))
                    DirectCast(m_frm.wintextBoxPorcentaje, WinTextBox).Focus()
                    bPorcentajeIncorrecto = True
                End If

            End If

            ' The collection combo is hidden, so this fails only when its data source left no
            ' selected value.
            If m_frm.wincomboGestionCobro.SelectedValue Is Nothing Then
                bCamposObligatorios = False
            End If

            If m_frm.labelfunciones.Text = "" Then
                bCamposObligatorios = False
                bFuncionesIncorrrecto = True
            End If

            If m_frm.WinCheckBoxCompatibilidad.Checked = False Then
                bCamposObligatorios = False
            End If

            If bFuncionesIncorrrecto Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIndicarFunciones"))
                bPorcentajeIncorrecto = True
                ' The picker reopens, yet the function still returns False, so the user has to
                ' press Accept again after choosing.
                buttonFunciones_Click()
            End If

            If Not bCamposObligatorios And Not bPorcentajeIncorrecto Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

        Catch ex As Generic.Log.LogSavedException
            ' Failures here are shown to the user instead of being rethrown, and the flag as it
            ' stood is returned.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

        Return bCamposObligatorios
    End Function

    ''' <summary>
    ''' Sets the function defaults. The new rule set applies when Utilidades says so for the
    ''' document's entry date, or for today when no architect is loaded. New rules load functions
    ''' with ids at or above CoordinadorSeguridadSalud and leave the label empty, so one must be
    ''' picked. Old rules load ids below it and preselect the first row returned.
    ''' </summary>
    Private Sub FuncionesIniciales()

        Dim dSetFunciones As DataSet
        Dim oCacheBDCliente As New CacheBDCliente
        Dim bEntradaEnVigorNuevoCalculoComplejidad As Boolean = True
        Try
            ' A document without a work group always gets the old rule set, whatever its date.
            If Not m_dSetDatosColegiado Is Nothing Then
                bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(m_dSetDatosColegiado.Tables("Documento").Rows(0)("fecha_entrada"))
                If m_dSetDatosColegiado.Tables("Documento").Rows(0)("id_tipo_grupo_obra") Is System.DBNull.Value Then
                    bEntradaEnVigorNuevoCalculoComplejidad = False
                End If
            Else
                bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(Now)
            End If

            dSetFunciones = New DataSet
            oCacheBDCliente = New CacheBDCliente

            If bEntradaEnVigorNuevoCalculoComplejidad Then
                oCacheBDCliente.DameTablaEnIdioma(dSetFunciones, _
                                               "Tipos_documentos_Funciones_colegiados", _
                                               "id_Funcion", _
                                               ResourcesPool.ActualLanguage, _
                                               "Tipos_documentos_Funciones_colegiados.id_funcion>=" & CStr(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.CoordinadorSeguridadSalud), _
                                               "Tipos_documentos_Funciones_colegiados.id_funcion")

            Else
                oCacheBDCliente.DameTablaEnIdioma(dSetFunciones, _
                                               "Tipos_documentos_Funciones_colegiados", _
                                               "id_Funcion", _
                                               ResourcesPool.ActualLanguage, _
                                               "Tipos_documentos_Funciones_colegiados.id_funcion<" & CStr(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.CoordinadorSeguridadSalud), _
                                               "Tipos_documentos_Funciones_colegiados.id_funcion")
            End If

            ' The id list is reset before either branch, so only the old rule set's preselected
            ' row can refill it.
            Me.m_iIdsFunciones = ""
            Dim sfuncionold As String = ""

            If bEntradaEnVigorNuevoCalculoComplejidad Then
                m_frm.labelfunciones.Text = ""
            Else
                If dSetFunciones.Tables("Tipos_documentos_Funciones_colegiados").Rows.Count > 0 Then

                    sfuncionold = CStr(dSetFunciones.Tables("Tipos_documentos_Funciones_colegiados").Rows(0)("nombre"))
                    Me.m_iIdsFunciones = dSetFunciones.Tables("Tipos_documentos_Funciones_colegiados").Rows(0)("tipos_documentos_funciones_colegiados.id_funcion")
                End If

                m_frm.labelfunciones.Text = sfuncionold
            End If
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function DameFuncionesActivasDeColegiado(ByVal dTableFunciones As DataTable, ByVal sFunciones As String) As ArrayList
        Dim columna As Integer
        Dim iPosDatatable As ArrayList
        Dim bEntradaEnVigorNuevoCalculoComplejidad As Boolean
        Dim dFechaEntrada As Date = Now

        Try

            If Not m_dSetDatosColegiado Is Nothing Then
                dFechaEntrada = m_dSetDatosColegiado.Tables("Documento").Rows(0)("fecha_entrada")
            End If

            bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(dFechaEntrada)

            If Not m_dSetDatosColegiado Is Nothing AndAlso m_dSetDatosColegiado.Tables("Documento").Rows(0)("id_tipo_grupo_obra") Is System.DBNull.Value Then
                bEntradaEnVigorNuevoCalculoComplejidad = False
            End If
            iPosDatatable = New ArrayList

            For columna = 0 To dTableFunciones.Rows.Count - 1
                If Not bEntradaEnVigorNuevoCalculoComplejidad Then
                    If sFunciones.Trim = dTableFunciones.Rows(columna)("Nombre").trim Then
                        iPosDatatable.Add(columna)
                    End If
                Else
                    If sFunciones.IndexOf(dTableFunciones.Rows(columna)("Nombre")) >= 0 Then
                        iPosDatatable.Add(columna)
                    End If
                End If
            Next

            Return iPosDatatable
        Catch ex As Generic.Log.LogSavedException
            'Se propaga el error. No se registra en el log porque el error
            'original ya ha quedado registrado
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            iPosDatatable = Nothing
        End Try
    End Function

End Class
