' Drives a person record form: it loads a person and the person's addresses, phones and mails from
' the server Persona component into two DataSets, copies them into the form's user controls,
' switches the form between view and edit modes, and saves edits or inserts a new person. The
' form's IdEntidad is the shared key: -1 means a person not yet saved, and almost every menu
' action checks it first. m_dSetPersona is the last loaded or saved row and is the baseline that
' GuardarCambios compares against and that cancelling restores. Every method uses the same error
' pattern: a LogSavedException is rethrown as is, and any other exception is logged remotely and
' replaced by a new LogSavedException, so each failure is logged once as it bubbles up.
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.Resources.ResourcesPool
Imports Gui.Forms.WinMsgForm
Imports SolteVan.EvlaRex.EstadoDeUsuario
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Entidades.Persona
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' Holds no controls of its own; every read and write goes through the FormFichaPersona passed to
''' the constructor, and the form calls these Friend methods from its events and menus.
''' </summary>
Public Class FormFichaPersonaCode
#Region "FormResults' Delegates"
#End Region


#Region "FormResults' Events"
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Class members"
    ''' <summary>
    ''' The form this class drives, set once in the constructor and set to Nothing only when a new,
    ''' unsaved person is cancelled.
    ''' </summary>
    Private m_frmMeFormFichaPersona As FormFichaPersona
    ''' <summary>
    ''' Table 0, row 0 holds the person's columns, either as returned by GetPersona or as built
    ''' locally by GuardarNuevaPersona; it is Nothing after MenuNuevo or after a failed insert.
    ''' </summary>
    Private m_dSetPersona As DataSet
    ''' <summary>
    ''' Its tables are read by the names "Domicilios", "Telefonos" and "Mails"; it is re-fetched
    ''' after every dialog that can change them and on a language change.
    ''' </summary>
    Private m_dSetDomTelMails As DataSet
#End Region

#Region "Constantes"
    ''' <summary>
    ''' Column names are used both on the row returned by GetPersona and on the temporary table
    ''' GuardarNuevaPersona builds, so the two must keep the same names for the later save and
    ''' cancel paths to work on either.
    ''' </summary>
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_SEXO As String = "Sexo"
    Private Const CAMPO_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_ENCARGANTE As String = "EsEncargante"
    ''' <summary>
    ''' Size applied to the form when it opens for a new person in user-creation mode, together with
    ''' the fixed control width of 555 and panel left of 390 set in FormFichaPersona_Load.
    ''' </summary>
    Private Const FORM_HEIGHT_ALTA_USUARIO As Integer = 260
    Private Const FORM_WIDTH_ALTA_USUARIO As Integer = 590
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Only keeps the form reference; no data is read until FormFichaPersona_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormFichaPersona As FormFichaPersona)
        Try
            m_frmMeFormFichaPersona = frmFormFichaPersona
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the form for the entity in IdEntidad. For an existing one it fetches both DataSets,
    ''' fills the controls, shows them read-only and titles the form; for a new one it titles the
    ''' form, enables the entry panel and, in user-creation mode, shrinks the form and fixes the
    ''' person as an employee. Refrescar runs this again to reload everything.
    ''' </summary>
    Friend Sub FormFichaPersona_Load()
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                ' The DataSets must be fetched before the two Cargar...EnControles calls, which
                ' read them directly and would fail on Nothing.
                CargarDataSetPersona()
                CargarDataSetDomTelMails()
                CargarDataSetPersonaEnControles()
                CargarDataSetDomTelMailEnControles()
                ' Suspending layout around the mode change lets the controls be rearranged once
                ' instead of after each control switches mode.
                m_frmMeFormFichaPersona.SuspendLayout()
                m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaPersona.ResumeLayout()

                ' The NIF box stays disabled for an existing person; the NIF is changed only
                ' through MenuCambioNif.
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Enabled = False
                ' "existente" builds the title from the name boxes, so it has to come after
                ' CargarDataSetPersonaEnControles has filled them.
                EstablecerPropiedadesFormulario("existente")
            Else
                EstablecerPropiedadesFormulario("nuevo")
                m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = True
                ' In user-creation mode the person is created as an employee: the three role boxes
                ' are locked and only the employee box is ticked.
                If m_frmMeFormFichaPersona.m_bModoAltaUsuario Then
                    m_frmMeFormFichaPersona.Height = FORM_HEIGHT_ALTA_USUARIO
                    m_frmMeFormFichaPersona.Width = FORM_WIDTH_ALTA_USUARIO
                    m_frmMeFormFichaPersona.UcDatosPersona.Width = 555
                    m_frmMeFormFichaPersona.WinRoundPanel1.Left = 390
                    m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Enabled = False
                    m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Enabled = False
                    m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Enabled = False
                    m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked = True
                    m_frmMeFormFichaPersona.FormBorderStyle = FormBorderStyle.FixedDialog

                End If
                ' Menus that act on a saved entity are disabled while a new person has no
                ' IdEntidad; WinButtonAceptar_Click re-enables them once the insert succeeds.
                MenuEdicion(False)
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Puts an existing person's data into edit mode. If the person is an encargante of visados
    ''' documents the user must answer Yes to go on; any other answer leaves the form unchanged.
    ''' While editing, the other menus are disabled until Accept or Cancel calls MenuEdicion(True).
    ''' </summary>
    Friend Sub MenuEditarDatosPersonales()
        Dim oEncargante As New Encargante
        Dim bContinuar As Boolean
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                bContinuar = True
                ' The same visados check and Yes/No question guard the address editing and NIF
                ' change paths.
                If oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(m_frmMeFormFichaPersona.IdEntidad) Then
                    If ShowQuestion(GetString("TextMessageEncarganteExistePersonaEnDocumentosVisados"), _
                                    Windows.Forms.MessageBoxButtons.YesNo) <> DialogResult.Yes Then bContinuar = False
                End If
                If bContinuar Then
                    m_frmMeFormFichaPersona.SuspendLayout()
                    m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormFichaPersona.ResumeLayout()
                    m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = True
                    MenuEdicion(False)
                End If
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Opens FormDirecciones modally for the entity after the same visados check, then re-fetches
    ''' and redisplays addresses, phones and mails whatever the dialog result was.
    ''' </summary>
    Friend Sub MenuEditarDirecciones()
        Dim oFormDirecciones As FormDirecciones
        Dim oEncargante As New Encargante
        Dim bContinuar As Boolean
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                bContinuar = True
                If oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(m_frmMeFormFichaPersona.IdEntidad) Then
                    If ShowQuestion(GetString("TextMessageEncarganteExistePersonaEnDocumentosVisados"), _
                                    Windows.Forms.MessageBoxButtons.YesNo) <> DialogResult.Yes Then bContinuar = False
                End If
                If bContinuar Then
                    oFormDirecciones = New FormDirecciones(m_frmMeFormFichaPersona.IdEntidad, 4, False)
                    oFormDirecciones.ChangeLanguage(Manager)
                    oFormDirecciones.ChangeColor()
                    oFormDirecciones.ShowDialog()
                    ' The reload runs after every close of the dialog, so changes made there show
                    ' up without a full Refrescar.
                    m_frmMeFormFichaPersona.Refresh()
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Disposing in Finally releases the dialog even when an exception occurs; it is
            ' Nothing when the dialog was never created.
            If oFormDirecciones IsNot Nothing Then oFormDirecciones.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Phones are edited through ConfiguracionABMs.ABMTelefonos, and the lists are reloaded only
    ''' when it returns True. Unlike the address path, there is no visados check here.
    ''' </summary>
    Friend Sub MenuEditarTelefonos()
        Dim oConfABMs As ConfiguracionABMs

        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                oConfABMs = New ConfiguracionABMs(m_frmMeFormFichaPersona.TablesManager1)
                If oConfABMs.ABMTelefonos(m_frmMeFormFichaPersona.IdEntidad) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                oConfABMs = Nothing
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Changes the NIF through FormCambioNif after the visados check, then calls Refrescar so the
    ''' NIF box, window caption and FormId all show the stored value again. When the stored NIF is
    ''' blank, the box holds the TextSinNIF resource text, and that text is what is passed to the
    ''' dialog.
    ''' </summary>
    Friend Sub MenuCambioNif()
        Dim oEncargante As New Encargante
        Dim bContinuar As Boolean
        Dim sNIF As String
        Dim oFormCambioNif As FormCambioNif
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                bContinuar = True
                If oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(m_frmMeFormFichaPersona.IdEntidad) Then
                    If ShowQuestion(GetString("TextMessageEncarganteExistePersonaEnDocumentosVisados"), _
                                    Windows.Forms.MessageBoxButtons.YesNo) <> DialogResult.Yes Then bContinuar = False
                End If
                If bContinuar Then
                    sNIF = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text.Trim
                    oFormCambioNif = New FormCambioNif(m_frmMeFormFichaPersona.IdEntidad, sNIF)
                    oFormCambioNif.ChangeLanguage(Manager)
                    oFormCambioNif.ChangeColor()
                    oFormCambioNif.ShowDialog()
                    Refrescar()
                End If
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as MenuEditarTelefonos, through ABMMails: the lists are reloaded only on a True
    ''' result.
    ''' </summary>
    Friend Sub MenuEditarMails()
        Dim oConfABMs As ConfiguracionABMs

        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                oConfABMs = New ConfiguracionABMs(m_frmMeFormFichaPersona.TablesManager1)
                If oConfABMs.ABMMails(m_frmMeFormFichaPersona.IdEntidad) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                oConfABMs = Nothing
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Switches the form to a blank new person: LimpiarControles sets IdEntidad to -1 and edit
    ''' mode, and LimpiarVariables drops both DataSets, so the next Accept follows the new-entity
    ''' path.
    ''' </summary>
    Friend Sub MenuNuevo()
        Try
            LimpiarControles()
            LimpiarVariables()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Lists the documents linked to this person's NIF in the given delegation. Zero results show a
    ''' message; one result is opened straight away; more than one opens a tabbed FormResultados
    ''' with paging, ordering and printing wired to Utilidades handlers.
    ''' </summary>
    Friend Sub MenuVerDocumentos(ByVal iIdDelegacion As Integer)
        Dim oFiltrosPredefinidos As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim dtResultadosConsulta As DataTable
        Dim oFormResults As FormResultados
        Dim iOrderingColumn As Integer = -1
        Dim iRegistros As Integer
        Dim lOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering
        Dim alResultsConBasicData As ArrayList
        Dim sConsulta As String

        Try
            oFiltrosPredefinidos = New ComponentesDeServidor.FiltrosPredefinidosServidor
            sConsulta = DameFiltroConsulta()
            ' Asks for page 1 with 25 rows per page. iRegistros and the ordering column and
            ' direction are read after the call, so the call is relied on to fill them;
            ' iOrderingColumn starts at -1.
            dtResultadosConsulta = oFiltrosPredefinidos.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iRegistros, TiposEntidadesBuscables.Documentos, sConsulta, 25, 1, ActualLanguage, iOrderingColumn, lOrderingDirection, iIdDelegacion, True, True)

            If iRegistros > 0 Then
                ' A single hit skips the list: row 0 is wrapped in a one-element ArrayList and
                ' handed to LevantarElementosSeleccionados, the same method that handles the
                ' list's DataSelected event.
                If iRegistros = 1 Then
                    alResultsConBasicData = New ArrayList(1)
                    alResultsConBasicData.Add(dtResultadosConsulta.Rows(0))
                    m_frmMeFormFichaPersona.LevantarElementosSeleccionados(TiposEntidadesBuscables.Documentos, alResultsConBasicData)
                Else
                    ' The list is read-only for this use: select and search buttons are hidden and
                    ' only one row can be picked.
                    oFormResults = New FormResultados()
                    oFormResults.oWinPaginationDataGrid.OrderingColumn = iOrderingColumn
                    oFormResults.oWinPaginationDataGrid.OrderingDirection = lOrderingDirection
                    oFormResults.Consulta = sConsulta
                    oFormResults.buttonSelect.Visible = False
                    oFormResults.buttonSearch.Visible = False
                    oFormResults.EntidadABuscar = TiposEntidadesBuscables.Documentos
                    oFormResults.TabbedForm = True
                    oFormResults.MultipleSelection = False
                    ' RegisterCount gets the total from the count query, not the 25 rows bound, so
                    ' the pager can offer the remaining pages through the PreviousPage and
                    ' NextPage handlers.
                    oFormResults.oWinPaginationDataGrid.RegisterCount = iRegistros
                    oFormResults.BasicColumns = oFormResults.DameColumnasBasicas(dtResultadosConsulta, TiposEntidadesBuscables.Documentos)
                    AddHandler oFormResults.DataSelected, AddressOf m_frmMeFormFichaPersona.LevantarElementosSeleccionados
                    AddHandler oFormResults.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFormResults.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFormResults.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFormResults.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFormResults.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn
                    oFormResults.Bind(dtResultadosConsulta)
                    oFormResults.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)
                    oFormResults.ResourceKeyForText = "TextBusquedaDoc"
                    oFormResults.ShowBasicColumnsOnly()
                    ' The results form is handed to the host through OnFormShow, the same path
                    ' used for the organism form and the print configuration form.
                    m_frmMeFormFichaPersona.OnFormShow(oFormResults, True)
                    ' 25 matches the page size asked of the server above.
                    oFormResults.RowsPerPage = 25
                End If
            Else
                ShowMsg(GetString("TextNoExistenDocDePersona"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only the reference is dropped; the server component has no other cleanup here.
            If oFiltrosPredefinidos IsNot Nothing Then
                oFiltrosPredefinidos = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as MenuVerDocumentos, with Expedientes as the entity type and its own resource
    ''' keys; changes to one usually belong in both.
    ''' </summary>
    Friend Sub MenuVerExpedientes(ByVal iIdDelegacion As Integer)
        Dim oFiltrosPredefinidos As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim dtResultadosConsulta As DataTable
        Dim oFormResults As FormResultados
        Dim iOrderingColumn As Integer = -1
        Dim iRegistros As Integer
        Dim lOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering
        Dim alResultsConBasicData As ArrayList
        Dim sConsulta As String

        Try
            oFiltrosPredefinidos = New ComponentesDeServidor.FiltrosPredefinidosServidor
            sConsulta = DameFiltroConsulta()
            dtResultadosConsulta = oFiltrosPredefinidos.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iRegistros, TiposEntidadesBuscables.Expedientes, sConsulta, 25, 1, ActualLanguage, iOrderingColumn, lOrderingDirection, iIdDelegacion, True, True)

            If iRegistros > 0 Then
                If iRegistros = 1 Then
                    alResultsConBasicData = New ArrayList(1)
                    alResultsConBasicData.Add(dtResultadosConsulta.Rows(0))
                    m_frmMeFormFichaPersona.LevantarElementosSeleccionados(TiposEntidadesBuscables.Expedientes, alResultsConBasicData)
                Else
                    oFormResults = New FormResultados()
                    oFormResults.oWinPaginationDataGrid.OrderingColumn = iOrderingColumn
                    oFormResults.oWinPaginationDataGrid.OrderingDirection = lOrderingDirection
                    oFormResults.Consulta = sConsulta
                    oFormResults.buttonSelect.Visible = False
                    oFormResults.buttonSearch.Visible = False
                    oFormResults.EntidadABuscar = TiposEntidadesBuscables.Expedientes
                    oFormResults.TabbedForm = True
                    oFormResults.MultipleSelection = False
                    oFormResults.oWinPaginationDataGrid.RegisterCount = iRegistros
                    oFormResults.BasicColumns = oFormResults.DameColumnasBasicas(dtResultadosConsulta, TiposEntidadesBuscables.Expedientes)
                    AddHandler oFormResults.DataSelected, AddressOf m_frmMeFormFichaPersona.LevantarElementosSeleccionados
                    AddHandler oFormResults.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFormResults.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFormResults.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFormResults.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFormResults.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn
                    oFormResults.Bind(dtResultadosConsulta)
                    oFormResults.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)
                    oFormResults.ResourceKeyForText = "TextBusquedaExp"
                    oFormResults.ShowBasicColumnsOnly()
                    m_frmMeFormFichaPersona.OnFormShow(oFormResults, True)
                    oFormResults.RowsPerPage = 25
                End If
            Else
                ShowMsg(GetString("TextNoExistenExpDePersona"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oFiltrosPredefinidos IsNot Nothing Then
                oFiltrosPredefinidos = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Re-runs FormFichaPersona_Load; for an existing person this re-fetches everything from the
    ''' server, and for a new one it only resets titles and menus.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            FormFichaPersona_Load()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Creates a system user for the person if none exists yet. FormAltaUsuario is prefilled with
    ''' the NIF text and shown again for as long as it closes with Retry; OK shows a confirmation.
    ''' If a user already exists, its name is shown instead.
    ''' </summary>
    Friend Sub MenuCrearUsuarioDelSistema()
        Dim bContinuar As Boolean
        Dim oUsuarios As ComponentesDeServidor.Seguridad.Usuarios
        Dim sUsuarioDeEntidad As String
        Dim oFrmAltaUsuario As SolteVan.EvlaRex.Seguridad.FormAltaUsuario
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                oUsuarios = New ComponentesDeServidor.Seguridad.Usuarios
                If Not oUsuarios.ExisteUsuarioByIdEntidad(m_frmMeFormFichaPersona.IdEntidad) Then
                    oFrmAltaUsuario = New SolteVan.EvlaRex.Seguridad.FormAltaUsuario(m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text)
                    oFrmAltaUsuario.ChangeLanguage(Manager)
                    oFrmAltaUsuario.ChangeColor()

                    bContinuar = True
                    ' Trace: Retry shows the same dialog instance again; OK ends the loop with the
                    ' created-user message; any other result ends it silently.
                    Do While bContinuar
                        If oFrmAltaUsuario.ShowDialog() <> DialogResult.Retry Then
                            bContinuar = False
                            If oFrmAltaUsuario.DialogResult = DialogResult.OK Then ShowMsg(GetString("TextMessageUsuarioCreado"))
                        End If

                    Loop
                Else
                    ' A fresh Usuarios instance is used to read the user name linked to the
                    ' entity.
                    oUsuarios = New ComponentesDeServidor.Seguridad.Usuarios
                    sUsuarioDeEntidad = oUsuarios.GetUsuarioDeEntidad(m_frmMeFormFichaPersona.IdEntidad)
                    ShowError(GetString("TextUsuarioSistema") & vbCrLf & vbCrLf & sUsuarioDeEntidad)
                End If
            Else
                ShowError(GetString("TextCondicionEditar"))
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Handles Accept. An existing person is validated and saved, then returned to view mode. A new
    ''' person is validated and checked for a duplicate NIF; in user-creation mode the flow ends by
    ''' creating the system user and closing the form.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Dim iIdEntidad As Integer
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then 'Entidad preexistente
                ' If validation fails, ComprobarCamposObligatorios has already shown the message
                ' and the form stays in edit mode.
                If ComprobarCamposObligatorios() Then
                    GuardarCambios()
                    m_frmMeFormFichaPersona.SuspendLayout()
                    m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormFichaPersona.ResumeLayout()
                    m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = False
                    MenuEdicion(True)
                End If
            Else 'NUEVA ENTIDAD
                If ComprobarCamposObligatorios() Then
                    Dim oEntidad As New ComponentesDeServidor.Entidad
                    ' ExisteNIF reports whether the trimmed NIF is already used; when it is,
                    ' iIdEntidad is read afterwards as the id of the person that owns it.
                    If Not oEntidad.ExisteNIF(m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text.Trim, iIdEntidad) Then
                        GuardarNuevaPersona()
                        m_frmMeFormFichaPersona.SuspendLayout()
                        m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                        m_frmMeFormFichaPersona.ResumeLayout()
                        m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = False
                        MenuEdicion(True)
                    Else
                        ' In normal mode a duplicate NIF is an error and the form stays editable;
                        ' in user-creation mode the existing person is adopted, so the user is
                        ' created for that person instead of a duplicate.
                        If Not m_frmMeFormFichaPersona.m_bModoAltaUsuario Then
                            ShowError(GetString("TextExisteNif"))
                        Else
                            m_frmMeFormFichaPersona.IdEntidad = iIdEntidad
                        End If

                    End If
                    ' Runs after either branch. If the insert failed, GuardarNuevaPersona has set
                    ' IdEntidad back to -1, so MenuCrearUsuarioDelSistema only shows
                    ' TextCondicionEditar before the form closes.
                    If m_frmMeFormFichaPersona.m_bModoAltaUsuario Then
                        m_frmMeFormFichaPersona.Visible = False
                        m_frmMeFormFichaPersona.Refresh()
                        MenuCrearUsuarioDelSistema()
                        m_frmMeFormFichaPersona.Close()
                        m_frmMeFormFichaPersona.Dispose()
                    End If
                End If

            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Asks the server to delete the person and maps the known refusal codes to messages; any other
    ''' return value shows nothing, and the form itself is left as it is.
    ''' </summary>
    Friend Sub Eliminar()
        Dim oPersona As ComponentesDeServidor.Entidades.Persona
        Dim iCodErr As integer

        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                oPersona = New ComponentesDeServidor.Entidades.Persona
                iCodErr=oPersona.BorrarPersona(m_frmMeFormFichaPersona.IdEntidad)
                If iCodErr = -2 then ' Es encargante
                    ShowMsg(GetString("TextEntidadEsEncargante"))
                Elseif iCodErr = -3 then ' Es representante
                    ShowMsg(GetString("TextEntidadEsRepresentante"))
                Elseif iCodErr = -1 then ' Es arquitecto
                    ShowMsg(GetString("TextEntidadEsArquitecto"))
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oPersona = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Handles Cancel. For an existing person the controls are refilled from m_dSetPersona without
    ''' a server call, which discards the edits; a new, unsaved person closes and disposes the form.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then 'Entidad preexistente
                ' m_dSetPersona holds the last loaded or saved values, since GuardarCambios
                ' commits into it on each save.
                CargarDataSetPersonaEnControles()
                m_frmMeFormFichaPersona.SuspendLayout()
                m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaPersona.ResumeLayout()
                m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = False
                MenuEdicion(True)
            Else 'NUEVA ENTIDAD
                m_frmMeFormFichaPersona.Close()
                m_frmMeFormFichaPersona.Dispose()
                ' After this the class holds no form reference.
                m_frmMeFormFichaPersona = Nothing
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the language-dependent parts: the address, phone and mail lists are re-fetched
    ''' with the current language, and an existing person's title and age are recalculated. Both
    ''' DataSet checks skip the work when nothing has been loaded, as after MenuNuevo.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            If m_frmMeFormFichaPersona.IdEntidad <> -1 Then
                If Not m_dSetDomTelMails Is Nothing Then
                    ' GetDomTelMails takes ActualLanguage, so the lists must be fetched again
                    ' rather than only redisplayed.
                    CargarDataSetDomTelMails()
                    m_frmMeFormFichaPersona.UcDirecciones.CargarListaDirecciones(m_dSetDomTelMails.Tables("Domicilios"))
                    m_frmMeFormFichaPersona.UcDirecciones.CargarListaTelefonos(m_dSetDomTelMails.Tables("Telefonos"))
                    m_frmMeFormFichaPersona.UcDirecciones.CargarListaMails(m_dSetDomTelMails.Tables("Mails"))
                End If
                If Not m_dSetPersona Is Nothing Then
                    EstablecerPropiedadesFormulario("existente")
                    m_frmMeFormFichaPersona.UcDatosPersona.CalcularValorDeEdad()
                    m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.View)
                End If
            Else
                EstablecerPropiedadesFormulario("nuevo")
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Converts the person into an organism on the server, clears this form's FormId so it no
    ''' longer carries the "Persona" identifier, then opens an organism form for the same id through
    ''' OnFormShow.
    ''' </summary>
    Friend Sub MenuConvertirAOrganismo()
        Try
            Dim oPersona As New ComponentesDeServidor.Entidades.Persona
            oPersona.ConvertirAOrganismo (m_frmMeFormFichaPersona.IdEntidad, _
                                        EvlaRex.EstadoDeUsuario.UsuarioConectado)
            m_frmMeFormFichaPersona.FormId = ""

            Dim oFormEntidades As New FormFichaOrganismo(m_frmMeFormFichaPersona.IdEntidad)
            m_frmMeFormFichaPersona.OnFormShow(oFormEntidades, True)


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Private Methods"

    'Carga del dataset con los datos de la persona con identificador m_frmMeFormFichaPersona.IdEntidad
    Private Sub CargarDataSetPersona()
        ' Callers read the result through Tables(0).Rows(0), so GetPersona is expected to return a
        ' single row for the id.
        Dim oPersona As ComponentesDeServidor.Entidades.Persona
        Try
            oPersona = New ComponentesDeServidor.Entidades.Persona
            m_dSetPersona = oPersona.GetPersona(m_frmMeFormFichaPersona.IdEntidad)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oPersona = Nothing
        End Try
    End Sub
    'Carga del dataset en los controles
    Private Sub CargarDataSetPersonaEnControles()
        ' Copies the single person row into the controls. An empty table fails at Rows(0) and ends
        ' as a LogSavedException. Observaciones, Fecha_Nacimiento and Sexo may be DBNull; the
        ' other text columns are converted with CStr directly.
        Dim oDataRow As DataRow
        Try
            oDataRow = m_dSetPersona.Tables(0).Rows(0)
            ' A blank NIF is shown as the TextSinNIF resource text, so the box is never empty for
            ' an existing person.
            If CStr(oDataRow.Item(CAMPO_NIF)).Trim <> "" Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text = CStr(oDataRow.Item(CAMPO_NIF))
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text = GetString("TextSinNIF")
            End If
            If IsDBNull(oDataRow.Item(CAMPO_OBSERVACIONES)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text = ""
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text = CStr(oDataRow.Item(CAMPO_OBSERVACIONES))
            End If
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text = CStr(oDataRow.Item(CAMPO_NOMBRE))
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text = CStr(oDataRow.Item(CAMPO_APELLIDO1))
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text = CStr(oDataRow.Item(CAMPO_APELLIDO2))
            If IsDBNull(oDataRow.Item(CAMPO_NACIMIENTO)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked = False
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked = True
                m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value = CDate(oDataRow.Item(CAMPO_NACIMIENTO))
            End If
            ' Trace: Sexo DBNull clears both radios; "H" selects Hombre; any other stored value
            ' selects Mujer.
            If IsDBNull(oDataRow.Item(CAMPO_SEXO)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked = False
                m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked = False
            Else
                If oDataRow.Item(CAMPO_SEXO) = "H" Then
                    m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked = True
                    m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked = False
                Else
                    m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked = False
                    m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked = True
                End If
            End If
            If CBool(oDataRow.Item(CAMPO_EMPLEADO)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked = True
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked = False
            End If
            ' For an architect the five editing menus are disabled here; the other branch does not
            ' enable them, and MenuEdicion(True) later re-enables four of them but never
            ' WinMenuEditarDatos.
            If CBool(oDataRow.Item(CAMPO_ARQUITECTO)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked = True
                m_frmMeFormFichaPersona.WinMenuEditarDatos.Enabled = False
                m_frmMeFormFichaPersona.WinMenuEditarDirecciones.Enabled = False
                m_frmMeFormFichaPersona.WinMenuEditarTelefonos.Enabled = False
                m_frmMeFormFichaPersona.WinMenuEditarMails.Enabled = False
                m_frmMeFormFichaPersona.WinMenuCambioNif.Enabled = False
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked = False
            End If
            If CBool(oDataRow.Item(CAMPO_ENCARGANTE)) Then
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked = True
            Else
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked = False
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDataRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' The DataSet comes back in the current language, which is why ChangeLanguage calls this
    ''' again.
    ''' </summary>
    Private Sub CargarDataSetDomTelMails()
        Dim oPersona As ComponentesDeServidor.Entidades.Persona
        Try
            oPersona = New ComponentesDeServidor.Entidades.Persona
            m_dSetDomTelMails = oPersona.GetDomTelMails(m_frmMeFormFichaPersona.IdEntidad, ActualLanguage)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oPersona = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Needs m_dSetDomTelMails to be filled first; each table is handed to the matching list on
    ''' UcDirecciones by name.
    ''' </summary>
    Private Sub CargarDataSetDomTelMailEnControles()
        Try
            m_frmMeFormFichaPersona.UcDirecciones.CargarListaDirecciones(m_dSetDomTelMails.Tables("Domicilios"))
            m_frmMeFormFichaPersona.UcDirecciones.CargarListaTelefonos(m_dSetDomTelMails.Tables("Telefonos"))
            m_frmMeFormFichaPersona.UcDirecciones.CargarListaMails(m_dSetDomTelMails.Tables("Mails"))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Saves an existing person only when something differs from the baseline row. Name, surnames
    ''' and the three flags are compared in one test; Observaciones, birth date and sex are compared
    ''' one by one with DBNull handled and written into the row as they differ. When any change is
    ''' found, the remaining values are written, UpdatePersona receives every current value, and the
    ''' row is committed.
    ''' </summary>
    Private Sub GuardarCambios()
        Dim oPersona As ComponentesDeServidor.Entidades.Persona
        Dim oRow As DataRow
        Dim bCambiosEnDatos As Boolean

        Dim dtFechaNacimiento As DateTime
        Dim sSexo As String
        Try
            oRow = m_dSetPersona.Tables(0).Rows(0)
            'comprobar si hay cambios en los datos
            If m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim <> oRow.Item(CAMPO_NOMBRE) OrElse _
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim <> oRow.Item(CAMPO_APELLIDO1) OrElse _
                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text.Trim <> oRow.Item(CAMPO_APELLIDO2) OrElse _
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked <> oRow.Item(CAMPO_EMPLEADO) OrElse _
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked <> oRow.Item(CAMPO_ARQUITECTO) OrElse _
                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked <> oRow.Item(CAMPO_ENCARGANTE) Then
                bCambiosEnDatos = True
            End If
            'Observaciones
            If IsDBNull(oRow.Item(CAMPO_OBSERVACIONES)) Then
                If Not m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim = "" Then
                    bCambiosEnDatos = True
                    oRow.Item(CAMPO_OBSERVACIONES) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim
                End If
            Else
                If m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim <> oRow.Item(CAMPO_OBSERVACIONES) Then
                    bCambiosEnDatos = True
                    oRow.Item(CAMPO_OBSERVACIONES) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim
                End If
            End If
            'Fecha_Nacimiento
            If IsDBNull(oRow.Item(CAMPO_NACIMIENTO)) Then
                If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                    bCambiosEnDatos = True
                    oRow.Item(CAMPO_NACIMIENTO) = m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value
                End If
            Else
                If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                    If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value <> oRow.Item(CAMPO_NACIMIENTO) Then
                        bCambiosEnDatos = True
                        oRow.Item(CAMPO_NACIMIENTO) = m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value
                    End If
                Else
                    oRow.Item(CAMPO_NACIMIENTO) = DBNull.Value
                    bCambiosEnDatos = True
                End If
            End If
            'Sexo
            If IsDBNull(oRow.Item(CAMPO_SEXO)) Then
                If m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked = True OrElse _
                   m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked = True Then
                    bCambiosEnDatos = True
                    If m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked Then
                        oRow.Item(CAMPO_SEXO) = "H"
                    Else
                        oRow.Item(CAMPO_SEXO) = "M"
                    End If
                End If
            Else
                If oRow.Item(CAMPO_SEXO) = "H" AndAlso m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked() = True Then
                    bCambiosEnDatos = True
                    oRow.Item(CAMPO_SEXO) = "M"
                End If
                If oRow.Item(CAMPO_SEXO) = "M" AndAlso m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked() = True Then
                    bCambiosEnDatos = True
                    oRow.Item(CAMPO_SEXO) = "H"
                End If
            End If

            ' Name, surnames and flags are written to the row only here, after the comparison
            ' above, so they are not part of the per-field checks.
            If bCambiosEnDatos Then
                oRow.Item(CAMPO_NOMBRE) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim
                oRow.Item(CAMPO_APELLIDO1) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim
                oRow.Item(CAMPO_APELLIDO2) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text.Trim
                If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked Then
                    oRow.Item(CAMPO_EMPLEADO) = 1
                Else
                    oRow.Item(CAMPO_EMPLEADO) = 0
                End If
                If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked Then
                    oRow.Item(CAMPO_ARQUITECTO) = 1
                Else
                    oRow.Item(CAMPO_ARQUITECTO) = 0
                End If
                If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked Then
                    oRow.Item(CAMPO_ENCARGANTE) = 1
                Else
                    oRow.Item(CAMPO_ENCARGANTE) = 0
                End If
                If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                    dtFechaNacimiento = m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value
                Else
                    ' Nothing on a DateTime gives its default value, which is what UpdatePersona
                    ' receives for an unchecked picker.
                    dtFechaNacimiento = Nothing
                End If
                ' sSexo stays Nothing when neither radio is checked.
                If m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked Then
                    sSexo = "H"
                ElseIf m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked Then
                    sSexo = "M"
                End If
                'completar el resto de datos
                oPersona = New ComponentesDeServidor.Entidades.Persona
                ' The NIF is the stored one unchanged, not the box's text, which shows TextSinNIF
                ' for a blank NIF; it is changed only through FormCambioNif.
                oPersona.UpdatePersona(m_frmMeFormFichaPersona.IdEntidad, _
                                       CStr(oRow.Item(CAMPO_NIF)).Trim, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text.Trim, _
                                       dtFechaNacimiento, _
                                       sSexo, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked, _
                                       m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim, _
                                       UsuarioConectado)
                ' Commits the row only after UpdatePersona returns, so the committed row is the
                ' baseline for the next comparison and for Cancel.
                m_dSetPersona.AcceptChanges()
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Inserts a new person. It first builds a one-row table with the same columns as a loaded
    ''' person, so that after a successful insert Cancel and GuardarCambios can work on
    ''' m_dSetPersona without a reload. On success the new id goes into the row and the form and the
    ''' form is retitled; a return of -1 drops the DataSet and keeps the entity new.
    ''' </summary>
    Private Sub GuardarNuevaPersona()
        Dim dtPersonaTemp As DataTable
        ' Eleven slots, indices 0 to 10, one per column in the order the Columns.Add calls below
        ' create them; values and columns must stay in step.
        Dim oRowTemp(10) As Object
        Dim dtFechaNacimiento As DateTime
        Dim sSexo As String
        Dim oPersona As ComponentesDeServidor.Entidades.Persona
        Dim iIdPersona As Integer

        Try
            'crear el dataset a partir de los datos
            dtPersonaTemp = New DataTable
            dtPersonaTemp.Columns.Add(CAMPO_ID_ENTIDAD, System.Type.GetType("System.Int64"))
            ' Placeholder id, replaced by the id InsertPersona returns.
            oRowTemp(0) = 0
            dtPersonaTemp.Columns.Add(CAMPO_NIF, System.Type.GetType("System.String"))
            oRowTemp(1) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text.Trim
            dtPersonaTemp.Columns.Add(CAMPO_OBSERVACIONES, System.Type.GetType("System.String"))
            oRowTemp(2) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim
            dtPersonaTemp.Columns.Add(CAMPO_NOMBRE, System.Type.GetType("System.String"))
            oRowTemp(3) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim
            dtPersonaTemp.Columns.Add(CAMPO_APELLIDO1, System.Type.GetType("System.String"))
            oRowTemp(4) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim
            dtPersonaTemp.Columns.Add(CAMPO_APELLIDO2, System.Type.GetType("System.String"))
            oRowTemp(5) = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text.Trim
            dtPersonaTemp.Columns.Add(CAMPO_NACIMIENTO, System.Type.GetType("System.DateTime"))
            If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                oRowTemp(6) = m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value
            Else
                oRowTemp(6) = DBNull.Value
            End If
            dtPersonaTemp.Columns.Add(CAMPO_SEXO, System.Type.GetType("System.String"))
            ' With neither radio checked, slot 7 stays Nothing, which Rows.Add stores as the
            ' column default, DBNull, the same "no sex" state a loaded row uses.
            If m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked Then
                oRowTemp(7) = "H"
            ElseIf m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked Then
                oRowTemp(7) = "M"
            End If
            ' Flags are stored as Byte 1 or 0, the same values GuardarCambios writes.
            dtPersonaTemp.Columns.Add(CAMPO_EMPLEADO, System.Type.GetType("System.Byte"))
            If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked Then
                oRowTemp(8) = 1
            Else
                oRowTemp(8) = 0
            End If
            dtPersonaTemp.Columns.Add(CAMPO_ARQUITECTO, System.Type.GetType("System.Byte"))
            If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked Then
                oRowTemp(9) = 1
            Else
                oRowTemp(9) = 0
            End If
            dtPersonaTemp.Columns.Add(CAMPO_ENCARGANTE, System.Type.GetType("System.Byte"))
            If m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked Then
                oRowTemp(10) = 1
            Else
                oRowTemp(10) = 0
            End If
            dtPersonaTemp.Rows.Add(oRowTemp)
            'crear el nuevo dataset con la tabla temporal
            m_dSetPersona = New DataSet
            m_dSetPersona.Tables.Add(dtPersonaTemp)
            'obtener los datos adicionales
            If m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                dtFechaNacimiento = m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value
            Else
                dtFechaNacimiento = Nothing
            End If
            If m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked Then
                sSexo = "H"
            ElseIf m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked Then
                sSexo = "M"
            End If
            'guardar en la bbdd
            oPersona = New ComponentesDeServidor.Entidades.Persona
            ' Sends the trimmed texts, the birth date (the DateTime default when unchecked) and
            ' the sex (Nothing when unset) to the server, which returns the new id or -1.
            iIdPersona = oPersona.InsertPersona(m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text.Trim, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text.Trim, _
                                                dtFechaNacimiento, _
                                                sSexo, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked, _
                                                m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text.Trim, _
                                                UsuarioConectado)

            ' -1 is treated as a failed insert.
            If iIdPersona <> -1 Then
                m_dSetPersona.Tables(0).Rows(0)(CAMPO_ID_ENTIDAD) = iIdPersona
                m_dSetPersona.AcceptChanges()
                m_frmMeFormFichaPersona.IdEntidad = iIdPersona
                ' Sets FormId to "Persona" plus the new id and the caption to the NIF text, the
                ' same state an existing person gets when loaded.
                EstablecerPropiedadesFormulario("existente")
            Else
                m_dSetPersona.Dispose()
                m_dSetPersona = Nothing
                m_frmMeFormFichaPersona.IdEntidad = -1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when NIF, Nombre and the first surname are non-blank after trimming; the
    ''' second surname is optional. Any failure shows the single TextFaltanDatos message. Trace: NIF
    ''' "  " fails. For an existing person with a blank NIF the box holds the TextSinNIF text, so
    ''' that check passes.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            ComprobarCamposObligatorios = True
            If m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text.Trim = "" Then
                ComprobarCamposObligatorios = False
            ElseIf m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text.Trim = "" Then
                ComprobarCamposObligatorios = False
            ElseIf m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text.Trim = "" Then
                ComprobarCamposObligatorios = False
            End If
            If Not ComprobarCamposObligatorios Then ShowError(GetString("TextFaltanDatos"))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Resets every control to an empty new person and sets IdEntidad to -1 first, so later calls
    ''' see a new entity; ends in edit mode with the entry panel enabled.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            m_frmMeFormFichaPersona.IdEntidad = -1
            'Datos persona
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text = ""
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Enabled = True

            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text = ""
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text = ""
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text = ""
            ' The birth date picker value is set to today's date.
            m_frmMeFormFichaPersona.UcDatosPersona.WinDateTimePickerNacimiento.Value = Now.Date
            m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonHombre.Checked = False
            m_frmMeFormFichaPersona.UcDatosPersona.WinRadioButtonMujer.Checked = False
            m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxArquitecto.Checked = False
            m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEmpleado.Checked = False
            m_frmMeFormFichaPersona.UcDatosPersona.WinCheckBoxEncargante.Checked = False
            m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxObservaciones.Text = ""
            'Direcciones
            m_frmMeFormFichaPersona.UcDirecciones.Limpiar()
            'Cambio del modo de los controles
            m_frmMeFormFichaPersona.SuspendLayout()
            m_frmMeFormFichaPersona.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormFichaPersona.ResumeLayout()
            m_frmMeFormFichaPersona.WinRoundPanel1.Enabled = True
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Dropping both DataSets makes ChangeLanguage skip its reloads until new data is fetched or a
    ''' new person is saved.
    ''' </summary>
    Private Sub LimpiarVariables()
        Try
            m_dSetPersona = Nothing
            m_dSetDomTelMails = Nothing
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Returns True as soon as any character other than a space is found and stops scanning there.
    ''' Trace: "  A" stops at index 2 with True; "" and "   " return False. A Nothing argument fails
    ''' on Length and ends as a LogSavedException.
    ''' </summary>
    Private Function HayNifIntroducido(ByVal sCadena As String) As Boolean
        Dim iLargo As Integer
        Dim i As Integer
        Dim bRespuesta As Boolean
        Dim bNifIntroducido As Boolean
        Try
            iLargo = sCadena.Length
            bRespuesta = False
            bNifIntroducido = False
            i = 0
            Do While bNifIntroducido = False And i < iLargo
                If sCadena.Chars(i).ToString <> " " Then
                    bNifIntroducido = True
                    bRespuesta = True
                End If
                i = i + 1
            Loop
            Return bRespuesta
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds the search condition "( DEE.NIF = literal )" used by both search menus. The NIF text,
    ''' untrimmed, goes through QueryLiteral.FromString of the "DBCache" database before it is
    ''' placed in the condition.
    ''' </summary>
    Private Function DameFiltroConsulta() As String
        Dim sTempConsulta As String
        Try
            sTempConsulta = "( " & _
                            "DEE.NIF = " & Database.Item("DBCache").QueryLiteral.FromString(m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text) & _
                            " )"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sTempConsulta
    End Function
    ''' <summary>
    ''' Enables or disables the menus that act on a saved entity: True after a save, cancel or
    ''' successful insert, False while editing or for a new person. WinMenuCrearUsuario may be
    ''' Nothing on the form, hence the check. WinMenuEditarDatos is not touched here.
    ''' </summary>
    Private Sub MenuEdicion(ByVal bEdicion As Boolean)
        Try
            m_frmMeFormFichaPersona.WinMenuEditarDirecciones.Enabled = bEdicion
            m_frmMeFormFichaPersona.WinMenuEditarTelefonos.Enabled = bEdicion
            m_frmMeFormFichaPersona.WinMenuEditarMails.Enabled = bEdicion
            m_frmMeFormFichaPersona.WinMenuCambioNif.Enabled = bEdicion
            If Not m_frmMeFormFichaPersona.WinMenuCrearUsuario Is Nothing Then _
               m_frmMeFormFichaPersona.WinMenuCrearUsuario.Enabled = bEdicion
            m_frmMeFormFichaPersona.WinMenuVerDocumentos.Enabled = bEdicion
            m_frmMeFormFichaPersona.WinMenuVerExpedientes.Enabled = bEdicion
            ' Delegation searches and envelope printing are handled only when TORNERA
            ' is False; the delete menu is handled only when it is True.
            If Not TORNERA Then
                m_frmMeFormFichaPersona.WinMenuVerDocumentosDelegacion.Enabled = bEdicion
                m_frmMeFormFichaPersona.WinMenuVerExpedientesDelegacion.Enabled = bEdicion
            End If
            m_frmMeFormFichaPersona.WinMenuRefrescar.Enabled = bEdicion
            If Not TORNERA Then
                m_frmMeFormFichaPersona.WinMenuImprimirSobres.Enabled = bEdicion
            End If

            If TORNERA Then
                m_frmMeFormFichaPersona.m_oWinMenuBorrar.Enabled = bEdicion
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' "nuevo" titles the form with the new-person text, replaced by the user-creation text in that
    ''' mode. "existente" builds the title from the three name boxes, sets FormId, and uses the NIF
    ''' box as the caption, so the boxes must be filled first. Any other string changes nothing.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            Select Case sTipo
                Case "nuevo"
                    m_frmMeFormFichaPersona.EstablecerTitulo(GetString("TextNuevaPersona"))
                    m_frmMeFormFichaPersona.Text = GetString("TextNuevaPersona")
                    If m_frmMeFormFichaPersona.m_bModoAltaUsuario Then
                        m_frmMeFormFichaPersona.EstablecerTitulo(GetString("TextAltaDatosPersonalesUsuario"))
                        m_frmMeFormFichaPersona.Text = GetString("TextAltaDatosPersonalesUsuario")
                    End If

                Case "existente"
                    m_frmMeFormFichaPersona.EstablecerTitulo(m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNombre.Text & " " & _
                                                             m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxPApellido.Text & " " & _
                                                             m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxSApellido.Text)
                    ' Trace: IdEntidad 42 gives FormId "Persona42".
                    m_frmMeFormFichaPersona.FormId = "Persona" & m_frmMeFormFichaPersona.IdEntidad
                    m_frmMeFormFichaPersona.Text = m_frmMeFormFichaPersona.UcDatosPersona.WinTextBoxNIF.Text
            End Select
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Prepares envelope printing for the person's Particular address and opens the print
    ''' configuration form through OnFormShow, passing the form's print preview document and the
    ''' connected user's entity id and delegation code.
    ''' </summary>
    Friend Sub MenuImprimirSobres()

        Try
            ' The empty content object is passed into LeerContenidoImprimibleSobre and replaced by
            ' what it returns.
            Dim oDatosImprimibles As New ContenidoImprimible
            Dim oFormConfigImpresion As FormConfiguracionImpresion
            Dim oUtilidadesImpresion As New UtilidadesImpresion
            oDatosImprimibles = oUtilidadesImpresion.LeerContenidoImprimibleSobre(Nothing, _
                                                                                 oDatosImprimibles, _
                                                                                 m_frmMeFormFichaPersona.IdEntidad, _
                                                                                 ComponentesDeServidor.Constantes.TiposDomicilios.Particular)

            oFormConfigImpresion = New FormConfiguracionImpresion(ComponentesDeServidor.Constantes.TiposImprimibles.Sobres, _
                                                                  m_frmMeFormFichaPersona.PrintPreviewDialogPersona.Document, _
                                                                  oDatosImprimibles, _
                                                                  EstadoDeUsuario.IdEntidadUsuario, _
                                                                  EstadoDeUsuario.CodigoDelegacion)
            m_frmMeFormFichaPersona.OnFormShow(oFormConfigImpresion, True)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
