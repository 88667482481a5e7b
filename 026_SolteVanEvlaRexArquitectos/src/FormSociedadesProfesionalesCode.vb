' Drives the professional-society maintenance screen: FormSociedadesProfesionales forwards its
' events to the Friend methods here, and these read and write the form's controls directly through
' m_frmFormSociedades. Refrescar loads one DataSet from the server holding members, society
' characteristics and past members, binds the members to GridSociedades and fills the
' characteristics panel. New members are found with the search panel, loaded into the person panel
' and, on accept, appended to the bound member table; those rows reach the server only when
' butonAceptar_Click passes its duplicate, percentage, withdrawal-reason and date checks.
' Characteristics are saved separately by buttonAceptarDatosSociedad_Click. FormSociedades_Load
' must run first, since it loads the reason lookup table and the DataSet everything else reads.
' Most methods log unexpected exceptions remotely and rethrow them as LogSavedException, so each
' failure is logged once.
Option Explicit On
Option Infer Off
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.IO
Imports System.Net
Imports System.Configuration
Imports System.Drawing.Imaging


''' <summary>
''' Holds the state and logic behind one FormSociedadesProfesionales instance. The form calls the
''' Friend handlers, and this class reaches back into the form's controls by name, so every control
''' referenced here must exist on that form.
''' </summary>
Public Class FormSociedadesProfesionalesCode

#Region "Declaraciones"

#Region "Constantes"

	'Contiene el porcentaje máximo que puede tener la suma de todos los socios de una sociedad profesional
	Private Const PORCENTAJE_MAXIMO_SUMA_SOCIOS As Double = 100.0
	''' <summary>
	''' Tolerance applied to percentage totals. ComprobarPorcentajes accepts a rounded total from
	''' 99.99 to 100.01, so three members at 33.33 (total 99.99) pass.
	''' ComprobarPorcentajesColegiados accepts a colegiado total down to 49.99.
	''' </summary>
	Private Const DESVIACION_PERMITIDA As Double = 0.01

    'Contiene el porcentaje mínimo que debe tener la suma de todos los socios colegiados
    Private Const PORCENTAJE_MINIMO_SUMA_SOCIOS_COLEGIADOS As Double = 50.0


    ''' <summary>
    ''' Column names of the single person row kept in m_dSetDatosPersona. Both the row returned by
    ''' Persona.GetPersona and the table built by GuardarNuevaPersona are read and written through
    ''' these names, so the two must keep the same columns.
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
    ''' Name of the member table inside m_dSetDatos. GridSociedades shows it, every pre-save check
    ''' walks it, and SalvarDatosSociedades sends it to the server.
    ''' </summary>
    Private Const TABLA_SOCIEDADES As String = "SociedadesProfesionales"

#End Region

#Region "Variables"

    ''' <summary>
    ''' id_entidad of the person loaded in the member panel, or -1 when there is none.
    ''' buttonAceptarProfesional_Click uses -1 to choose between creating a new person and updating
    ''' a loaded one. A successful add resets it through LimpiarFormPersonas.
    ''' </summary>
    Private m_iIdPersona As Integer
    ''' <summary>
    ''' Cached person data; the first row of its first table is compared with the panel and updated
    ''' from it. It comes from Persona.GetPersona or from the one-row table built by
    ''' GuardarNuevaPersona, and it is Nothing after LimpiarFormPersonas.
    ''' </summary>
    Private m_dSetDatosPersona As DataSet
    Private CambiarAModoEdicion() As Object
    ''' <summary>
    ''' Colegiado number of the selected member, or -1 for a person added as a plain professional.
    ''' It decides which grid-add routine runs, is written into the new row, and forms part of the
    ''' photo file name in HiloCargarFotoColegiado.
    ''' </summary>
    Private m_iIdColegiado As Integer
    ''' <summary>
    ''' True while adding colegiados (architect search, fields locked to architect) and False while
    ''' adding other professionals. DataSelected, OcultarMostrarControlesPersona,
    ''' ComprobarCamposObligatorios and CargaDatosPersonaEnControles all branch on it, so it must be
    ''' set before the panel is shown.
    ''' </summary>
    Private m_bAgregarCol As Boolean
    ''' <summary>
    ''' Toggled by MenuVerDatosAdministrador to show or hide the administrator columns of
    ''' GridSociedades. m_bModoVerAdminHistorico does the same for gridHistorialMiembros, so each
    ''' grid keeps its own state.
    ''' </summary>
    Private m_bModoVerAdmin As Boolean
    Private m_bModoVerAdminHistorico As Boolean
    ''' <summary>
    ''' Withdrawal-reason lookup table in the current language, loaded by CargarTipos. The reason
    ''' combo and the Historico column of both member grids bind to it, so it must be loaded before
    ''' Refrescar or either configure routine runs.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Result flags of ComprobarPorcentajes and ComprobarPorcentajesColegiados. They persist
    ''' between calls: butonAceptar_Click reads them right after each check, and
    ''' gridSociedades_PrepareViewStyleInfo paints from m_bErrorEnPorcentajes until the next check
    ''' changes it.
    ''' </summary>
    Private m_bErrorEnPorcentajes As Boolean
    Private m_bErrorEnPorcentajesSociosCol As Boolean
    ''' <summary>
    ''' Colegiado id of the society itself, taken from the constructor. It becomes
    ''' Id_Colegiado_Sociedad in every new member row, and it identifies the society when
    ''' characteristics are saved and when their history is loaded.
    ''' </summary>
    Private m_iIColegiadoSociedad As Integer
    Private m_sDenominacion As String
    Private m_sNIF As String
    Private m_iTipoEntidadBuscable As Integer
    ''' <summary>
    ''' The form whose controls this class drives. Every UI read and write goes through it, and the
    ''' constructor sets it before anything else runs.
    ''' </summary>
    Private m_frmFormSociedades As FormSociedadesProfesionales
    ''' <summary>
    ''' Server data for the society, loaded by GetDatosSociedad and replaced whole by
    ''' SalvarDatosSociedades. Its tables SociedadesProfesionales (members), Sociedades
    ''' (characteristics, row 0) and SociedadesProfesionalesHistorico (past members) are all read by
    ''' name.
    ''' </summary>
    Private m_dSetDatos As DataSet
    ''' <summary>
    ''' Set once FormSociedades_Load has loaded the lookup data. Until then ChangeLanguage does
    ''' nothing.
    ''' </summary>
    Private bCodeDefinido As Boolean
    ''' <summary>
    ''' Whether the user may manage architects, set by CargarPermisos. When False the form is put
    ''' into consultation mode, and btSave stays disabled when the view returns to current members.
    ''' </summary>
    Private bPermisoGestionArquitecto As Boolean

#End Region

#Region "Declaraciones de búsqueda"

	''' <summary>
	''' Advanced search manager. A new one is created for each request, and because the field is
	''' WithEvents its DataSelected and FormShow events reach the handlers below.
	''' </summary>
	Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada
    ''' <summary>
    ''' Results form currently open. It is kept so CerrarFormularioDeResultadosDeBusqueda can close
    ''' it from DataSelected while its ShowDialog call is still waiting.
    ''' </summary>
    Private WithEvents m_frmResultadosBusqueda As FormResultados

#End Region


    ''' <summary>
    ''' Raised with a card form (architect or person) for the host to display. This class only
    ''' creates the card and never shows it itself.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    'define el tipo de parámetro que llevará el evento
    Public Delegate Sub DelegadoDeBorradoRestauradoDeFilas(ByVal dRow As DataRow)

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Stores the form and the society data, then sets the title. EstablecerPropiedadesFormulario
    ''' reads the form's Id_Colegiado, so m_frmFormSociedades must be assigned first. Data loading
    ''' waits for FormSociedades_Load.
    ''' </summary>
    Public Sub New(ByVal frmFormSociedades As FormSociedadesProfesionales, ByVal iIColegiado As Integer, ByVal Denominacion As String, ByVal NIF As String)

        Try
            m_frmFormSociedades = frmFormSociedades
            m_iIColegiadoSociedad = iIColegiado
            m_sDenominacion = Denominacion
            m_sNIF = NIF

            EstablecerPropiedadesFormulario()
        Catch errsav As LogSavedException
            ' This catch pair repeats through the class. A LogSavedException is already logged and
            ' passes up unchanged. Any other exception is logged remotely and replaced by a
            ' LogSavedException, so each failure is logged once.
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Reads the architect-management permission. Unlike the other methods it shows errors itself
    ''' instead of rethrowing, so on the first load a failure leaves the flag at False and the form
    ''' opens in consultation mode.
    ''' </summary>
    Private Sub CargarPermisos()

        Try
            If Seguridad.Permisos.PermisosUsuario IsNot Nothing Then
                Me.bPermisoGestionArquitecto = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos)
            Else
                Me.bPermisoGestionArquitecto = False 'Si es nulo el Permisos es que no está conectado
            End If
        Catch ex As LogSavedException
            winmsgform.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            winmsgform.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Ends a membership instead of deleting the row. Stamping Fecha_Final removes the member from
    ''' the percentage totals and the duplicate check, and ComprobarMotivosBaja then requires a
    ''' withdrawal reason for that row before saving.
    ''' </summary>
    Friend Sub BorrarFila(ByVal dRow As DataRow)


        Try
            dRow("Fecha_Final") = Now

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub


    ''' <summary>
    ''' Paint handler for GridSociedades. After a failed percentage check, model column 3 of every
    ''' data row is drawn red; row 0 is the header and keeps its style. The flag changes only when
    ''' ComprobarPorcentajes runs, so the colour stays until the next check and repaint.
    ''' </summary>
    Friend Sub gridSociedades_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            If m_bErrorEnPorcentajes AndAlso e.ColIndex = 3 AndAlso e.RowIndex <> 0 Then e.Style.BackColor = Drawing.Color.Red
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Save handler for the member grid. A duplicate open member stops everything. Otherwise the
    ''' four remaining checks run in turn, each showing its own message and moving the grid's
    ''' current cell. The table is sent only if it has changes, every check passed and the user
    ''' confirms. After saving, the grid is rebound because the DataSet has been replaced.
    ''' </summary>
    Friend Sub butonAceptar_Click()

        Dim bFechasInvalidas As Boolean
        Dim bRepetidos As Boolean
        Dim bMotivoOK As Boolean

        Try
            ' Checked first: with a member open twice, the percentage sums would count that member
            ' twice.
            bRepetidos = ComprobarProfesionalesRepetidos()
            If bRepetidos Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageSociedadProfesionalHaySociosRepetidos"))
            End If
            If Not bRepetidos Then
                ComprobarPorcentajes()
                If m_bErrorEnPorcentajes Then
                    winmsgform.ShowError(ResourcesPool.GetString("TextMessageSumaPorcentajesIncorrecta"))

                    ' Refresh repaints the red percentage cells. The current cell then moves to
                    ' model column 13 of the same row, which the comment in
                    ' GridSociedades_CurrentCellChanged calls the end-date column.
                    m_frmFormSociedades.GridSociedades.Refresh()
                    m_frmFormSociedades.GridSociedades.Focus()
                    'Corrección columna activa del grid
                    m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, 13)
                End If

                'Se crea la comprobación de porcentaje >= 50% para arquitectos colegiados
                ComprobarPorcentajesColegiados()
                If m_bErrorEnPorcentajesSociosCol Then
                    winmsgform.ShowError(ResourcesPool.GetString("TextMessageSumaPorcentajesIncorrectaDeSociosColegiados"))

                    m_frmFormSociedades.GridSociedades.Refresh()
                    m_frmFormSociedades.GridSociedades.Focus()
                    'Corrección columna activa del grid
                    m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, 13)
                End If

                ' Each row must have both an end date and a withdrawal reason, or neither. On
                ' failure the current cell goes to model column 19, the column
                ' GridSociedades_CurrentCellChanged jumps to after an end date is entered.
                bMotivoOK = ComprobarMotivosBaja()
                If Not bMotivoOK Then
                    winmsgform.ShowError(ResourcesPool.GetString("TextMessageIndicarFechaMotivoBaja"))
                    m_frmFormSociedades.GridSociedades.Refresh()
                    m_frmFormSociedades.GridSociedades.Focus()
                    m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, 19)
                End If


                bFechasInvalidas = ComprobarFechasModificacion()
                If bFechasInvalidas Then
                    winmsgform.ShowError(ResourcesPool.GetString("TextMessageFechaFinalAnteriorFechaInicial"))
                    m_frmFormSociedades.GridSociedades.Refresh()
                    m_frmFormSociedades.GridSociedades.Focus()
                    'Corrección columna activa del grid
                    m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, 13)
                End If

                ' Saving needs pending changes in the DataSet and a passing result from all four
                ' checks. The confirmation dialog is the last gate.
                If m_dSetDatos.HasChanges AndAlso Not m_bErrorEnPorcentajes AndAlso Not m_bErrorEnPorcentajesSociosCol AndAlso bMotivoOK AndAlso Not bFechasInvalidas Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmacionSociedadesSocios"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        If SalvarDatosSociedades() Then
                            winmsgform.ShowMsg(ResourcesPool.GetString("TextMessageSociedadProfesionalesociosActualizados"))
                            ' SalvarDatosSociedades has replaced m_dSetDatos. The grid is
                            ' therefore rebound to the new member table and the characteristics
                            ' are reloaded from the new Sociedades table, so the returned DataSet
                            ' must carry both tables.
                            Me.configuraGrid(m_dSetDatos.Tables(TABLA_SOCIEDADES))
                            CargaDatosSociedadEnControles()
                        End If
                    End If
                End If
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Accept handler for the member panel. It first saves the person: a loaded one is updated when
    ''' something changed, and a new one is inserted when its NIF is unused. It then checks the
    ''' percentage and appends a member row, choosing the colegiado or plain-professional layout by
    ''' whether m_iIdColegiado is -1. The membership itself is not sent to the server here; the new
    ''' row waits for butonAceptar_Click.
    ''' </summary>
    Friend Sub buttonAceptarProfesional_Click()

        Dim bCamposObligatoriosOk As Boolean
        Dim bResultado As Boolean

        Try
            bCamposObligatoriosOk = ComprobarCamposObligatorios()

            If Not bCamposObligatoriosOk Then
                winmsgform.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If
            'Si tenemos un socio, profesional o no, pero es un socio
            If Not m_iIdPersona = -1 Then
                'Primero actualizamos los datos del socio
                If bCamposObligatoriosOk AndAlso ComprobarCambiosPersona() Then
                    ' Writes the panel values into the cached row and to the server. The person id
                    ' stays the same, so the grid-add below uses it.
                    GuardarCambios()
                End If
            ElseIf bCamposObligatoriosOk Then
                ' No person is loaded (m_iIdPersona is -1), so a new one is created unless the NIF
                ' already exists. After GuardarNuevaPersona, m_iIdPersona holds the new id. If the
                ' insert failed it is still -1, and then no row is added below.
                Dim dEntidad As New Entidad
                If Not dEntidad.ExisteNIF(m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim) Then
                    GuardarNuevaPersona()
                Else
                    winmsgform.ShowError(ResourcesPool.GetString("TextExisteNif"))
                End If
            End If
            Try
                ' Dots are turned into commas before Value is read. Any exception from setting
                ' Text is swallowed, leaving the range check below to reject a value the control
                ' cannot take.
                m_frmFormSociedades.NUpDownPorcentaje.Text = m_frmFormSociedades.NUpDownPorcentaje.Text.Replace(".", ",")
            Catch ex As Exception
                'Si es una coma no hacemos nada,
                'si no, saltará el error de conversión a NumericUpDown, que vamos a controlar seguidamente
            End Try

            ' The percentage must be above 0 and at most PORCENTAJE_MAXIMO_SUMA_SOCIOS, so 0 and
            ' 100.5 are rejected while 0.01 and 100 are accepted. A failure clears
            ' bCamposObligatoriosOk, so neither add branch below runs.
            If bCamposObligatoriosOk AndAlso (m_frmFormSociedades.NUpDownPorcentaje.Value = 0 Or Convert.ToDouble(m_frmFormSociedades.NUpDownPorcentaje.Value) > PORCENTAJE_MAXIMO_SUMA_SOCIOS) Then
                winmsgform.ShowError(ResourcesPool.GetString("TextMessageIndicarPorcentaxeEntre0y100"))
                m_frmFormSociedades.NUpDownPorcentaje.Focus()
                bCamposObligatoriosOk = False
            End If

            If bCamposObligatoriosOk Then

                ' Comparison binds tighter than Not, and Not tighter than And, so this reads
                ' (m_iIdPersona <> -1) And (m_iIdColegiado = -1): a person without a colegiado
                ' number. A successful add calls LimpiarFormPersonas, which resets both ids to -1,
                ' so the colegiado branch below cannot also fire in the same click.
                If Not m_iIdPersona = -1 And m_iIdColegiado = -1 Then 'Si nos viene con Id_Entidad pero no el ColegiadoId, podemos añadir
                    'directamente al grid ya que no está en la sociedad
                    ' a no ser que ya esté en la sociedad en curso.
                    bResultado = AgregarPersonaAlGrid()
                    If bResultado Then 'La ha agregado, tenemos que limpiar los campos
                        ' Clearing the panel also resets m_iIdPersona and m_iIdColegiado to -1,
                        ' ready for the next member.
                        LimpiarFormPersonas()
                        m_frmFormSociedades.PanelBusquedaSencilla.LimpiarTextoBusqueda()
                        'si no entra en el grid miramos si hay error de porcentajes
                        ComprobarPorcentajes()
                        If Not m_bErrorEnPorcentajes Then ' si está bien seguimos
                            m_frmFormSociedades.buttonCancelar.Focus()
                        Else 'Lo dejamos focusado en el panel de búsqueda, para que meta el Nif del 2º profesional del porcentaje 
                            'que nos ha dado error.
                            m_frmFormSociedades.PanelBusquedaSencilla.Focus()
                            m_frmFormSociedades.PanelBusquedaSencilla.InicializarFoco()
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextExistePersonaEnSociedad"))
                    End If
                End If

                'si es un arquitecto colegiado
                If Not m_iIdPersona = -1 And Not m_iIdColegiado = -1 Then 'Si nos viene con Id_Entidad Y el ColegiadoId, podemos añadir
                    'directamente al grid ya que no está en la sociedad
                    ' a no ser que ya esté en la sociedad en curso.
                    bResultado = AgregarColegiadoAlGrid()
                    If bResultado Then 'La ha agregado, tenemos que limpiar los campos
                        LimpiarFormPersonas()
                        m_frmFormSociedades.PanelBusquedaSencilla.LimpiarTextoBusqueda()
                        'si no entra en el grid miramos si hay error de porcentajes
                        ComprobarPorcentajes()
                        If Not m_bErrorEnPorcentajes Then ' si está bien seguimos

                            m_frmFormSociedades.buttonCancelar.Focus()
                        Else 'Lo dejamos focusado en el panel de búsqueda, para que meta el Nif del 2º profesional del porcentaje 
                            'que nos ha dado error.
                            m_frmFormSociedades.PanelBusquedaSencilla.Focus()
                            m_frmFormSociedades.PanelBusquedaSencilla.InicializarFoco()
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextExistePersonaEnSociedad"))
                    End If
                End If
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Closes and disposes the form. Unsaved changes in m_dSetDatos are neither checked nor kept.
    ''' </summary>
    Friend Sub butonSalir_Click()

        Try
            m_frmFormSociedades.Close()
            m_frmFormSociedades.Dispose()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Initial load, where the order matters. Defaults and colegiado mode come first. CargarTipos
    ''' then fills m_dSetTipos before CargarComboMotivos binds it and before Refrescar binds the
    ''' grid, whose Historico column reads that table. bCodeDefinido is set only afterwards, so
    ''' ChangeLanguage cannot run on half-loaded state. Permissions come last, so consultation mode
    ''' overrides the EnableEdit = True that configuraGrid set during Refrescar.
    ''' </summary>
    Friend Sub FormSociedades_Load()

        Try
            m_frmFormSociedades.Size = New Drawing.Size(872, 350)

            m_bAgregarCol = True
            ValoresPorDefectoEnControles()
            CargarTipos()
            CargarComboMotivos()
            Refrescar()
            bCodeDefinido = True
            CargarPermisos()
            EstablecerPropiedadesFormulario()
            If Not Me.bPermisoGestionArquitecto Then
                EstablecerModoConsulta()
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' ConfirmChanges commits the edited cell value before it is read. When the user has just
    ''' filled the end-date column (model column 13), the cursor jumps to model column 19, the
    ''' withdrawal reason, because ComprobarMotivosBaja refuses a row with a date and no reason.
    ''' </summary>
    Friend Sub GridSociedades_CurrentCellChanged()

		Dim CurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
		'Actualiza la celda actual con los nuevos datos 
        Try
            CurrentCell = m_frmFormSociedades.GridSociedades.CurrentCell
            m_frmFormSociedades.GridSociedades.CurrentCell.ConfirmChanges()
            'si estamos en la columna de las fechas finales
            If CurrentCell.ColIndex = 13 AndAlso m_frmFormSociedades.GridSociedades(CurrentCell.RowIndex, 13).Text <> "" Then
                m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(CurrentCell.RowIndex, 19)
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Discards local data and reloads everything from the server. The person panel is cleared and
    ''' hidden, the DataSet fetched and the grid rebound. The current cell is placed on the first
    ''' data row when there is one, and the characteristics panel is filled and shown. Unsaved grid
    ''' edits are lost.
    ''' </summary>
    Friend Sub Refrescar()

        Try
            ' Cleared first. If GetDatosSociedad throws, the field stays Nothing instead of
            ' holding the previous rows.
            m_dSetDatos = Nothing
            LimpiarFormPersonas()
            OcultarMostrarControlesPersona(False)
            GetDatosSociedad()
            Me.configuraGrid(m_dSetDatos.Tables(TABLA_SOCIEDADES))
            ' RecordCount counts data records only. MoveTo(1, 0) targets the first row below the
            ' header and is skipped for a society with no members.
            If CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.RecordCount > 0 Then
                m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(1, 0)
            End If
            CargaDatosSociedadEnControles()
            MostrarDatosSociedadControles(True)
            m_frmFormSociedades.GridSociedades.Refresh()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

    Friend Sub gridSociedades_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Try
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Hides the characteristics panel without saving. The control values stay as they are until
    ''' CargaDatosSociedadEnControles reloads them from Sociedades.
    ''' </summary>
    Friend Sub buttonCancelDatosSociedad_Click()

        Try
            MostrarDatosSociedadControles(False)
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Checking the architect box fixes the profession to "Arquitecto", makes it read-only and
    ''' enables the administrator box. Unchecking clears the profession, makes it editable and
    ''' disables the administrator box, so that box is usable only while the architect box is
    ''' checked.
    ''' </summary>
    Friend Sub checkboxArquitecto_CheckedChanged()

        Try 'hacer que si no está marcado se limpie el campo profesión
            If m_frmFormSociedades.checkboxArquitecto.Checked = True Then
                m_frmFormSociedades.TextBoxProfesion.Text = "Arquitecto"
                m_frmFormSociedades.TextBoxProfesion.ReadOnly = True
                m_frmFormSociedades.checkBoxAdmin.Enabled = True
            Else
                m_frmFormSociedades.TextBoxProfesion.Text = ""
                m_frmFormSociedades.TextBoxProfesion.ReadOnly = False
                m_frmFormSociedades.checkBoxAdmin.Enabled = False
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

	''' <summary>
	''' Shows the representation-period pickers and labels only for administrators. Checking ticks
	''' the start picker so a start date is recorded. Unchecking unticks both pickers, and the add
	''' routines then store DBNull for both dates because they test each picker's Checked state.
	''' </summary>
	Friend Sub checkboxAdministrador_CheckedChanged()

		Try
			m_frmFormSociedades.dtTimePickerFechaFinRep.Visible = m_frmFormSociedades.checkBoxAdmin.Checked
			m_frmFormSociedades.dtTimePickerFechaInicioRep.Visible = m_frmFormSociedades.checkBoxAdmin.Checked
			m_frmFormSociedades.labelFechaFinalRepresentacion.Visible = m_frmFormSociedades.checkBoxAdmin.Checked
			m_frmFormSociedades.labelFechaInicialRepresentacion.Visible = m_frmFormSociedades.checkBoxAdmin.Checked
			m_frmFormSociedades.labelDuracionRepresentacion.Visible = m_frmFormSociedades.checkBoxAdmin.Checked
			If m_frmFormSociedades.checkBoxAdmin.Checked Then
				m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked = True

			Else
				m_frmFormSociedades.dtTimePickerFechaFinRep.Checked = False
				m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked = False
			End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


	End Sub

	''' <summary>
	''' Switching radio buttons raises CheckedChanged on both, one unchecking and one checking. Each
	''' handler acts only when its own button is checked, so VerHistorialmiembros runs once per
	''' switch.
	''' </summary>
	Friend Sub rbtvigentes_CheckedChanged()

        Try
            If CType(m_frmFormSociedades.rbtVigentes, RadioButton).Checked Then
                VerHistorialmiembros()
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub rbteliminados_CheckedChanged()
        Try
            If CType(m_frmFormSociedades.rbtEliminados, RadioButton).Checked Then
                VerHistorialmiembros()
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Saves the society characteristics (dates, patrimony, activity, withdrawal reason) straight
    ''' to the server, independently of the member grid. It needs the mandatory fields, dates in
    ''' order and at least one changed value. The server returns a new Sociedades table, which
    ''' replaces the local one.
    ''' </summary>
    Friend Sub buttonAceptarDatosSociedad_Click()

		Dim bCamposObligatoriosOk As Boolean
		Dim bHayCambiosEnControles As Boolean
		Dim dtPatrimonio As Double
		Dim dtTable As DataTable
		Dim dtFechaAlta As Date
		Dim dtFechaBaja As Date
		Dim dtFechaFinal As Date
		Dim iTipoMotivoBaja As Integer
		Dim oArquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
		Try
            bCamposObligatoriosOk = Me.ComprobarCamposObligatoriosSociedad()
			If Not bCamposObligatoriosOk Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

			bHayCambiosEnControles = Me.ComprobarCambiosDatosSociedadEnControles()

            ' dtFechaBaja is filled from the initial-date picker and dtFechaFinal from the
            ' final-date picker. An unticked picker is sent as Date.MinValue.
            If Not m_frmFormSociedades.dtPickerFechaInicialSoc.Checked Then
                dtFechaBaja = Date.MinValue
            Else
                dtFechaBaja = m_frmFormSociedades.dtPickerFechaInicialSoc.Value
            End If

            If Not m_frmFormSociedades.dtPickerFechaFinalSoc.Checked Then
                dtFechaFinal = Date.MinValue
            Else
                dtFechaFinal = m_frmFormSociedades.dtPickerFechaFinalSoc.Value
            End If

            ' When no reason is selected, 0 is sent.
            If m_frmFormSociedades.comboBoxMotivo.SelectedValue IsNot Nothing Then
                iTipoMotivoBaja = CInt(m_frmFormSociedades.comboBoxMotivo.SelectedValue)
            Else
                iTipoMotivoBaja = 0
            End If

            ' An empty patrimony box is sent as 0 without reading DecimalNumber.
            If m_frmFormSociedades.TextBoxPatrimonio.Text.Trim <> "" Then
                dtPatrimonio = m_frmFormSociedades.TextBoxPatrimonio.DecimalNumber
            Else
                dtPatrimonio = 0
            End If

            ' Applies only when both pickers are ticked. The round trip through ToShortDateString
            ' drops the time of day, so 5 March 18:00 against 5 March 09:00 counts as equal and
            ' passes, while 6 March against 5 March is rejected.
            If m_frmFormSociedades.dtPickerFechaFinalSoc.Checked And m_frmFormSociedades.dtPickerFechaInicialSoc.Checked Then
                If CDate(dtFechaBaja.ToShortDateString) > CDate(dtFechaFinal.ToShortDateString) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFechaFinalAnteriorFechaInicial"))
                    bCamposObligatoriosOk = False
                End If
            End If
            If bCamposObligatoriosOk And bHayCambiosEnControles Then
                ' Fecha_Alta is taken unchanged from the loaded row. With no row yet, Nothing
                ' gives Date's default value, which equals Date.MinValue.
                If m_dSetDatos.Tables("Sociedades").Rows.Count > 0 Then
                    dtFechaAlta = CDate(m_dSetDatos.Tables("Sociedades").Rows(0).Item("Fecha_Alta"))
                Else
                    dtFechaAlta = Nothing
                End If
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmacionSociedadesCaracteristicas"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    dtTable = oArquitecto.ActualizarSociedades(m_iIColegiadoSociedad, dtFechaAlta, dtFechaBaja, dtFechaFinal, dtPatrimonio, m_frmFormSociedades.TextBoxActividad.Text, iTipoMotivoBaja, EstadoDeUsuario.UsuarioConectado)
                    ' The old table is removed first because a DataSet cannot hold two tables with
                    ' the same name. A copy is added because Tables.Add refuses a table that
                    ' already belongs to another DataSet, and a copy belongs to none.
                    m_dSetDatos.Tables.Remove("Sociedades")
                    m_dSetDatos.Tables.Add(dtTable.Copy)
                    CargaDatosSociedadEnControles()
                End If
            End If
		Catch errsav As LogSavedException
			Throw errsav
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oArquitecto = Nothing
		End Try
	End Sub


	''' <summary>
	''' Shows or hides the characteristics history grid according to checkboxHistorico. Each time it
	''' is shown, the history is fetched fresh from the server. Column 7 becomes a read-only combo
	''' that shows reason names for the stored reason ids, the three id columns are hidden, and the
	''' grid is brought to the front.
	''' </summary>
	Friend Sub VerHistorialSociedadesCaracteristicas()
		Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
		Dim dSet As DataTable
		Dim iCont As Integer
		Try
            If CType(m_frmFormSociedades.checkboxHistorico, CheckBox).Checked Then

                oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                dSet = oArquitecto.dTableSociedadesCaracteristicasHistorico(m_iIColegiadoSociedad)
                m_frmFormSociedades.gridHistorialCaracteristicas.Bind(dSet)

                ' Every bound column is first set to a text box; column 7 is switched to a combo
                ' below.
                For iCont = 0 To CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Count - 1
                    m_frmFormSociedades.gridHistorialCaracteristicas.SetColumnCellType(iCont, WinDataGrid.CellTypes.TextBox)
                Next

                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).AllowResizeToFit = False
                m_frmFormSociedades.gridHistorialCaracteristicas.Model.ColWidths(6) = 300
                m_frmFormSociedades.gridHistorialCaracteristicas.Model.ColWidths(8) = 35
                m_frmFormSociedades.gridHistorialCaracteristicas.SetColumnCellType(7, WinDataGrid.CellTypes.ComboBox)
                ' DataSource, DisplayMember and ValueMember together make the combo show the
                ' nombre of each stored reason id. Reading Columns.Item(...).ColumnName makes a
                ' missing column fail here with an exception, since the name indexer returns
                ' Nothing for an unknown column.
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Item(7).StyleInfo.DataSource = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja")

                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Item(7).StyleInfo.DisplayMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("nombre").ColumnName
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Item(7).StyleInfo.ValueMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("Tipos_Arq_SociedadesProfesionales_Motivos_Baja.id_tipo_motivo_baja").ColumnName


                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Item(7).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).Binder.InternalColumns.Item(7).StyleInfo.ReadOnly = True

                'Ocultar las columnas no necesarias

                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).SetColHidden(1, 1, True) 'Id_colegiado_sociedades
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).SetColHidden(2, 2, True) 'Id_entidad
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).SetColHidden(3, 3, True) 'Id_Colegiado


                m_frmFormSociedades.gridHistorialCaracteristicas.ChangeDisplayMode(DisplayModes.View)
                m_frmFormSociedades.gridHistorialCaracteristicas.Visible = True
                m_frmFormSociedades.gridHistorialCaracteristicas.BringToFront()

                m_frmFormSociedades.groupboxSociedades.text = ResourcesPool.GetString("TextCaracteristicas") & " " & ResourcesPool.GetString("TextHistorico")

            Else
                ' Hidden and unbound, so the grid holds no stale history when it is shown again.
                m_frmFormSociedades.gridHistorialCaracteristicas.Visible = False
                CType(m_frmFormSociedades.gridHistorialCaracteristicas, GridDataBoundGrid).DataSource = Nothing
                m_frmFormSociedades.groupboxSociedades.text = ResourcesPool.GetString("TextCaracteristicas")
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        End Try
	End Sub

	''' <summary>
	''' Switches between current and past members. For current members, the history grid is hidden
	''' and unbound. For past members, SociedadesProfesionalesHistorico from the already loaded
	''' DataSet (no server call) is shown in view mode and btSave is disabled, since that table is
	''' not what the save sends.
	''' </summary>
	Friend Sub VerHistorialmiembros()
		Try
            If CType(m_frmFormSociedades.rbtVigentes, RadioButton).Checked Then
                m_frmFormSociedades.gridHistorialMiembros.Visible = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).DataSource = Nothing
                ' btSave is re-enabled only with management permission, so leaving the history
                ' view never unlocks saving in consultation mode.
                If bPermisoGestionArquitecto Then
                    m_frmFormSociedades.btSave.Enabled = True
                End If
            Else
                configuraGridhistorico(m_dSetDatos.Tables("SociedadesProfesionalesHistorico"))
                m_frmFormSociedades.gridHistorialMiembros.ChangeDisplayMode(DisplayModes.View)
                m_frmFormSociedades.gridHistorialMiembros.Visible = True
                m_frmFormSociedades.gridHistorialMiembros.BringToFront()
                m_frmFormSociedades.btSave.Enabled = False
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

	End Sub

	''' <summary>
	''' Prepares the panel for adding a colegiado. m_bAgregarCol is set before
	''' OcultarMostrarControlesPersona, which reads it to lock the architect and professional boxes.
	''' The search then targets architects, and DataSelected will read id_colegiado_actual. Forcing
	''' rbtVigentes leaves the history view, so the new row lands in the visible current-member
	''' grid.
	''' </summary>
	Friend Sub MenuAgregarColegiado_Click()

        Try
            MostrarDatosSociedadControles(False)
            m_bAgregarCol = True
            OcultarMostrarControlesPersona(True)

            m_frmFormSociedades.PanelBusquedaSencilla.LimpiarTextoBusqueda()
            'Establecer el focus sobre el textbox del panel buscador
            m_frmFormSociedades.PanelBusquedaSencilla.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
            m_frmFormSociedades.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = True
            m_frmFormSociedades.PanelBusquedaSencilla.Focus()
            m_frmFormSociedades.PanelBusquedaSencilla.InicializarFoco()
            If m_frmFormSociedades.gridHistorialMiembros.Visible = True Then
                m_frmFormSociedades.gridHistorialMiembros.Visible = False
            End If
            CType(m_frmFormSociedades.rbtVigentes, RadioButton).Checked = True
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

	''' <summary>
	''' Same preparation for a non-colegiado professional. The search targets persons, the
	''' profession, college and number fields become visible, and DataSelected will set
	''' m_iIdColegiado to -1, so AgregarPersonaAlGrid is used.
	''' </summary>
	Friend Sub MenuAgregarProfesional_Click()

        Try
            MostrarDatosSociedadControles(False)
            m_bAgregarCol = False
            OcultarMostrarControlesPersona(True)

            m_frmFormSociedades.PanelBusquedaSencilla.LimpiarTextoBusqueda()
            'Establecer el focus sobre el textbox del panel buscador

            m_frmFormSociedades.PanelBusquedaSencilla.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Personas
            m_frmFormSociedades.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = True
            m_frmFormSociedades.PanelBusquedaSencilla.Focus()
            m_frmFormSociedades.PanelBusquedaSencilla.InicializarFoco()
            If m_frmFormSociedades.gridHistorialMiembros.Visible = True Then
                m_frmFormSociedades.gridHistorialMiembros.Visible = False
            End If
            m_frmFormSociedades.buttonAceptarProfesional.Enabled = True
            CType(m_frmFormSociedades.rbtVigentes, RadioButton).Checked = True
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

	''' <summary>
	''' Toggles the administrator columns of whichever member grid is visible. The grid is rebound
	''' from the table behind its current DataView, so the whole column setup is redone in the new
	''' mode.
	''' </summary>
	Friend Sub MenuVerDatosAdministrador()

		Dim currentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
		Dim iRow As Integer

        Try
            currentCell = m_frmFormSociedades.GridSociedades.CurrentCell
            iRow = m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex
            If m_frmFormSociedades.gridHistorialMiembros.Visible = True Then
                ' The history grid is toggled when it is the visible one; its flag is separate
                ' from the current-member grid's flag.
                m_bModoVerAdminHistorico = Not m_bModoVerAdminHistorico
                Me.configuraGridhistorico(CType(CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).DataSource, DataView).Table, m_bModoVerAdminHistorico)
            Else
                m_bModoVerAdmin = Not m_bModoVerAdmin
                Me.configuraGrid(CType(CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).DataSource, DataView).Table, m_bModoVerAdmin)
            End If
            m_frmFormSociedades.GridSociedades.Refresh()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

	''' <summary>
	''' Leaves member entry without adding anything. The person panel is hidden (and cleared by
	''' OcultarMostrarControlesPersona), and the characteristics panel is shown again.
	''' </summary>
	Friend Sub butonCancelar_Click()

        Try
            OcultarMostrarControlesPersona(False)
            MostrarDatosSociedadControles(True)
            m_frmFormSociedades.btSave.Focus()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

    ''' <summary>
    ''' Reapplies language-dependent data after a language switch: the title, plus the reason table
    ''' reloaded in the new language and rebound to the combo. Before FormSociedades_Load finishes,
    ''' bCodeDefinido is False and nothing happens. The grids pick up the new reason table the next
    ''' time configuraGrid or configuraGridhistorico runs.
    ''' </summary>
    Friend Sub ChangeLanguage()

        Try
            If bCodeDefinido Then
                EstablecerPropiedadesFormulario()
                CargarTipos()
                CargarComboMotivos()
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reports non-numeric input. It shows the message, selects the whole text so the next
    ''' keystroke replaces it, and focuses the box.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)

        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the card for the selected grid row; row 0 is the header and is ignored. If the row's
    ''' Id_Colegiado_Sociedad cell is not -1, an architect card opens with that number. Otherwise a
    ''' person card opens with the Id_Colegiado cell's value. The card reaches the host through
    ''' FormShow.
    ''' </summary>
    Friend Sub MenuAbrirFicha()

        Dim vFichaArq As FormFichaArquitecto
        Dim vFichaCol As FormFichaPersona
        Try
            If m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex > 0 Then
                If Not CDbl(m_frmFormSociedades.GridSociedades(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, Columns.Id_Colegiado_Sociedad).Text) = -1 Then
                    vFichaArq = New FormFichaArquitecto(CInt(m_frmFormSociedades.GridSociedades(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, Columns.Id_Colegiado_Sociedad).Text))
                    RaiseEvent FormShow(vFichaArq, True)
                Else
                    vFichaCol = New FormFichaPersona(CInt(m_frmFormSociedades.GridSociedades(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, Columns.Id_Colegiado).CellValue))
                    RaiseEvent FormShow(vFichaCol, True)
                End If
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Friend Sub MenuVerDatosSociedad()

        Try

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuAbrirFichaArquitecto()

        Dim vFichaArq As FormFichaArquitecto
        Try
            If m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex > 0 Then
                ' Reads field 2 of the DataView record behind the current row. Grid row n maps to
                ' record n-1 because grid row 0 is the header, so grid row 1 reads record 0.
                vFichaArq = New FormFichaArquitecto(CInt(CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).DataSource.Item(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex - 1).Item(2)))
                RaiseEvent FormShow(vFichaArq, True)
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuAbrirFichaSociedad()

        Dim vFichaArq As FormFichaArquitecto
        Try
            If m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex > 0 Then
                ' Same row-to-record mapping as MenuAbrirFichaArquitecto, but reads field 0 and
                ' also opens an architect card.
                vFichaArq = New FormFichaArquitecto(CInt(CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).DataSource.Item(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex - 1).Item(0)))
                RaiseEvent FormShow(vFichaArq, True)
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos Funcionales privados"

#Region "1-Comprobaciones previas a la salvación."

    ''' <summary>
    ''' Returns False when any row has exactly one of fecha_final and historico set: an end date
    ''' needs a withdrawal reason, and a reason needs an end date. A row with a date but no reason
    ''' fails, and so does a row with a reason but no date. Rows with both or neither pass. Every
    ''' row in the table is checked.
    ''' </summary>
    Private Function ComprobarMotivosBaja() As Boolean

        Dim iRow As Integer
        Dim bocorrecto As Boolean

        Try

            bocorrecto = True
            For iRow = 0 To m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows.Count - 1
                If Not (m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("fecha_final") Is DBNull.Value) AndAlso m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("historico") Is DBNull.Value Then
                    bocorrecto = False
                Else
                    If m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("fecha_final") Is DBNull.Value AndAlso Not (m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("historico") Is DBNull.Value) Then
                        bocorrecto = False
                    End If
                End If
            Next

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return bocorrecto

    End Function

    ''' <summary>
    ''' Returns True when a closed row ends before it starts. Rows whose reason is MotivoBaja.Erro
    ''' (value 0) are skipped. The end date is cut to its day by ToShortDateString before it is
    ''' compared with fecha_inicial; for example, an end of 1 March against a start of 5 March is
    ''' flagged.
    ''' </summary>
    Private Function ComprobarFechasModificacion() As Boolean

        Dim iRow As Integer

        Try

            ComprobarFechasModificacion = False
            For iRow = 0 To m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows.Count - 1
                If Not m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("fecha_final") Is DBNull.Value AndAlso Not m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("historico") Is DBNull.Value AndAlso Not m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("historico") = MotivoBaja.Erro Then
                    If CDate(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("fecha_final").toshortdatestring) < CDate(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iRow)("fecha_inicial")) Then
                        ComprobarFechasModificacion = True
                    End If
                End If
            Next

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns True when one id_entidad has more than one open row (Fecha_Final null). Closed rows
    ''' never count, so a person who left and was added again passes. When no duplicate is found,
    ''' the result stays at the function's default of False.
    ''' </summary>
    Private Function ComprobarProfesionalesRepetidos() As Boolean

        Dim iCont As Integer
        Dim Lista() As DataRow
        Dim iIdEntidad As Integer

        Try

            For iCont = 0 To m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows.Count - 1
                If m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("fecha_final") Is DBNull.Value Then

                    'buscar id_entidad en el datatable
                    iIdEntidad = CInt(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("id_entidad"))

                    ' Select returns every open row for this person, including the current row, so
                    ' a duplicate means more than one result.
                    Lista = m_dSetDatos.Tables(TABLA_SOCIEDADES).Select("id_entidad=" & iIdEntidad.ToString() & " And Fecha_Final is null")
                    'Si tenemos más de un resultado es que esta repetido
                    If Lista.GetLength(0) > 1 Then
                        ComprobarProfesionalesRepetidos = True
                    End If
                End If
            Next

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

	''' <summary>
	''' Sums the percentages of open, non-deleted members and sets m_bErrorEnPorcentajes when the
	''' total falls outside 100 ± DESVIACION_PERMITIDA. The check applies only when the form's
	''' Id_Tipo_Colegiado is 2, 3 or 4; for any other value, or with no data loaded, the flag is
	''' cleared. The return value is the total through CInt, so 99.99 gives 100.
	''' </summary>
	Private Function ComprobarPorcentajes() As Integer
		Dim dSumaPorcentaje As Double
		Dim iCont As Integer


        Try

            dSumaPorcentaje = 0

            ' Moves the current cell to the Administrador column of the last record before the
            ' table is read, so the cell edit in progress is ended first.
            m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.RecordCount, CInt(Columns.Administrador))

            If Not m_dSetDatos Is Nothing And (m_frmFormSociedades.Id_Tipo_Colegiado = 2 Or m_frmFormSociedades.Id_Tipo_Colegiado = 4 Or m_frmFormSociedades.Id_Tipo_Colegiado = 3) Then

                For iCont = 0 To m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows.Count - 1
                    ' Deleted rows are skipped before any field is read, since the current values
                    ' of a deleted DataRow cannot be read.
                    If Not m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont).RowState = DataRowState.Deleted AndAlso m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("fecha_final") Is DBNull.Value Then
                        ' A negative percentage adds 200, and a missing one sets the total to 200.
                        ' Later rows only add non-negative amounts, so from then on the total
                        ' stays at 200 or more and the check fails. For example, 60, missing, 40
                        ' gives 240.
                        If Not CType(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("porcentaje"), Object) Is DBNull.Value Then
                            If CInt(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("porcentaje")) < 0 Then
                                dSumaPorcentaje = dSumaPorcentaje + (PORCENTAJE_MAXIMO_SUMA_SOCIOS * 2)
                            Else
                                dSumaPorcentaje = dSumaPorcentaje + utilities.Round(CDbl(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont).Item("porcentaje")), 2)
                            End If
                        Else
                            dSumaPorcentaje = PORCENTAJE_MAXIMO_SUMA_SOCIOS * 2
                        End If
                    End If
                Next

                ' Tolerance window: after rounding, a total from 99.99 to 100.01 passes. 50 + 30 +
                ' 19.99 = 99.99 passes, while 50 + 30 + 19.98 = 99.98 fails.
                If utilities.Round(dSumaPorcentaje, 2) > utilities.Round(PORCENTAJE_MAXIMO_SUMA_SOCIOS + DESVIACION_PERMITIDA, 2) Or utilities.Round(dSumaPorcentaje, 2) < utilities.Round(PORCENTAJE_MAXIMO_SUMA_SOCIOS - DESVIACION_PERMITIDA, 2) Then
                    m_bErrorEnPorcentajes = True
                Else
                    m_bErrorEnPorcentajes = False
                End If
            Else
                m_bErrorEnPorcentajes = False
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return CInt(dSumaPorcentaje)

	End Function

    'Comprueba que la suma de los porcentajes de los socios colegiados sea >= 50%
    Private Function ComprobarPorcentajesColegiados() As Integer
        ' Uses the same row filter and type restriction as ComprobarPorcentajes, but sums only
        ' rows with es_arquitecto = 1 and applies only a lower bound: the flag is set when the
        ' rounded total is below 49.99. Architects at 30 and 15 give 45 and fail; 30 and 20 give
        ' 50 and pass. A negative or missing percentage pushes this total to 200 or more, so such
        ' a row passes here and is caught by ComprobarPorcentajes.
        Dim dPorcentajeColegiados As Double
        Dim iCont As Integer

        Try

            dPorcentajeColegiados = 0

            If Not m_dSetDatos Is Nothing And (m_frmFormSociedades.Id_Tipo_Colegiado = 2 Or m_frmFormSociedades.Id_Tipo_Colegiado = 4 Or m_frmFormSociedades.Id_Tipo_Colegiado = 3) Then

                For iCont = 0 To m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows.Count - 1
                    If Not m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont).RowState = DataRowState.Deleted AndAlso m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("fecha_final") Is DBNull.Value AndAlso m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("es_arquitecto") = 1 Then
                        If Not CType(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("porcentaje"), Object) Is DBNull.Value Then
                            If CInt(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont)("porcentaje")) < 0 Then
                                dPorcentajeColegiados = dPorcentajeColegiados + (PORCENTAJE_MAXIMO_SUMA_SOCIOS * 2)
                            Else
                                dPorcentajeColegiados = dPorcentajeColegiados + utilities.Round(CDbl(m_dSetDatos.Tables(TABLA_SOCIEDADES).Rows(iCont).Item("porcentaje")), 2)
                            End If
                        Else
                            dPorcentajeColegiados = PORCENTAJE_MAXIMO_SUMA_SOCIOS * 2
                        End If
                    End If
                Next

                If utilities.Round(dPorcentajeColegiados, 2) < utilities.Round(PORCENTAJE_MINIMO_SUMA_SOCIOS_COLEGIADOS - DESVIACION_PERMITIDA, 2) Then
                    m_bErrorEnPorcentajesSociosCol = True
                Else
                    m_bErrorEnPorcentajesSociosCol = False
                End If
            Else
                m_bErrorEnPorcentajesSociosCol = False
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return CInt(dPorcentajeColegiados)

    End Function

#End Region

#Region "2-Comportamiento desde el grid, añadir y llamar botones de la cabecera del grid"

	''' <summary>
	''' Sends the member table to the server and replaces m_dSetDatos with the DataSet it returns,
	''' which must again contain every table this class reads. It returns True or throws. On an
	''' exception the assignment never happens, and the local edits remain.
	''' </summary>
	Private Function SalvarDatosSociedades() As Boolean
		Dim oArq As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            m_dSetDatos = oArq.ActualizarSociedadesProfesionales(m_dSetDatos.Tables("SociedadesProfesionales"), EstadoDeUsuario.UsuarioConectado)
            Return True
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArq = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Appends a colegiado member to the bound table. The values follow the Columns order: the
    ''' colegiado number as text in both the Arquitecto and Id_Colegiado positions, society id,
    ''' person id, professional and architect flags of 1, a fixed profession and college, an empty
    ''' number, NIF, joined name, start date, no end date, percentage text, administrator flag and
    ''' representation dates. Only 17 values are given, so Id_Tipo_Actuacion_adm and Historico get
    ''' their column defaults.
    ''' </summary>
    Private Function AgregarColegiadoAlGrid() As Boolean
    
        Dim dtFechaFin As Date
        Dim dtFechaInicio As Date

        Dim sNombrePersona As String

        Try

            ' An unticked picker leaves the date at Nothing, but the IIf calls below store DBNull
            ' in that case anyway, because they test the picker again.
            If m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked = True Then
                dtFechaInicio = m_frmFormSociedades.dtTimePickerFechaInicioRep.Value
            Else
                dtFechaInicio = Nothing
            End If
            If m_frmFormSociedades.dtTimePickerFechaFinRep.Checked = True Then
                dtFechaFin = m_frmFormSociedades.dtTimePickerFechaFinRep.Value
            Else
                dtFechaFin = Nothing
            End If

            ' Joins the name and both surnames with single spaces. An empty second surname leaves
            ' a trailing space in the stored name.
            sNombrePersona = m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim & " " & m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim & " " & m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim

            ' Add-new is switched on only around the insert and then switched off again, matching
            ' the EnableAddNew = False set by configuraGrid.
            m_frmFormSociedades.GridSociedades.EnableAddNew = True
            CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).DataSource.Table.Rows.Add(New Object() {m_iIdColegiado.ToString, m_iIColegiadoSociedad, m_iIdPersona, m_iIdColegiado.ToString, 1, 1, "Arquitecto", "TORTAFEN", "", m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim, sNombrePersona, CDate(m_frmFormSociedades.dtPickerFechaInicio.Value), DBNull.Value, m_frmFormSociedades.NUpDownPorcentaje.Text.Trim, m_frmFormSociedades.checkBoxAdmin.Checked, IIf(m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked, dtFechaInicio, DBNull.Value), IIf(m_frmFormSociedades.dtTimePickerFechaFinRep.Checked, dtFechaFin, DBNull.Value)})
			m_frmFormSociedades.GridSociedades.EnableAddNew = False

            Return True
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Appends a non-colegiado member. Arquitecto is -1 and Id_Colegiado is empty, marking the row
    ''' as having no colegiado number. The professional and architect flags, profession, college and
    ''' number come from the panel's own fields. As in AgregarColegiadoAlGrid, the last two columns
    ''' take their defaults, so the new open row has no reason.
    ''' </summary>
    Private Function AgregarPersonaAlGrid() As Boolean

        Dim dtFechaFin As Date
        Dim dtFechaInicio As Date
        Dim nombre As String

        Try

            If m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked = True Then
                dtFechaInicio = m_frmFormSociedades.dtTimePickerFechaInicioRep.Value
            Else
                dtFechaInicio = Nothing
            End If
            If m_frmFormSociedades.dtTimePickerFechaFinRep.Checked = True Then
                dtFechaFin = m_frmFormSociedades.dtTimePickerFechaFinRep.Value
            Else
                dtFechaFin = Nothing
            End If

            nombre = m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim & " " & m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim & " " & m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim

            m_frmFormSociedades.GridSociedades.EnableAddNew = True
            CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).DataSource.Table.Rows.Add(New Object() {-1, m_iIColegiadoSociedad, m_iIdPersona, "", m_frmFormSociedades.checkBoxProfesional.Checked, m_frmFormSociedades.checkboxArquitecto.Checked, m_frmFormSociedades.TextBoxProfesion.Text, m_frmFormSociedades.textboxColegio.Text, m_frmFormSociedades.textBoxNumColegiado.Text, m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim, nombre, CDate(m_frmFormSociedades.dtPickerFechaInicio.Value), DBNull.Value, m_frmFormSociedades.NUpDownPorcentaje.Text.Trim, m_frmFormSociedades.checkBoxAdmin.Checked, IIf(m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked, dtFechaInicio, DBNull.Value), IIf(m_frmFormSociedades.dtTimePickerFechaFinRep.Checked, dtFechaFin, DBNull.Value)})
            m_frmFormSociedades.GridSociedades.EnableAddNew = False
            ' The current cell then moves to the Administrador column of the new last record.
            m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo(CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.RecordCount, CInt(Columns.Administrador))

            Return True
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

#Region "Configuraciones del grid"

	''' <summary>
	''' Default overload: binds with the administrator columns hidden.
	''' </summary>
	Private Sub configuraGrid(ByVal dtableToShow As DataTable)
        Try
            Me.configuraGrid(dtableToShow, False)
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

	''' <summary>
	''' Default overload for the history grid, with the administrator columns hidden.
	''' </summary>
	Private Sub configuraGridhistorico(ByVal dtableToShow As DataTable)
        Try
            Me.configuraGridhistorico(dtableToShow, False)
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
	End Sub

    ''' <summary>
    ''' Binds the member table to GridSociedades through a new DataView and rebuilds the column
    ''' setup. Every column starts as a text box; then the end date becomes a calendar and Historico
    ''' a combo mapped to the reason table. Widths are set, the id columns hidden, and the
    ''' administrator, architect and professional flags made read-only. The grid is left editable,
    ''' so FormSociedades_Load applies consultation mode after binding.
    ''' </summary>
    Private Sub configuraGrid(ByVal dTableToShow As DataTable, ByVal bModoVerAdmin As Boolean)

        Dim i As Integer

        Try

            With m_frmFormSociedades.GridSociedades
                ' BeginUpdate with Invalidate holds painting until EndUpdate(True), so the rebuild
                ' appears in one repaint.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                ' A new DataView is used each time, so any sort or filter from the previous
                ' binding is dropped.
                .Bind(New DataView(dTableToShow))
                .ChangeDisplayMode(DisplayModes.Edit)
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).AllowResizeToFit = False
                For i = 0 To CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Count - 1
                    .SetColumnCellType(i, WinDataGrid.CellTypes.TextBox)
                Next
                .SetColumnCellType(Columns.Fecha_Final, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(14, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columns.profesional, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columns.EsArquitecto, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(Columns.Historico, WinDataGrid.CellTypes.ComboBox)


                .Model.ColWidths(7) = 85
                .Model.ColWidths(10) = 65
                .Model.ColWidths(14) = 38
                .Model.ColWidths(19) = 45
                .Model.ColWidths(Columns.Fecha_inicial) = 140
                .Model.ColWidths(Columns.profesional) = 40


                .SetColHidden(1, 1, True)
                .SetColHidden(2, 3, True)

                .SetColWidth(12, 12, 55)
                .SetColWidth(13, 13, 78)

                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(CInt(Columns.Fecha_inicial)).StyleInfo.Format = "dd-MM-yy"
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(CInt(Columns.Fecha_inicial)).StyleInfo.Format = "dd-MM-yy"

                'Cargar los motivos de baja en el grid.
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.DataSource = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja")

                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.DisplayMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("nombre").ColumnName
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.ValueMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("Tipos_Arq_SociedadesProfesionales_Motivos_Baja.id_tipo_motivo_baja").ColumnName


                ' In administrator mode Id_Tipo_Actuacion_adm and Fecha_Final_repr_Adm are shown.
                ' The widths differ by mode, and both columns are hidden when the mode is off.
                If bModoVerAdmin Then
                    .SetColWidth(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), 80)
                    .SetColWidth(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), 68)
                Else
                    .SetColWidth(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), 75)
                    .SetColWidth(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), 72)
                End If


                .SetColHidden(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), Not bModoVerAdmin)
                .SetColHidden(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), Not bModoVerAdmin)

                .SetColHidden(CInt(Columns.Historico), CInt(Columns.Historico), True)

                .Model.ColWidths(8) = 50
                .Model.ColWidths(9) = 55
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Administrador).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Administrador).StyleInfo.ReadOnly = True

                .Model.ColWidths(15) = 34
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.EsArquitecto).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.EsArquitecto).StyleInfo.ReadOnly = True

                .Model.ColWidths(6) = 30
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.profesional).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.profesional).StyleInfo.ReadOnly = True

                .Model.ColWidths(5) = 30

                ' Translates the column headers through the shared resource manager before the
                ' repaint is released.
                .ChangeLanguage(ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

	''' <summary>
	''' Same column setup for gridHistorialMiembros, but the grid is read-only: editing, adding and
	''' removing are off, and the Historico combo cannot be clicked, so past members can only be
	''' viewed. The table is assigned through DataSource rather than Bind.
	''' </summary>
	Private Sub configuraGridhistorico(ByVal dTableToShow As DataTable, ByVal bModoVerAdmin As Boolean)

		Dim i As Integer

        Try


            With m_frmFormSociedades.gridHistorialMiembros
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .DataSource = New DataView(dTableToShow)
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).AllowResizeToFit = False
                For i = 0 To CType(m_frmFormSociedades.GridSociedades, GridDataBoundGrid).Binder.InternalColumns.Count - 1
                    .SetColumnCellType(i, WinDataGrid.CellTypes.TextBox)
                Next

                .SetColumnCellType(Columns.Fecha_Final, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(14, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columns.profesional, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columns.EsArquitecto, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(Columns.Historico, WinDataGrid.CellTypes.ComboBox)

                'Cargar los motivos de baja en el grid.
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.DataSource = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja")

                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.DisplayMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("nombre").ColumnName
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.ValueMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("Tipos_Arq_SociedadesProfesionales_Motivos_Baja.id_tipo_motivo_baja").ColumnName

                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Historico).StyleInfo.ReadOnly = True

                .Model.ColWidths(7) = 90
                .Model.ColWidths(10) = 65
                .Model.ColWidths(14) = 40
                .Model.ColWidths(19) = 35
                .Model.ColWidths(Columns.Fecha_inicial) = 150

                .Model.ColWidths(4) = 35

                .SetColHidden(1, 1, True)
                .SetColHidden(2, 3, True)

                .SetColWidth(12, 12, 68)
                .SetColWidth(13, 13, 80)


                If bModoVerAdmin Then
                    .SetColWidth(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), 80)
                    .SetColWidth(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), 68)
                Else
                    .SetColWidth(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), 75)
                    .SetColWidth(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), 72)
                End If
                .SetColHidden(CInt(Columns.Id_Tipo_Actuacion_adm), CInt(Columns.Id_Tipo_Actuacion_adm), Not bModoVerAdmin)
                .SetColHidden(CInt(Columns.Fecha_Final_repr_Adm), CInt(Columns.Fecha_Final_repr_Adm), Not bModoVerAdmin)

                'Ocultar columna de motivos de baja, ya que vamos a utilizar una imagen para acceder al historia
                .SetColHidden(CInt(Columns.Historico), CInt(Columns.Historico), True)

                .Model.ColWidths(8) = 60
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Administrador).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.Administrador).StyleInfo.ReadOnly = True

                .Model.ColWidths(15) = 34
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.EsArquitecto).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.EsArquitecto).StyleInfo.ReadOnly = True

                .Model.ColWidths(6) = 30
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.profesional).StyleInfo.Clickable = False
                CType(m_frmFormSociedades.gridHistorialMiembros, GridDataBoundGrid).Binder.InternalColumns.Item(Columns.profesional).StyleInfo.ReadOnly = True

                .Model.ColWidths(5) = 35

                .ChangeLanguage(ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

	End Sub

    ''' <summary>
    ''' Field positions of a member row. They are used as grid column arguments and as the order of
    ''' the values that AgregarColegiadoAlGrid and AgregarPersonaAlGrid pass to Rows.Add, so a
    ''' change to the table's column order means changing both.
    ''' </summary>
    Private Enum Columns As Integer
        Arquitecto = 0
        Id_Colegiado_Sociedad = 1
        id_entidad = 2
        Id_Colegiado = 3
        profesional = 4
        EsArquitecto = 5
        Profesion = 6
        Colegio = 7
        Num_Colegiado = 8
        Nif = 9
        Nombre = 10
        Fecha_inicial = 11
        Fecha_Final = 12
        Porcentaje = 13
        Administrador = 14
        Fecha_inicial_repr_Adm = 15
        Fecha_Final_repr_Adm = 16
        Id_Tipo_Actuacion_adm = 17
        Historico = 18
    End Enum

	''' <summary>
	''' Field positions of the characteristics history. historico at 7 matches the column that
	''' VerHistorialSociedadesCaracteristicas turns into the reason combo.
	''' </summary>
	Private Enum ColumnsSocHistorico As Integer
		Id_Colegiado_Sociedad
		fecha_alta
		fecha_baja
		fecha_inicial
		fecha_final
		actividad
		patrimonio
		historico
	End Enum

#End Region

#End Region


	''' <summary>
	''' Title and FormId include the society's colegiado id; for example, id 57 gives FormId
	''' "Socs57". The title uses the localised TextSociedadesCol text, so ChangeLanguage rebuilds
	''' it.
	''' </summary>
	Private Sub EstablecerPropiedadesFormulario()
        Try
            m_frmFormSociedades.EstablecerTitulo(ResourcesPool.GetString("TextSociedadesCol") & m_frmFormSociedades.Id_Colegiado)
            m_frmFormSociedades.FormId = "Socs" & m_frmFormSociedades.Id_Colegiado
            m_frmFormSociedades.Text = ResourcesPool.GetString("TextSociedadesCol") & m_frmFormSociedades.Id_Colegiado
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
	End Sub

    ''' <summary>
    ''' Consultation mode disables editing, adding and removing, both save buttons, the
    ''' characteristics accept button and the two new-member menu items. The grid itself stays
    ''' enabled for browsing.
    ''' </summary>
    Private Sub EstablecerModoConsulta()
        Try
            m_frmFormSociedades.GridSociedades.EnableEdit = False
            m_frmFormSociedades.GridSociedades.EnableAddNew = False
            m_frmFormSociedades.GridSociedades.Enabled = True
            m_frmFormSociedades.GridSociedades.EnableRemove = False
            m_frmFormSociedades.btSave.Enabled = False
            m_frmFormSociedades.butonGuardar.Enabled = False
            m_frmFormSociedades.buttonAceptarDatosSociedad.Enabled = False
            m_frmFormSociedades.m_WinMenuItemNuevoSocio.Enabled = False
            m_frmFormSociedades.m_WinMenuItemNuevoSocioCol.Enabled = False
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the society's whole DataSet for the form's Id_Colegiado in one call; nothing is
    ''' cached between refreshes.
    ''' </summary>
    Private Sub GetDatosSociedad()

        Dim oAdministracion As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            m_dSetDatos = oAdministracion.GetSociedadesProfesionales(m_frmFormSociedades.Id_Colegiado)
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Gestor Busqueda"
    ''' <summary>
    ''' Advanced-search selections take the same path as simple-search selections.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        Try
            DataSelected(iEntidadBuscable, DataRowsCollection)
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Loads the chosen search result into the member panel, using only the first row. The panel is
    ''' cleared first, so the ids stay at -1 if loading fails. In colegiado mode the row must carry
    ''' id_colegiado_actual; otherwise m_iIdColegiado is set to -1. The person is then read from the
    ''' server and shown, and any open results form is closed.
    ''' </summary>
    Private Sub DataSelected(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList)

        Dim drFila As DataRow
        Dim oPersona As Persona

        Try
            'recoger resultados de búsqueda y cargar los datos sobre la entidad en la ficha
            LimpiarFormPersonas()

            ' A single selection is assumed. An empty collection throws here and is logged
            ' together with the entity type.
            drFila = CType(DataRowsCollection.Item(0), DataRow)

            If m_bAgregarCol Then
                m_iIdPersona = CInt(drFila.Item("id_entidad"))
                m_iIdColegiado = CInt(drFila.Item("id_colegiado_actual"))
            Else
                m_iIdPersona = CInt(drFila.Item("id_entidad"))
                ' -1 makes buttonAceptarProfesional_Click use AgregarPersonaAlGrid for this
                ' person.
                m_iIdColegiado = -1
            End If
            'Buscamos los datos de la entidad

            'Cogemos los datos de la persona, ya que el lugar de insercion del dataset puede ser el grid
            oPersona = New Persona
            ' The returned DataSet becomes the cache that ComprobarCambiosPersona compares
            ' against.
            m_dSetDatosPersona = oPersona.GetPersona(m_iIdPersona)
            CargarDatosPersonaEnControles()
            CerrarFormularioDeResultadosDeBusqueda()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            'hay un problema general con la clase seleccionada o con los datos seleccionados.... ver excepciones
            LogClient.SaveErrorInRemoteLogFile(ex, CType(iEntidad, String), DataRowsCollection.ToString)
            Throw New LogSavedException
        Finally
            oPersona = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Styles the results window as a centred, resizable tool window without maximise or minimise
    ''' buttons, which closes on Escape.
    ''' </summary>
    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)

        Try
            frmResultados.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            frmResultados.StartPosition = FormStartPosition.CenterScreen
            frmResultados.MaximizeBox = False
            frmResultados.MinimizeBox = False
            frmResultados.CerrarPulsandoEscape = True 'para que salga con escape
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Each request makes a new search manager. Assigning the WithEvents field moves the
    ''' DataSelected and FormShow handlers to it.
    ''' </summary>
    ''' <summary>
    ''' The simple search's results: a single one is taken as chosen; several are shown in the results
    ''' form, and the row chosen there comes back to DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        ' With several results the results form is modal. The handler is attached to a new form
        ' instance each time, so handlers do not pile up on one form.
        Dim DataRowsCollection As System.Collections.ArrayList
        Try
            ' Zero results only show a message; the panel keeps its current contents.
            If iCuentaResultados = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextBusquedaSinResultados"))
            ElseIf iCuentaResultados = 1 Then
                DataRowsCollection = New System.Collections.ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                DataSelected(m_frmFormSociedades.PanelBusquedaSencilla.EntidadABuscar, DataRowsCollection)
            Else
                ' Kept in m_frmResultadosBusqueda so DataSelected can close it through
                ' CerrarFormularioDeResultadosDeBusqueda while ShowDialog is still waiting;
                ' ShowDialog then returns.
                m_frmResultadosBusqueda = New FormResultados
                m_frmResultadosBusqueda.EntidadABuscar = m_frmFormSociedades.PanelBusquedaSencilla.EntidadABuscar
                m_frmResultadosBusqueda.OrderingColumn = iOrderingColumn
                m_frmResultadosBusqueda.OrderingDirection = iOrderingDirection
                m_frmResultadosBusqueda.RegisterCount = iCuentaResultados
                m_frmResultadosBusqueda.Consulta = m_frmFormSociedades.PanelBusquedaSencilla.Consulta
                m_frmResultadosBusqueda.MultipleSelection = False
                m_frmResultadosBusqueda.BasicColumns = dColumnasBasicas
                m_frmResultadosBusqueda.Bind(dTablaResultados)
                m_frmResultadosBusqueda.ShowBasicColumnsOnly()
                ' Picking a row in the results form raises DataSelected, which loads the person
                ' and closes this form.
                AddHandler m_frmResultadosBusqueda.DataSelected, AddressOf DataSelected
                EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
                m_frmResultadosBusqueda.ShowDialog()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, iCuentaResultados, sFiltro)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        'lanzar pantalla de búsqueda avanzada
        Try
            oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(m_frmFormSociedades, iEntidad, EstadoDeUsuario.UsuarioConectado)
            ' MostrarFiltros starts the advanced search. Its results form arrives through the
            ' FormShow handler, and the final pick arrives through DataSelected.
            oGestorBusquedaAvanzada.MostrarFiltros()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, CType(iEntidad, String))
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The manager hands over its results form, which is styled like the simple-search form and
    ''' shown modally. A form of another type fails the cast and is logged.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow
        Try
            m_frmResultadosBusqueda = CType(form, FormResultados)
            EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
            m_frmResultadosBusqueda.ShowDialog()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Hides, closes and disposes the open results form, then clears the field. With no form open
    ''' it does nothing, so DataSelected can call it after a single direct result.
    ''' </summary>
    Private Sub CerrarFormularioDeResultadosDeBusqueda()
        Try
            If Not m_frmResultadosBusqueda Is Nothing Then
                m_frmResultadosBusqueda.Hide()
                m_frmResultadosBusqueda.Close()
                m_frmResultadosBusqueda.Dispose()
                m_frmResultadosBusqueda = Nothing
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Manejo de Personas (Arquitectos, Asistentes y Empleados allegados al TORTAFEN)"
    ''' <summary>
    ''' Writes the panel's person values into the cached row and sends them to the server with
    ''' UpdatePersona. With no sex radio checked, sSexo stays Nothing. With the birth picker
    ''' unticked, Date's default value is sent. AcceptChanges then marks the cache as saved, so the
    ''' next ComprobarCambiosPersona compares against these values.
    ''' </summary>
    Private Sub GuardarCambios()
        Dim drPersona As DataRow
        Dim dNacimiento As Date
        Dim sSexo As String
        Dim oPersona As Persona

        Try
            ' Rows(0) requires a loaded person. A non -1 m_iIdPersona goes with a cache set by
            ' DataSelected or GuardarNuevaPersona.
            drPersona = m_dSetDatosPersona.Tables(0).Rows(0)
            drPersona.Item(CAMPO_NOMBRE) = m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim
            drPersona.Item(CAMPO_APELLIDO1) = m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim
            drPersona.Item(CAMPO_APELLIDO2) = m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked Then
                drPersona.Item(CAMPO_EMPLEADO) = 1
            Else
                drPersona.Item(CAMPO_EMPLEADO) = 0
            End If
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked Then
                drPersona.Item(CAMPO_ARQUITECTO) = 1
            Else
                drPersona.Item(CAMPO_ARQUITECTO) = 0
            End If
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked Then
                drPersona.Item(CAMPO_ENCARGANTE) = 1
            Else
                drPersona.Item(CAMPO_ENCARGANTE) = 0
            End If

            If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                dNacimiento = m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value
            Else
                dNacimiento = Nothing
            End If
            If m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked Then

                sSexo = "H"
            ElseIf m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked Then

                sSexo = "M"
            End If
            oPersona = New Persona

            oPersona.UpdatePersona(m_iIdPersona, m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim, dNacimiento, sSexo, m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked, m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked, m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked, m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim, EstadoDeUsuario.UsuarioConectado)
            m_dSetDatosPersona.AcceptChanges()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            drPersona = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when name, surnames, notes, birth date or sex differ from the cached row. Each
    ''' differing note, birth date or sex value is also written into that row.
    ''' </summary>
    Private Function ComprobarCambiosPersona() As Boolean
        Dim bHayCambios As Boolean
        Dim dRowPersona As DataRow

        Try
            dRowPersona = m_dSetDatosPersona.Tables(0).Rows(0)

            ' Name and surnames are compared after trimming. Differences here are only detected,
            ' not written to the row; GuardarCambios writes them.
            If m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim <> dRowPersona.Item(CAMPO_NOMBRE) OrElse m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim <> dRowPersona.Item(CAMPO_APELLIDO1) OrElse m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim <> dRowPersona.Item(CAMPO_APELLIDO2) OrElse bHayCambios Then
                bHayCambios = True

            End If

            If IsDBNull(dRowPersona.Item(CAMPO_OBSERVACIONES)) Then
                If Not m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim = "" Then
                    bHayCambios = True
                    dRowPersona.Item(CAMPO_OBSERVACIONES) = m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim
                End If
            Else
                If m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim <> dRowPersona.Item(CAMPO_OBSERVACIONES) Then
                    bHayCambios = True
                    dRowPersona.Item(CAMPO_OBSERVACIONES) = m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim
                End If
            End If

            'Fecha de Nacimiento
            If IsDBNull(dRowPersona.Item(CAMPO_NACIMIENTO)) Then
                If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                    bHayCambios = True
                    dRowPersona.Item(CAMPO_NACIMIENTO) = m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value
                End If
            Else
                ' A stored birth date with the picker unticked clears the date and counts as a
                ' change. A ticked picker counts only when its value differs, including the time
                ' of day.
                If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                    If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value <> dRowPersona.Item(CAMPO_NACIMIENTO) Then
                        bHayCambios = True
                        dRowPersona.Item(CAMPO_NACIMIENTO) = m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value
                    End If
                Else
                    dRowPersona.Item(CAMPO_NACIMIENTO) = DBNull.Value
                    bHayCambios = True
                End If
            End If

            'Sexo
            If IsDBNull(dRowPersona.Item(CAMPO_SEXO)) Then
                If m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked OrElse m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked Then
                    bHayCambios = True
                    If m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked Then
                        dRowPersona.Item(CAMPO_SEXO) = "H"
                    Else
                        dRowPersona.Item(CAMPO_SEXO) = "M"
                    End If
                End If
            Else
                'Siendo H en base de datos pero M en el control es un cambio
                If dRowPersona.Item(CAMPO_SEXO) = "H" AndAlso m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked Then
                    bHayCambios = True
                    dRowPersona.Item(CAMPO_SEXO) = "M"
                End If

                'Siendo M en base de datos pero H en el control es un cambio
                If dRowPersona.Item(CAMPO_SEXO) = "M" AndAlso m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked Then
                    bHayCambios = True
                    dRowPersona.Item(CAMPO_SEXO) = "H"
                End If
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dRowPersona = Nothing
        End Try

        Return bHayCambios

    End Function

    ''' <summary>
    ''' Creates a person on the server and builds a matching one-row cache, so later
    ''' ComprobarCambiosPersona and GuardarCambios calls have a row to work on. The eleven array
    ''' slots follow the eleven columns in order, and id 0 is a placeholder until InsertPersona
    ''' returns the real id. An id of -1 means no insert: the cache is dropped and m_iIdPersona
    ''' stays -1, so buttonAceptarProfesional_Click adds no row.
    ''' </summary>
    Private Sub GuardarNuevaPersona()
        Dim dTable As DataTable
        Dim dtNacimiento As Date
        Dim lNewEntidadId As Integer
        Dim sSexo As String
        Dim oEntidad As Persona
        Dim arrNuevaEntidadPersona(10) As Object
        Try
            dTable = New DataTable

            dTable.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
            arrNuevaEntidadPersona(0) = 0

            dTable.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
            arrNuevaEntidadPersona(1) = m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim

            dTable.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            arrNuevaEntidadPersona(2) = m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim

            dTable.Columns.Add(CAMPO_NOMBRE, Type.GetType("System.String"))
            arrNuevaEntidadPersona(3) = m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim

            dTable.Columns.Add(CAMPO_APELLIDO1, Type.GetType("System.String"))
            arrNuevaEntidadPersona(4) = m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim

            dTable.Columns.Add(CAMPO_APELLIDO2, Type.GetType("System.String"))
            arrNuevaEntidadPersona(5) = m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim

            dTable.Columns.Add(CAMPO_NACIMIENTO, Type.GetType("System.DateTime"))
            If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                arrNuevaEntidadPersona(6) = m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value
            Else
                arrNuevaEntidadPersona(6) = DBNull.Value
            End If


            dTable.Columns.Add(CAMPO_SEXO, Type.GetType("System.String"))
            ' With neither radio checked, slot 7 stays Nothing, and the new row takes the Sexo
            ' column's default value.
            If m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked = True Then
                arrNuevaEntidadPersona(7) = "H"
            ElseIf m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked = True Then
                arrNuevaEntidadPersona(7) = "M"
            End If

            dTable.Columns.Add(CAMPO_EMPLEADO, Type.GetType("System.Byte"))
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked Then
                arrNuevaEntidadPersona(8) = 1
            Else
                arrNuevaEntidadPersona(8) = 0
            End If

            dTable.Columns.Add(CAMPO_ARQUITECTO, Type.GetType("System.Byte"))
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked Then
                arrNuevaEntidadPersona(9) = 1
            Else
                arrNuevaEntidadPersona(9) = 0
            End If


            dTable.Columns.Add(CAMPO_ENCARGANTE, Type.GetType("System.Byte"))
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked Then
                arrNuevaEntidadPersona(10) = 1
            Else
                arrNuevaEntidadPersona(10) = 0
            End If

            dTable.Rows.Add(arrNuevaEntidadPersona)

            m_dSetDatosPersona = New DataSet
            m_dSetDatosPersona.Tables.Add(dTable)

            If m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked Then
                dtNacimiento = m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value
            Else
                dtNacimiento = Nothing
            End If

            If m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked Then
                sSexo = "H"
            ElseIf m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked Then
                sSexo = "M"
            End If

            oEntidad = New Persona()
            lNewEntidadId = oEntidad.InsertPersona(m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim, m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text.Trim, dtNacimiento, sSexo, m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked, m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked, m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked, m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text.Trim, EstadoDeUsuario.UsuarioConectado)

            If Not lNewEntidadId = -1 Then

                m_dSetDatosPersona.Tables(0).Rows(0).Item(CAMPO_ID_ENTIDAD) = lNewEntidadId
                m_dSetDatosPersona.AcceptChanges()
                m_iIdPersona = lNewEntidadId
            Else
                m_dSetDatosPersona.Dispose()
                m_dSetDatosPersona = Nothing
                m_iIdPersona = -1
            End If

        Catch expGuar As LogSavedException
            Throw expGuar
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Nested tests: NIF, name and first surname are always required. The profession is required
    ''' only when adding a non-colegiado and the field is marked Mandatory. The percentage text is
    ''' always required, and the second surname is optional. The first missing field decides the
    ''' result, and the rest are not examined.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bOk As Boolean

        Try

            bOk = True
            If m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text.Trim = "" Then
                bOk = False
            Else
                If m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text.Trim = "" Then
                    bOk = False
                Else
                    If m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text.Trim = "" Then
                        bOk = False
                    Else
                        If m_frmFormSociedades.TextBoxProfesion.Text.Trim = "" AndAlso Not m_bAgregarCol AndAlso m_frmFormSociedades.TextBoxProfesion.CurrentEditionMode = Gui.EditionModes.Mandatory Then
                            bOk = False
                        Else
                            If m_frmFormSociedades.NUpDownPorcentaje.Text.Trim = "" Then
                                bOk = False
                            End If
                        End If
                    End If
                End If
            End If

            Return bOk

        Catch expGuar As LogSavedException
            Throw expGuar
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Resets the member panel to a blank new-person state: empty fields, editable NIF, unchecked
    ''' and disabled flags, and an unticked birth date. The start date becomes the user's working
    ''' registration date without time. Administrator and representation fields are hidden and
    ''' unticked, the placeholder photo is shown and the history grids are hidden. It also drops the
    ''' person cache and sets both ids to -1, which buttonAceptarProfesional_Click reads as no
    ''' person loaded.
    ''' </summary>
    Private Sub LimpiarFormPersonas()
        Try
            With m_frmFormSociedades
                .UcDatosPersona.WinTextBoxNIF.Enabled = True
                .UcDatosPersona.ChangeDisplayMode(DisplayModes.Edit)
                .UcDatosPersona.WinCheckBoxArquitecto.Checked = False
                .UcDatosPersona.WinCheckBoxEmpleado.Checked = False
                .UcDatosPersona.WinDateTimePickerNacimiento.Value = Date.Now
                .UcDatosPersona.WinDateTimePickerNacimiento.Checked = False

                .UcDatosPersona.WinRadioButtonHombre.Checked = False
                .UcDatosPersona.WinRadioButtonMujer.Checked = False
                .UcDatosPersona.WinTextBoxNIF.Text = ""
                .UcDatosPersona.WinTextBoxNombre.Text = ""
                .UcDatosPersona.WinTextBoxObservaciones.Text = ""
                .UcDatosPersona.WinTextBoxPApellido.Text = ""
                .UcDatosPersona.WinTextBoxSApellido.Text = ""
                .UcDatosPersona.WinCheckBoxArquitecto.Enabled = False
                .UcDatosPersona.WinCheckBoxEncargante.Enabled = False
                .UcDatosPersona.WinCheckBoxEmpleado.Enabled = False

                .TextBoxProfesion.Text = ""
                .textboxColegio.Text = ""
                .textBoxNumColegiado.Text = ""
                .NUpDownPorcentaje.Value = 0
                ' Converting to ToShortDateString and back through CDate drops the time part, so a
                ' working date of 10:30 becomes midnight of that day.
                .dtPickerFechaInicio.Value = CDate(ValoresTrabajoUsuario.FechaTrabajoAltas.ToShortDateString)

                ' With no colegiado selected the placeholder photo is shown.
                MostrarFotoColegiado(ResourcesPool.GetBitmap("imgFotoNoDisponiblePequena"), Cursors.Default)

                .checkBoxAdmin.Checked = False
                .dtTimePickerFechaFinRep.Checked = False
                .dtTimePickerFechaFinRep.Visible = False

                .dtTimePickerFechaInicioRep.Visible = False
                .labelFechaFinalRepresentacion.Visible = False
                .labelFechaInicialRepresentacion.Visible = False
                .dtTimePickerFechaFinRep.Checked = False
                .dtTimePickerFechaFinRep.Checked = False
                .labelDuracionRepresentacion.Visible = False

                m_frmFormSociedades.gridHistorialMiembros.Visible = False
                m_frmFormSociedades.gridHistorialCaracteristicas.Visible = False
            End With
            m_iIdPersona = -1
            m_dSetDatosPersona = Nothing
            m_iIdColegiado = -1
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Guards against a missing cache or table before the loader dereferences them.
    ''' </summary>
    Private Sub CargarDatosPersonaEnControles()

        Try
            If Not m_dSetDatosPersona Is Nothing Then
                If Not m_dSetDatosPersona.Tables(0) Is Nothing Then
                    CargaDatosPersonaEnControles()
                End If
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Fills the member panel from the cached person row, clearing each field whose value is
    ''' missing. A loaded NIF is disabled, so an existing person's key cannot be edited. Architects
    ''' are shown read-only. In colegiado mode with a colegiado number the photo is fetched in the
    ''' background and accept is enabled, while an architect found through the person search has
    ''' accept disabled. Non-architects stay editable with the type flags locked.
    ''' </summary>
    Private Sub CargaDatosPersonaEnControles()
        Dim bHayDatos As Boolean
        Dim drPersona As DataRow

        Try
            ' With no row, every field below is cleared, and bHayDatos keeps drPersona from being
            ' read.
            If m_dSetDatosPersona.Tables(0).Rows.Count > 0 Then
                drPersona = m_dSetDatosPersona.Tables(0).Rows(0)
                bHayDatos = True
            Else
                bHayDatos = False
            End If

            'NIF
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_NIF)) Then
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text = CType(drPersona.Item(CAMPO_NIF), String)
                'DeshabilitamosNif
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Enabled = False
            Else
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Text = ""
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNIF.Enabled = True
            End If

            'Observaciones
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_OBSERVACIONES)) Then
                m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text = CType(drPersona.Item(CAMPO_OBSERVACIONES), String)
            Else
                m_frmFormSociedades.UcDatosPersona.WinTextBoxObservaciones.Text = ""
            End If

            'Nombre
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_NOMBRE)) Then
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text = CType(drPersona.Item(CAMPO_NOMBRE), String)
            Else
                m_frmFormSociedades.UcDatosPersona.WinTextBoxNombre.Text = ""
            End If

            'Apellido1
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_APELLIDO1)) Then
                m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text = CType(drPersona.Item(CAMPO_APELLIDO1), String)
            Else
                m_frmFormSociedades.UcDatosPersona.WinTextBoxPApellido.Text = ""
            End If

            'Apellido2
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_APELLIDO2)) Then
                m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text = CType(drPersona.Item(CAMPO_APELLIDO2), String)
            Else
                m_frmFormSociedades.UcDatosPersona.WinTextBoxSApellido.Text = ""
            End If


            'Nacimiento
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_NACIMIENTO)) Then
                m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked = True
                m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Value = CDate(drPersona.Item(CAMPO_NACIMIENTO))
            Else
                m_frmFormSociedades.UcDatosPersona.WinDateTimePickerNacimiento.Checked = False
            End If

            'Sexo
            m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked = False
            m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked = False
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item(CAMPO_SEXO)) Then
                If drPersona.Item(CAMPO_SEXO) = "H" Then
                    m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked = True
                    m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked = False
                End If
                If drPersona.Item(CAMPO_SEXO) = "M" Then
                    m_frmFormSociedades.UcDatosPersona.WinRadioButtonHombre.Checked = False
                    m_frmFormSociedades.UcDatosPersona.WinRadioButtonMujer.Checked = True
                End If
            End If

            'Encargante
            If bHayDatos AndAlso drPersona.Item(CAMPO_ENCARGANTE) Then
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked = True
            Else
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Checked = False
            End If

            'Empleado
            If bHayDatos AndAlso drPersona.Item(CAMPO_EMPLEADO) Then
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked = True
            Else
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Checked = False
            End If

            'Arquitecto
            If bHayDatos AndAlso drPersona.Item(CAMPO_ARQUITECTO) Then
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked = True
            Else
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked = False
            End If

            ' The decision uses the checkbox just set from the row, not the row itself.
            If m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Checked Then
                m_frmFormSociedades.UcDatosPersona.ChangeDisplayMode(DisplayModes.View)
                'Añadir al panel de la persona la foto de los arquitectos si lo es
                If m_bAgregarCol AndAlso m_iIdColegiado <> -1 Then
                    Me.CargarFotoColegiado()
                    m_frmFormSociedades.buttonAceptarProfesional.Enabled = True
                Else
                    m_frmFormSociedades.buttonAceptarProfesional.Enabled = False
                End If
                m_frmFormSociedades.NUpDownPorcentaje.Focus()

            Else
                m_frmFormSociedades.UcDatosPersona.ChangeDisplayMode(DisplayModes.Edit)
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Enabled = False
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Enabled = False
                m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Enabled = False
                If bHayDatos Then
                    m_frmFormSociedades.buttonAceptarProfesional.Enabled = True
                End If
            End If
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the member-entry controls. In colegiado mode the profession, college and
    ''' number fields are hidden, and the architect and professional boxes are locked checked;
    ''' otherwise they are shown, enabled and unchecked. It ends with LimpiarFormPersonas, so
    ''' showing the panel never keeps a previous person.
    ''' </summary>
    Private Sub OcultarMostrarControlesPersona(ByVal bMostrar As Boolean)

        Try
            'Desactivamos y mostramos campos
            m_frmFormSociedades.groupboxdatosmiembro.Visible = bMostrar
            m_frmFormSociedades.UcDatosPersona.Visible = bMostrar
            m_frmFormSociedades.PanelAceptarProfesional.Visible = bMostrar

            m_frmFormSociedades.NUpDownPorcentaje.Visible = bMostrar
            m_frmFormSociedades.labelPorcentaje.Visible = bMostrar
            m_frmFormSociedades.dtPickerFechaInicio.Visible = bMostrar
            m_frmFormSociedades.labelFechaInicial.Visible = bMostrar
            m_frmFormSociedades.checkBoxAdmin.Visible = bMostrar

            m_frmFormSociedades.checkboxArquitecto.Visible = bMostrar

            m_frmFormSociedades.checkBoxProfesional.Visible = bMostrar

            If Not m_bAgregarCol Then
                m_frmFormSociedades.textBoxNumColegiado.Visible = bMostrar
                m_frmFormSociedades.textboxColegio.Visible = bMostrar
                m_frmFormSociedades.labelColegio.Visible = bMostrar
                m_frmFormSociedades.labelNumCol.Visible = bMostrar
                m_frmFormSociedades.Labelprofesion.Visible = bMostrar
                m_frmFormSociedades.TextBoxProfesion.Visible = bMostrar
                m_frmFormSociedades.checkboxArquitecto.Enabled = True
                m_frmFormSociedades.checkBoxProfesional.Enabled = True
                m_frmFormSociedades.checkboxArquitecto.Checked = False
                m_frmFormSociedades.checkBoxProfesional.Checked = False
            Else
                m_frmFormSociedades.textBoxNumColegiado.Visible = False
                m_frmFormSociedades.textboxColegio.Visible = False
                m_frmFormSociedades.labelColegio.Visible = False
                m_frmFormSociedades.labelNumCol.Visible = False
                m_frmFormSociedades.Labelprofesion.Visible = False
                m_frmFormSociedades.TextBoxProfesion.Visible = False
                m_frmFormSociedades.checkboxArquitecto.Enabled = False
                m_frmFormSociedades.checkBoxProfesional.Enabled = False
                m_frmFormSociedades.checkboxArquitecto.Checked = True
                m_frmFormSociedades.checkBoxProfesional.Checked = True
            End If
            LimpiarFormPersonas()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

#End Region

#Region "Manejo de Sociedades profesionales"

    ''' <summary>
    ''' Shows or hides the characteristics panel, its accept panel and the history checkbox
    ''' together.
    ''' </summary>
    Private Sub MostrarDatosSociedadControles(ByVal bMostrar As Boolean)

        Try

            'Mostramos el botón de Salvar Sociedad
            m_frmFormSociedades.PanelAceptarSociedad.Visible = bMostrar
            m_frmFormSociedades.groupboxSociedades.Visible = bMostrar
            m_frmFormSociedades.PanelAceptarSociedad.Visible = bMostrar


            m_frmFormSociedades.checkboxHistorico.Visible = bMostrar

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Activity and patrimony are always required. The withdrawal reason is required only while the
    ''' combo is Mandatory, which CargaDatosSociedadEnControles sets whenever a Sociedades row
    ''' exists.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosSociedad() As Boolean

        Try
            Dim bOk As Boolean
            bOk = True

            If m_frmFormSociedades.TextBoxActividad.Text.Trim = "" Then
                bOk = False
            End If
            If m_frmFormSociedades.TextBoxPatrimonio.Text.Trim = "" Then
                bOk = False
            End If
            If m_frmFormSociedades.comboBoxMotivo.CurrentEditionMode = Gui.EditionModes.Mandatory AndAlso m_frmFormSociedades.comboBoxMotivo.Text = "" Then
                bOk = False
            End If

            Return bOk

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Loads row 0 of Sociedades into the characteristics controls. Null dates untick their
    ''' pickers, and null text fields are emptied. The reason combo is reset to no selection and is
    ''' shown as mandatory only when a row exists, so a new society can be saved without a reason.
    ''' </summary>
    Private Sub CargaDatosSociedadEnControles()
        Dim bHayDatos As Boolean
        Dim drPersona As DataRow

        Try
            If m_dSetDatos.Tables("Sociedades").Rows.Count > 0 Then
                drPersona = m_dSetDatos.Tables("Sociedades").Rows(0)
                bHayDatos = True
            Else
                bHayDatos = False
            End If

            'Fecha Inicio
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item("Fecha_Inicial")) Then
                m_frmFormSociedades.dtPickerFechaInicialSoc.Value = drPersona.Item("Fecha_Inicial")
                m_frmFormSociedades.dtPickerFechaInicialSoc.Checked = True
            Else
                m_frmFormSociedades.dtPickerFechaInicialSoc.Checked = False
            End If

            'Fecha Fin
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item("Fecha_final")) Then
                m_frmFormSociedades.dtPickerFechaFinalSoc.Value = drPersona.Item("Fecha_final")
                m_frmFormSociedades.dtPickerFechaFinalSoc.Checked = True
            Else
                m_frmFormSociedades.dtPickerFechaFinalSoc.Checked = False
            End If

            'actividad
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item("actividad")) Then
                m_frmFormSociedades.TextBoxActividad.Text = CType(drPersona.Item("actividad"), String)
            Else
                m_frmFormSociedades.TextBoxActividad.Text = ""
            End If

            'Patrimonio
            If bHayDatos AndAlso Not IsDBNull(drPersona.Item("patrimonio")) Then
                m_frmFormSociedades.TextBoxPatrimonio.DecimalNumber = CDbl(drPersona.Item("patrimonio"))
            Else
                m_frmFormSociedades.TextBoxPatrimonio.Text = ""
            End If

            'Motivo
            m_frmFormSociedades.comboBoxMotivo.SelectedValue = Nothing

            'Mostrar u ocultar el combo de bajas
            If bHayDatos Then
                m_frmFormSociedades.labelMotivo.Visible = True
                m_frmFormSociedades.comboBoxMotivo.CurrentEditionMode = Gui.EditionModes.Mandatory
                m_frmFormSociedades.comboBoxMotivo.Visible = True
            Else
                m_frmFormSociedades.labelMotivo.Visible = False
                m_frmFormSociedades.comboBoxMotivo.Visible = False
                m_frmFormSociedades.comboBoxMotivo.CurrentEditionMode = Gui.EditionModes.None
            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the characteristics controls differ from row 0 of Sociedades, or when
    ''' there is no row at all (a first save). Dates compare the picker value exactly, and an
    ''' unticked picker against a stored date counts as a change. Activity compares trimmed text.
    ''' Patrimony compares after rounding to two places, so 1000.004 typed against 1000 stored is no
    ''' change. The reason combo is not compared.
    ''' </summary>
    Private Function ComprobarCambiosDatosSociedadEnControles() As Boolean
        Dim bHayCambios As Boolean
        Dim bHayDatos As Boolean
        Dim drPersona As DataRow

        Try
            If m_dSetDatos.Tables("Sociedades").Rows.Count > 0 Then
                drPersona = m_dSetDatos.Tables("Sociedades").Rows(0)
                bHayDatos = True
            Else
                bHayDatos = False
                bHayCambios = True
            End If

            If bHayDatos Then

                'Fecha Inicial
                If Not IsDBNull(drPersona.Item("Fecha_Inicial")) Then
                    If Not (m_frmFormSociedades.dtPickerFechaInicialSoc.Value = drPersona.Item("Fecha_Inicial")) Or Not m_frmFormSociedades.dtPickerFechaInicialSoc.Checked Then
                        bHayCambios = True
                    End If
                Else
                    If IsDBNull(drPersona.Item("Fecha_inicial")) Then
                        If m_frmFormSociedades.dtPickerFechaInicialSoc.Checked Then
                            bHayCambios = True
                        End If
                    End If
                End If

                'Fecha Final
                If Not IsDBNull(drPersona.Item("Fecha_final")) Then
                    If Not (m_frmFormSociedades.dtPickerFechaFinalSoc.Value = drPersona.Item("Fecha_final")) Or Not m_frmFormSociedades.dtPickerFechaFinalSoc.Checked Then
                        bHayCambios = True
                    End If
                Else
                    If m_frmFormSociedades.dtPickerFechaFinalSoc.Checked Then
                        bHayCambios = True
                    End If
                End If

                'actividad
                If Not IsDBNull(drPersona.Item("actividad")) Then
                    If m_frmFormSociedades.TextBoxActividad.Text.Trim <> CType(drPersona.Item("actividad"), String).Trim Then
                        bHayCambios = True
                    End If
                Else
                    If Not m_frmFormSociedades.TextBoxActividad.Text.Trim = "" Then
                        bHayCambios = True
                    End If
                End If

                'Patrimonio
                If Not IsDBNull(drPersona.Item("patrimonio")) Then
                    If Not utilities.Round(m_frmFormSociedades.TextBoxPatrimonio.DecimalNumber, 2) = utilities.Round(CDbl(drPersona.Item("patrimonio")), 2) Then
                        bHayCambios = True
                    End If
                Else
                    If Not m_frmFormSociedades.TextBoxPatrimonio.Text.Trim = "" Then
                        bHayCambios = True
                    End If
                End If

            End If

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return bHayCambios

    End Function


#End Region

#Region "Set Controles ValoresPorDefecto"

    ''' <summary>
    ''' Initial control state before any data is loaded. The search is set to architects with Return
    ''' starting a search, and the person type flags are disabled. The history grids, cancel
    ''' buttons, representation pickers and reason combo are hidden.
    ''' </summary>
    Private Function ValoresPorDefectoEnControles()
        Try
            m_frmFormSociedades.PanelBusquedaSencilla.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
            m_frmFormSociedades.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = True
           
            m_frmFormSociedades.UcDatosPersona.WinCheckBoxArquitecto.Enabled = False
            m_frmFormSociedades.UcDatosPersona.WinCheckBoxEmpleado.Enabled = False
            m_frmFormSociedades.UcDatosPersona.WinCheckBoxEncargante.Enabled = False

            m_frmFormSociedades.gridHistorialCaracteristicas.Visible = False
            m_frmFormSociedades.gridHistorialMiembros.Visible = False
            m_frmFormSociedades.buttonCancelDatosSociedad.Visible = False
            m_frmFormSociedades.btCancel.Visible = False

            m_frmFormSociedades.dtTimePickerFechaFinRep.Visible = False
            m_frmFormSociedades.dtTimePickerFechaInicioRep.Visible = False
            m_frmFormSociedades.dtTimePickerFechaFinRep.Checked = False
            m_frmFormSociedades.dtTimePickerFechaInicioRep.Checked = False
            m_frmFormSociedades.labelFechaFinalRepresentacion.Visible = False
            m_frmFormSociedades.labelFechaInicialRepresentacion.Visible = False
            m_frmFormSociedades.labelDuracionRepresentacion.Visible = False

            m_frmFormSociedades.comboBoxMotivo.Visible = False
            m_frmFormSociedades.labelMotivo.Visible = False
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Rebuilds m_dSetTipos with the withdrawal-reason table in the current interface language,
    ''' keyed by Id_Tipo_motivo_Baja. A new DataSet is created each time, so controls still bound to
    ''' the old table keep the old texts until they are rebound.
    ''' </summary>
    Private Sub CargarTipos()
        'tipos de representación
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente
            m_dSetTipos = New DataSet
            oCache.DameTablaEnIdioma(m_dSetTipos, "Tipos_Arq_SociedadesProfesionales_Motivos_Baja", "Id_Tipo_motivo_Baja", CInt(ResourcesPool.ActualLanguage))
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Binds the reason combo to the table from CargarTipos. It must run after CargarTipos, as it
    ''' does in FormSociedades_Load and ChangeLanguage.
    ''' </summary>
    Private Sub CargarComboMotivos()
        Try
            'primero el motivo
            m_frmFormSociedades.comboBoxMotivo.DataSource = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja")
            m_frmFormSociedades.comboBoxMotivo.DisplayMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("nombre").ColumnName
            m_frmFormSociedades.comboBoxMotivo.ValueMember = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Columns.Item("Tipos_Arq_SociedadesProfesionales_Motivos_Baja.id_tipo_motivo_baja").ColumnName

        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Values stored in the historico column. Rows with Erro (0) are exempt from the date-order
    ''' rule in ComprobarFechasModificacion.
    ''' </summary>
    Private Enum MotivoBaja As Integer
        Erro
        Modificacion
    End Enum

#Region "Foto Colegiado"

    ''' <summary>
    ''' Starts the photo download on a separate thread so the panel stays responsive. IsBackground
    ''' lets the application exit without waiting for the download.
    ''' </summary>
    Private Sub CargarFotoColegiado()
        Try
            'Iniciamos hilo de carga de foto colegiado
            Dim t As New Threading.Thread(AddressOf HiloCargarFotoColegiado)
            t.IsBackground = True
            t.Name = "HiloCargarFotoColegiado"
            t.Start()
        Catch errsav As LogSavedException
            Throw errsav
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Downloads the colegiado photo and shows it on the form's thread. The URL is
    ''' URLFotosColegiado, then PrefijoArchivoFoto, then m_iIdColegiado, then the extension chosen
    ''' by CargarFotosAlta (ExtensionFotosAlta when true, ExtensionFotosBaja otherwise); base B,
    ''' prefix P and id 57 give B &amp; P &amp; "57" &amp; extension. A WebException, such as a
    ''' missing file, shows the placeholder instead. No exception leaves the thread, since an
    ''' unhandled one on a worker thread ends the process.
    ''' </summary>
    Private Sub HiloCargarFotoColegiado()
        Dim oStream As IO.Stream = Nothing
        Dim oRequestFoto As System.Net.WebRequest = Nothing
        Dim oResponseFoto As System.Net.WebResponse = Nothing
        Dim bmpFotoColegiado As Bitmap
        Dim sRutaBase As String
        Dim sRutaArchivo As String
        Dim sPrefijoArchivo As String
        Dim sExtensionArchivo As String
        Dim bVigente As Boolean

        Try
            'miramos si existe la imagen y la mostramos
            sRutaBase = ConfigurationSettings.AppSettings.Item("URLFotosColegiado")
            bVigente = CBool(System.Configuration.ConfigurationSettings.AppSettings("CargarFotosAlta"))

            If bVigente Then
                sExtensionArchivo = ConfigurationSettings.AppSettings.Item("ExtensionFotosAlta")
            Else
                sExtensionArchivo = ConfigurationSettings.AppSettings.Item("ExtensionFotosBaja")
            End If

            sPrefijoArchivo = ConfigurationSettings.AppSettings.Item("PrefijoArchivoFoto")
            sRutaArchivo = sRutaBase & sPrefijoArchivo & m_iIdColegiado.ToString & sExtensionArchivo

            oRequestFoto = System.Net.WebRequest.Create(sRutaArchivo)
            oResponseFoto = oRequestFoto.GetResponse
            oStream = oResponseFoto.GetResponseStream()
            ' The bitmap is copied because a Bitmap built from a stream needs that stream for its
            ' whole life, and the stream is closed in Finally.
            Using bmpDescarga As New Bitmap(oStream)
                bmpFotoColegiado = New Bitmap(bmpDescarga)
            End Using
            ' Invoke runs MostrarFotoColegiado on the form's thread, the only thread on which its
            ' controls may be changed.
            m_frmFormSociedades.Invoke(New DelegadoMostrarFoto(AddressOf MostrarFotoColegiado), New Object() {bmpFotoColegiado, Cursors.Hand})
        Catch exWeb As WebException
            ' The error response is closed so its connection is released.
            If (Not exWeb.Response Is Nothing) Then exWeb.Response.Close()
            'Por si no existe la foto
            Try
                ' Any failure of this Invoke, for instance on a form already closed, is ignored.
                m_frmFormSociedades.Invoke(New DelegadoMostrarFoto(AddressOf MostrarFotoColegiado), New Object() {ResourcesPool.GetBitmap("imgFotoNoDisponiblePequena"), Cursors.Default})
            Catch ex As Exception
            End Try
        Catch expGuar As LogSavedException
            ' Already logged. Nothing is rethrown on this background thread.
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            If Not oStream Is Nothing Then
                oStream.Close()
                oStream = Nothing
            End If
            If Not oResponseFoto Is Nothing Then
                oResponseFoto.Close()
                oResponseFoto = Nothing
            End If
            If Not oRequestFoto Is Nothing Then
                oRequestFoto = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Signature matching MostrarFotoColegiado, used with Control.Invoke from the download thread.
    ''' </summary>
    Private Delegate Sub DelegadoMostrarFoto(ByVal imgFoto As Image, ByVal oCursor As Cursor)

    ''' <summary>
    ''' Shows the given photo in the person panel. It must run on the form's thread.
    ''' </summary>
    Private Sub MostrarFotoColegiado(ByVal imgFoto As Image, ByVal oCursor As Cursor)
        ' The cursor is Hand for a downloaded photo and Default for the placeholder, as passed by
        ' HiloCargarFotoColegiado and LimpiarFormPersonas.
        m_frmFormSociedades.UcDatosPersona.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
        m_frmFormSociedades.UcDatosPersona.WinPictureBoxFotoCol.Image = imgFoto
        m_frmFormSociedades.UcDatosPersona.WinPictureBoxFotoCol.Cursor = oCursor
    End Sub
#End Region

End Class
