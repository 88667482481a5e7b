' Drives the FormGCEdicion screen for one incidencia. It loads lookup tables and the SEG_Usuarios
' table into m_dSetTipos and binds them to the combos and to the user columns of two grids. The
' incidencia header, its actions and its responsible users are held in m_dSetGC, fetched from a
' Persona object by id. Load fills the lookups first, then either starts a new incidencia (id -1)
' or shows an existing one in consult mode. Actions and users are edited in side controls and
' copied into m_dSetGC by AccionToGrid and UsuarioToGrid. Aceptar validates, sends the header plus
' the whole m_dSetGC to insert or update, and then reloads through Refrescar.
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class FormGCEdicionCode
    ''' <summary>
    ''' The form whose controls and id fields the methods read and write. It is set only in the
    ''' constructor.
    ''' </summary>
    Private m_frm As FormGCEdicion
    ''' <summary>
    ''' Lookup tables for the combos, rebuilt on each Load. CargarTipos adds six Tipos_SGC_* tables
    ''' and CargarEntidades then adds the users table. Every user combo and the user columns of both
    ''' grids look that table up as SEG_Usuarios.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Data for the current id. Table 0 holds the header row read by CargaControles, and
    ''' SGC_Incidencias_Acciones and SGC_Incidencias_Usuarios back the two grids. Rows added or
    ''' edited here are sent whole on Aceptar, so it is replaced only by Load and Refrescar, which
    ''' discard pending edits.
    ''' </summary>
    Private m_dSetGC As DataSet
    ''' <summary>
    ''' Zero-based positions of the action table's columns. The grid shows each one a column further
    ''' right because grid column 0 is the row header, so grid code adds 1. For example FechaFin (5)
    ''' is grid column 6 and Duracion (7) is grid column 8, and AccionToGrid and
    ''' GridAcciones_DoubleClick use those grid numbers directly.
    ''' </summary>
    Private Enum ColumnasAcciones
        idIncidencia = 0
        idAccion = 1
        Accion = 2
        IdUsuario = 3
        FechaInicio = 4
        FechaFin = 5
        MotivoBaja = 6
        Duracion = 7
    End Enum

    ''' <summary>
    ''' The same scheme applies to the responsible users table: grid column = value + 1, so
    ''' idUsuario is grid column 2 and FechaFin is grid column 4. A DBNull in data column 3
    ''' (FechaFin) marks a user who is still responsible, which CompruebaUsuarioActual counts.
    ''' </summary>
    Private Enum ColumnasUsuariosInc
        idIncidencia = 0
        idUsuario = 1
        FechaInicio = 2
        FechaFin = 3
    End Enum

    ''' <summary>
    ''' These defaults for a new incidencia are compared with the combos' ValueMember ids, not with
    ''' list positions. ValoresDefecto and CargarComboEstados apply them.
    ''' </summary>
    Private Const ESTADO_DEFAULT As Byte = 1
    Private Const ESTADO_RESOLUCION_DEFAULT As Byte = 3
    Private Const PRIORIDAD_DEFAULT As Byte = 2
    ''' <summary>
    ''' Ids used by Cerrar, Eliminar and ComprobarCierre. State 3 blocks Cerrar and Eliminar and, on
    ''' Aceptar, requires a closing date and a closing user. Resolution 1 selects the plain close
    ''' question instead of the not-complete one.
    ''' </summary>
    Private Const ID_ESTADO_RESOLUCION_COMPLETA As Integer = 1
    Private Const ID_ESTADO_CERRADA As Integer = 3
    ''' <summary>
    ''' Display format for the date cells in both grids. FormateaFechaFinalAcciones and
    ''' FormateaFechaFinalUsuarios write edited dates back in the same dd-MM-yy HH:mm shape.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_FECHA As String = "dd-MM-yy HH:mm"
    ''' <summary>
    ''' Set True at the end of Load. Before that, Nuevo seeds the first responsible-user row. Only
    ''' after that do the grid key handlers, CompruebaUsuarioActual and
    ''' UsuarioAperturaDesdeComboAlGrid act.
    ''' </summary>
    Friend m_bFormLoad As Boolean
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' EditandoFecha* sets these when a date cell starts editing, and FormateaFechaFinal* clears
    ''' them. A date is therefore reformatted once per edit, and only in date columns.
    ''' </summary>
    Private m_bEditandoFechaAccion As Boolean
    Private m_bEditandoFechaUsuario As Boolean
    ''' <summary>
    ''' CargaControles raises this flag so that the next NUpDownXPegPorPag_ValueChanged only clears
    ''' it instead of moving the action end date.
    ''' </summary>
    Private m_bCargandoFechas As Boolean
    ''' <summary>
    ''' Targets of the action editor. m_iIdAccion 0 makes AccionToGrid append a new row; any other
    ''' value makes it overwrite grid row m_iFilaAccion. m_iFilaUsuario and m_bUsuarioNuevo play the
    ''' same role for UsuarioToGrid.
    ''' </summary>
    Private m_iIdAccion As Integer
    Private m_iFilaAccion As Integer
    Private m_iFilaUsuario As Integer
    Private m_bUsuarioNuevo As Boolean
    ''' <summary>
    ''' Raised only by MenuIraExpediente, which hands the host a new FormExpediente and always
    ''' passes True as the second argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Only stores the form. The catch pair used in every method rethrows a LogSavedException
    ''' unchanged. Any other exception is first written to the remote log and then replaced by a
    ''' LogSavedException, so callers receive a single logged error.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormGCEdicion)
        MyBase.New()
        Try
            m_frm = frmForm
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. CargarTipos creates m_dSetTipos, CargarEntidades appends the users table
    ''' to it, and only then can the combos bind to those tables. Nuevo runs while m_bFormLoad is
    ''' still False, which lets it seed the first responsible user.
    ''' </summary>
    Friend Sub Load()
        Dim oEntidad As Persona
        Try
            CargarTipos()
            CargarEntidades()
            CargarComboEntidades()
            ' The opening date starts checked because ComprobarCamposObligatorios rejects an
            ' unchecked one. The closing date value is set to now, but whether it is checked is
            ' decided later by LimpiarControles or CargaControles.
            m_frm.WinDateTimePickerApertura.Checked = True
            m_frm.WinDateTimePickerFCierre.Value = Now

            CargarComboEstados()
            CargarComboEstadosResolucion()
            CargarComboEstadosDeteccion()
            CargarComboPrioridades()
            CargarComboAmbitos()
            CargarComboProcesos()


            ' -1 marks a new incidencia. The expediente code and document id supplied on the form
            ' are copied after Nuevo because Nuevo's LimpiarControles empties those text boxes.
            If m_frm.m_iIdGC = -1 Then
                'tratamiento nuevo
                Nuevo()
                m_frm.textboxCodExpediente.Text = m_frm.m_sExpediente
                m_frm.textboxDocumento.Text = m_frm.m_sIdDocumento
            Else
                ' For an existing incidencia, one call returns the header, actions and users as a
                ' single DataSet. The controls are filled from it and the form opens in consult
                ' mode; Editar switches to edit mode later.
                oEntidad = New Persona
                m_dSetGC = oEntidad.SGCGetIncidenciasAccionesUsuarios(m_frm.m_iIdGC)
                CargaControles()
                'activar controles en modo consulta
                ControlesSegunModoEdicion(False)
            End If
            ' Set only after the whole load path, so that handlers checking it do nothing while
            ' the controls are being filled.
            m_bFormLoad = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEntidad = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reloads m_dSetGC for the form's current id and repaints the controls and grids from it,
    ''' discarding unsaved edits. It is called after saving, cancelling, closing and navigating, and
    ''' by Nuevo with id -1.
    ''' </summary>
    Friend Sub Refrescar()
        Dim o As New Persona

        Try
            m_dSetGC = o.SGCGetIncidenciasAccionesUsuarios(m_frm.m_iIdGC)
            CargaControles()
            ' FormId and the caption follow the id: id 42 gives "SGC42" and the TextSGC text
            ' followed by 42, while -1 gets the new-incidencia caption.
            m_frm.FormId = "SGC" & m_frm.IdGC
            If m_frm.m_iIdGC <> -1 Then
                m_frm.Text = ResourcesPool.GetString("TextSGC") & " " & m_frm.m_iIdGC
            Else
                m_frm.Text = ResourcesPool.GetString("TextNuevaIncidenciaGC")
            End If
            ' Assigning Nothing to an Integer stores 0. This returns the action editor to add mode
            ' and clears both row pointers.
            m_iIdAccion = Nothing
            m_iFilaAccion = Nothing
            m_iFilaUsuario = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Three checks run in order and the first failure stops the save. Missing required fields show
    ''' a generic message. An opening user not found among the responsible users shows a message and
    ''' focuses the grid. A closing inconsistency is reported by ComprobarCierre itself.
    ''' </summary>
    Friend Sub Aceptar()
        Dim oGC As New Persona()
        Dim sFechaApertura As String
        Dim sFechaCierre As String
        Dim iCodigoGC As Integer
        Dim iCodigoExp As Integer
        Dim iCodigoDoc As Integer
        Dim iTipoDeteccion As Integer
        Dim iAmbito As Integer
        Dim iProcesos As Integer
        Dim iEstado As Integer
        Dim iEstadoResolucion As Integer
        Dim iPrioridad As Integer
        Dim iUsuarioApertura As Integer
        Dim iUsuarioActual As Integer
        Dim iUsuarioCierre As Integer
        Dim iUsuarioRevisor As Integer
        Dim eficaz As Byte

        Try
            If ComprobarCamposObligatorios() Then

                If ComprobarUsuarioAperturaEnGrid() Then

                    'comprobamos si marcaron estado de cierre pero sin fecha de cierre (son obligatorios fechaCierre y estado cierre)
                    If Not ComprobarCierre() Then Exit Sub

                    ' Empty combo selections become -1 before being sent. The opening user would
                    ' stay 0 instead, but ComprobarCamposObligatorios has already required it.
                    If Not m_frm.comboUsuarioApertura.SelectedValue Is Nothing Then
                        iUsuarioApertura = m_frm.comboUsuarioApertura.SelectedValue
                    End If

                    iUsuarioActual = -1
                    If Not m_frm.comboUsuarioActual.SelectedValue Is Nothing Then
                        iUsuarioActual = m_frm.comboUsuarioActual.SelectedValue
                    End If

                    iUsuarioCierre = -1
                    If Not m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
                        iUsuarioCierre = m_frm.comboUsuarioCierre.SelectedValue
                    End If

                    iUsuarioRevisor = -1
                    If Not m_frm.comboUsuarioRevisor.SelectedValue Is Nothing Then
                        iUsuarioRevisor = m_frm.comboUsuarioRevisor.SelectedValue
                    End If

                    iProcesos = -1
                    If Not m_frm.comboProcesos.SelectedValue Is Nothing Then
                        iProcesos = m_frm.comboProcesos.SelectedValue
                    End If

                    iTipoDeteccion = -1
                    If Not m_frm.comboTipoDeteccion.SelectedValue Is Nothing Then
                        iTipoDeteccion = m_frm.comboTipoDeteccion.SelectedValue
                    End If

                    iPrioridad = -1
                    If Not m_frm.comboPrioridad.SelectedValue Is Nothing Then
                        iPrioridad = m_frm.comboPrioridad.SelectedValue
                    End If

                    'fechas
                    If m_frm.WinDateTimePickerApertura.Checked Then sFechaApertura = m_frm.WinDateTimePickerApertura.Value
                    ' An unchecked picker leaves its date string as Nothing, which is what the
                    ' server calls receive for "no date". A checked picker's Value is converted to
                    ' a string implicitly.
                    If m_frm.WinDateTimePickerFCierre.Checked Then sFechaCierre = m_frm.WinDateTimePickerFCierre.Value

                    ' colegiado asociado
                    Try
                        ' Converting the text to Integer throws for empty or non-numeric input,
                        ' such as "" or "12a". The inner catch then clears the box and sends -1
                        ' instead of aborting the save.
                        iCodigoExp = m_frm.textboxcolegiado.Text.Trim
                    Catch ex As Exception
                        m_frm.textboxcolegiado.Text = ""
                        iCodigoExp = -1
                    End Try

                    iEstado = -1
                    If Not m_frm.comboEstado.SelectedValue Is Nothing Then iEstado = m_frm.comboEstado.SelectedValue
                    iCodigoGC = -1

                    iAmbito = -1
                    If Not m_frm.comboAmbito.SelectedValue Is Nothing Then iAmbito = m_frm.comboAmbito.SelectedValue

                    iEstadoResolucion = -1
                    If Not m_frm.comboEstadoResolucion.SelectedValue Is Nothing Then iEstadoResolucion = m_frm.comboEstadoResolucion.SelectedValue


                    'si el documento es "" pasa un -1
                    iCodigoDoc = -1
                    ' Empty document text is sent as -1. Any other text is converted to Integer;
                    ' non-numeric text reaches the outer catch, is logged, and aborts the save.
                    If m_frm.textboxDocumento.Text = "" Then
                        iCodigoDoc = -1
                    Else
                        iCodigoDoc = m_frm.textboxDocumento.Text.Trim
                    End If

                    'eficaz
                    eficaz = 0
                    ' The flag is sent as a byte, 1 when checked and 0 otherwise. CargaControles
                    ' reads it back by comparing with 1.
                    If m_frm.CheckBoxEficaz.Checked Then eficaz = 1

                    ' Guardamos la informacion
                    'eliminamos filas vacias del grid de acciones
                    m_frm.GridAcciones.CurrentCell.MoveTo(0, 0)
                    'eliminamos filas vacias del grid de Usuarios_Responsables
                    m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(0, 0)

                    ' Moving both grids to cell 0,0 ends any cell edit in progress, so the typed
                    ' value is in m_dSetGC before it is sent. On insert, the id returned is stored
                    ' in IdGC, so the following Refrescar reloads the new record instead of -1.
                    If m_frm.IdGC = -1 Then
                        m_frm.IdGC = _
                            oGC.SGCInsertarIncidencia(m_frm.TextBoxCodigoIncidencia.Text, iUsuarioApertura, _
                                                              iUsuarioActual, iUsuarioCierre, iUsuarioRevisor, _
                                                              iCodigoExp, m_frm.textboxCodExpediente.Text.Trim, _
                                                              iCodigoDoc, iTipoDeteccion, iAmbito, iProcesos, _
                                                              iEstado, iEstadoResolucion, iPrioridad, m_frm.textboxDescripcion.Text.Trim, _
                                                              m_frm.textBoxCausas.Text.Trim, _
                                                              m_frm.textboxSolucion.Text.Trim, _
                                                              m_frm.TextBoxObservaciones.Text, _
                                                              sFechaApertura, sFechaCierre, eficaz, m_frm.textboxNCRelacionada.Text.Trim, _
                                                              m_dSetGC, UsuarioConectado)
                    Else
                        ' The update sends the same fields as the insert except the opening user,
                        ' the current user and the code text. Those therefore keep their stored
                        ' values.
                        oGC.SGCUpdateIncidencia(m_frm.IdGC, iUsuarioCierre, iUsuarioRevisor, iCodigoExp, _
                                                m_frm.textboxCodExpediente.Text.Trim, iCodigoDoc, _
                                                iTipoDeteccion, iAmbito, iProcesos, iEstado, iEstadoResolucion, iPrioridad, _
                                                m_frm.textboxDescripcion.Text.Trim, m_frm.textBoxCausas.Text.Trim, _
                                                m_frm.textboxSolucion.Text.Trim, m_frm.TextBoxObservaciones.Text, _
                                                sFechaApertura, sFechaCierre, _
                                                eficaz, m_frm.textboxNCRelacionada.Text.Trim, m_dSetGC, UsuarioConectado)
                    End If
                    ' Reloads from the server and returns to consult mode with the menu enabled,
                    ' so the screen shows what was stored.
                    Refrescar()

                    'activar controles en modo consulta
                    ControlesSegunModoEdicion(False)
                    ControlesMenu(True)
                    m_frm.WinMenuEditar.Focus()


                Else
                    ' Grid cell 1,2 is the first data row's user column, where the opening user is
                    ' expected.
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageUsuarioAperturaIncidenciaNonCoincide"))
                    m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(1, 2)
                    m_frm.GridUsuariosResponsables.Focus()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oGC = Nothing
        End Try
    End Sub
    Friend Sub Cancelar()
        ' For an existing incidencia, edits are discarded by reloading and the form returns to
        ' consult mode. A new one has nothing to go back to, so the form closes.
        Try
            'si estamos editando(id_gc != -1)
            If Not m_frm.IdGC = -1 Then
                Refrescar()
                'activar controles en modo consulta
                ControlesSegunModoEdicion(False)
                ControlesMenu(True)
            Else
                'si estamos en un nuevo:cerramos la ventana
                m_frm.Close()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#Region " Funciones generales "

#Region " Tipos "

    ' Carga los tipos desde la BBDD
    Private Sub CargarTipos()
        ' Fills m_dSetTipos from a single SGCgetTiposIncidencias call in the current UI language.
        ' Each table is copied because a DataTable can belong to only one DataSet, and adding the
        ' original while it is still in ds would throw.
        Dim oTipos As Persona = New Persona
        Dim ds As DataSet
        Dim iIdiomaAct As Integer

        Try
            m_dSetTipos = New DataSet
            iIdiomaAct = Generic.Resources.ResourcesPool.ActualLanguage
            ' Estados
            ds = oTipos.SGCgetTiposIncidencias(iIdiomaAct)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Estados").Copy)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Estados_Resolucion").Copy)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Deteccion").Copy)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Ambitos").Copy)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Prioridades").Copy)
            m_dSetTipos.Tables.Add(ds.Tables("Tipos_SGC_Procesos").Copy)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows Descripcion and returns Id_Estado as SelectedValue. Unlike the other lookup combos, it
    ''' preselects ESTADO_DEFAULT, and only when the list has items.
    ''' </summary>
    Private Sub CargarComboEstados()
        Try
            m_frm.comboEstado.DataSource = m_dSetTipos.Tables("Tipos_SGC_Estados")
            m_frm.comboEstado.DisplayMember = "Descripcion"
            m_frm.comboEstado.ValueMember = "Id_Estado"
            If m_frm.comboEstado.Items.Count > 0 Then
                m_frm.comboEstado.SelectedValue = ESTADO_DEFAULT
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The remaining lookup combos bind in the same way with their own id column as ValueMember.
    ''' They get a selection only from ValoresDefecto or CargaControles.
    ''' </summary>
    Private Sub CargarComboProcesos()
        Try
            m_frm.comboProcesos.DataSource = m_dSetTipos.Tables("Tipos_SGC_Procesos")
            m_frm.comboProcesos.DisplayMember = "Descripcion"
            m_frm.comboProcesos.ValueMember = "Id_Proceso"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub CargarComboEstadosResolucion()
        Try
            m_frm.comboEstadoResolucion.DataSource = m_dSetTipos.Tables("Tipos_SGC_Estados_Resolucion")
            m_frm.comboEstadoResolucion.DisplayMember = "Descripcion"
            m_frm.comboEstadoResolucion.ValueMember = "Id_Estado_Resolucion"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub CargarComboEstadosDeteccion()
        Try
            m_frm.comboTipoDeteccion.DataSource = m_dSetTipos.Tables("Tipos_SGC_Deteccion")
            m_frm.comboTipoDeteccion.DisplayMember = "Descripcion"
            m_frm.comboTipoDeteccion.ValueMember = "Id_Tipo_Deteccion"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub CargarComboAmbitos()
        Try
            m_frm.comboAmbito.DataSource = m_dSetTipos.Tables("Tipos_SGC_Ambitos")
            m_frm.comboAmbito.DisplayMember = "Descripcion"
            m_frm.comboAmbito.ValueMember = "Id_Ambito"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub CargarComboPrioridades()
        Try
            m_frm.comboPrioridad.DataSource = m_dSetTipos.Tables("Tipos_SGC_Prioridades")
            m_frm.comboPrioridad.DisplayMember = "Descripcion"
            m_frm.comboPrioridad.ValueMember = "Id_Prioridad"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Every user combo shows Id_Nombre_Usuario and returns Id_Entidad from the same SEG_Usuarios
    ''' table, so each user id this form stores is an Id_Entidad value.
    ''' </summary>
    Private Sub CargarComboEntidades()
        Try
            ' Usuario de apertura
            m_frm.comboUsuarioApertura.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioApertura.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioApertura.ValueMember = "Id_Entidad"

            ' Usuario responsable cierre
            m_frm.comboUsuarioCierre.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioCierre.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioCierre.ValueMember = "Id_Entidad"

            ' Usuario revisor
            m_frm.comboUsuarioRevisor.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioRevisor.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioRevisor.ValueMember = "Id_Entidad"

            ' Usuario actual
            m_frm.comboUsuarioActual.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioActual.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioActual.ValueMember = "Id_Entidad"

            ' Usuario responsables(grid)
            m_frm.comboUsuario.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuario.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuario.ValueMember = "Id_Entidad"

            ' Usuario accion
            m_frm.comboUsuarioAccion.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioAccion.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioAccion.ValueMember = "Id_Entidad"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds a copy of the first table returned by GetUsuariosEntidad. The combos and grid columns
    ''' look it up by the name SEG_Usuarios. It must run after CargarTipos, which recreates
    ''' m_dSetTipos.
    ''' </summary>
    Private Sub CargarEntidades()
        Dim oUsuarios As New SolteVan.ComponentesDeServidor.Seguridad.Usuarios
        Try
            m_dSetTipos.Tables.Add(oUsuarios.GetUsuariosEntidad.Tables(0).Copy)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

#End Region

#Region " Nuevo + Editar + Aceptar/Cancelar"
    ''' <summary>
    ''' Switches to edit mode, which also opens both side editors in add mode. It disables the menu
    ''' until Aceptar or Cancelar turns it back on.
    ''' </summary>
    Friend Sub Editar()
        Try

            'activar controles en modo edicion
            ControlesSegunModoEdicion(True)
            ControlesMenu(False)
            m_frm.comboTipoDeteccion.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the code in textboxCodExpediente to an id. When the id is positive, it raises
    ''' FormShow with a FormExpediente for that id; zero or less does nothing. The Finally block
    ''' restores the cursor even when the lookup throws.
    ''' </summary>
    Friend Sub MenuIraExpediente()
        Dim oFrmExpediente As FormExpediente
        Dim iCodigoExp As Integer
        Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Try
            'cambiamos el puntero
            m_frm.Cursor = Cursors.WaitCursor
            ' Cogemos el codigo del expediente.
            iCodigoExp = oExpediente.GetIdExpedienteCodigo(m_frm.textboxCodExpediente.Text.Trim)
            'Iremos con el formulario form_expediente en modo lectura
            If iCodigoExp > 0 Then
                ' Creamos el nuevo formulario.
                oFrmExpediente = New FormExpediente(iCodigoExp)

                ' Mandamos el evento de form_show
                RaiseEvent FormShow(oFrmExpediente, True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
            oFrmExpediente = Nothing
            oExpediente = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resets to an empty incidencia. The id is set to -1 and Refrescar reloads m_dSetGC for -1.
    ''' Then the controls are cleared and defaults applied; this order is needed because
    ''' LimpiarControles sets most combos to Nothing and ValoresDefecto must override that.
    ''' </summary>
    Friend Sub Nuevo()
        Try
            m_frm.m_iIdGC = -1
            Refrescar()
            LimpiarControles()
            ValoresDefecto()

            'recogemos el numero de GC
            m_frm.TextBoxCodigoIncidencia.Text = -1

            'activar controles en modo edicion
            ControlesSegunModoEdicion(True)
            ControlesMenu(False)
            ' ControlesSegunModoEdicion(True) has already opened both editors. These calls run
            ' editarAcciones and editarUsuarios again, clearing the editors and rebinding the
            ' grids once more.
            NuevaAccion()
            NuevoUsuario()

            ' Añade un usuario responsable como primera fila siempre y cuando sea una incidencia nueva (-1) durante el load del formulario
            If m_frm.m_iIdGC = -1 AndAlso Not m_bFormLoad Then
                ' Runs only during the initial Load, while m_bFormLoad is still False.
                ' IdEntidadUsuario becomes the first responsible user, with id -1, start now and
                ' no end, which satisfies ComprobarUsuarioAperturaEnGrid for the default opening
                ' user. Moving to grid row 1 and calling GridUsuarios_DoubleClick then loads that
                ' row into the user editor.
                m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows.Add(m_frm.IdGC, IdEntidadUsuario, Now, System.DBNull.Value)
                m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(1, 0)
                GridUsuarios_DoubleClick()
            End If
            m_frm.comboTipoDeteccion.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Wrapper that puts the action editor in add mode; NuevoUsuario does the same for users.
    ''' </summary>
    Friend Sub NuevaAccion()
        Try
            editarAcciones()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub NuevoUsuario()
        Try
            editarUsuarios()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Puts the action editor in add mode: m_iIdAccion 0 makes the next AccionToGrid append, and
    ''' m_iFilaAccion 0 points at no data row. The panel is made editable and the menu is disabled.
    ''' The proposed id is one past the last id in the grid, so a last id of 3 gives 4 and an empty
    ''' grid gives 1.
    ''' </summary>
    Friend Sub editarAcciones()
        Try
            m_iFilaAccion = 0
            m_iIdAccion = 0
            m_frm.groupboxUsuariosAcciones.ChangeDisplayMode(0)
            ControlesMenu(False)
            ControlesEdicionAccionLimpiar()
            VisibilidadControlesEdicionAccion(True)
            m_frm.WinRoundPanel1.Enabled = True

            m_frm.textboxIdAccion.Text = DameIdUltimaAccionEnPantalla() + 1
            m_frm.buttonAccionToGrid.Text = ResourcesPool.GetString("TextAniadir")
            RellenaGridAcciones()
            m_frm.textboxAccion.Focus()
            m_frm.WinMenueditarAcciones.Text = ResourcesPool.GetString("TextNuevaAccionGC")
            m_frm.WinMenueditarAcciones.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The same for users: m_bUsuarioNuevo True makes UsuarioToGrid append, and the editor starts
    ''' on IdEntidadUsuario. The current-user combo is also reset to IdEntidadUsuario here;
    ''' CompruebaUsuarioActual may replace it later from the grid rows.
    ''' </summary>
    Friend Sub editarUsuarios()
        Try
            m_iFilaUsuario = 0
            m_bUsuarioNuevo = True
            m_frm.groupboxUsuarios.ChangeDisplayMode(0)
            m_frm.comboUsuarioActual.ChangeDisplayMode(1)
            ControlesMenu(False)
            VisibilidadControlesEdicionUsuarios(True)
            ControlesEdicionUsuariosLimpiar()
            m_frm.WinRoundPanel1.Enabled = True
            m_frm.buttonUsuarioToGrid.Text = ResourcesPool.GetString("TextAniadir")
            m_frm.comboUsuarioActual.SelectedValue = IdEntidadUsuario
            m_frm.WinMenuEditarUsuarios.Text = ResourcesPool.GetString("TextNuevoUsuarioGC")
            m_frm.WinMenuEditarUsuarios.Refresh()
            RellenaGridUsuarios()
            m_frm.comboUsuario.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

#End Region

#Region "Botones del menu"

    Friend Sub Cerrar()
        ' Refused when the state combo already shows 3. Otherwise it asks for confirmation, using
        ' a different question when the resolution is not 1. On Yes it calls SGCCerrarIncidencia
        ' and reloads so that the new state appears.
        Dim o As New Persona
        Try
            ' Comprobamos estados de resolucion y cierre
            If m_frm.comboEstado.SelectedValue <> ID_ESTADO_CERRADA Then

                If m_frm.comboEstadoResolucion.SelectedValue = ID_ESTADO_RESOLUCION_COMPLETA Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCerrarIncidencia"), _
                                                            MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        o.SGCCerrarIncidencia(m_frm.IdGC, UsuarioConectado)
                        Refrescar()
                    End If
                Else
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCerrarIncidenciaNoCompleta"), _
                                                MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        o.SGCCerrarIncidencia(m_frm.IdGC, UsuarioConectado)
                        Refrescar()
                    End If
                End If
            Else
                ' Si la incidencia esta cerrada no permite realizar nada
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageIncidenciaCerrada"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the neighbouring id. -1 means there is none, so the current record stays
    ''' and a message is shown. Otherwise IdGC changes and Refrescar reloads everything for it.
    ''' </summary>
    Friend Sub IncidenciaAnterior()
        Dim iId As Integer
        Dim o As New Persona

        Try
            iId = o.CompruebaSGCIncidenciaAnterior(m_frm.IdGC)
            If iId <> -1 Then
                m_frm.IdGC = iId
                Refrescar()
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of IncidenciaAnterior in the other direction, with the same -1 meaning.
    ''' </summary>
    Friend Sub IncidenciaSiguiente()
        Dim iId As Integer
        Dim o As New Persona

        Try
            iId = o.CompruebaSGCIncidenciaSiguiente(m_frm.IdGC)
            If iId <> -1 Then
                m_frm.IdGC = iId
                Refrescar()
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            o = Nothing
        End Try
    End Sub
#End Region

#Region "Funciones de formateo de las fechas del usuario y las acciones"
    ''' <summary>
    ''' Grid columns 5 and 6 are the action start and end dates. The flag lets
    ''' FormateaFechaFinalAcciones reformat the cell once editing ends.
    ''' </summary>
    Friend Sub EditandoFechaAccion()
        Try
            If m_frm.GridAcciones.CurrentCell.ColIndex = 6 Or m_frm.GridAcciones.CurrentCell.ColIndex = 5 Then
                m_bEditandoFechaAccion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Grid columns 3 and 4 are the user start and end dates, and this flag serves
    ''' FormateaFechaFinalUsuarios.
    ''' </summary>
    Friend Sub EditandoFechaUsuario()
        Try
            If m_frm.GridUsuariosResponsables.CurrentCell.ColIndex = 4 Or m_frm.GridUsuariosResponsables.CurrentCell.ColIndex = 3 Then
                m_bEditandoFechaUsuario = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Friend Sub FormateaFechaFinalAcciones()
        Dim sFecha As String
        Try
            ' Acts only if editing started in a date column. The flag is cleared before
            ' formatting, so a second call for the same edit does nothing.
            If (m_frm.GridAcciones.CurrentCell.ColIndex = 6 Or m_frm.GridAcciones.CurrentCell.ColIndex = 5) And m_bEditandoFechaAccion Then
                sFecha = m_frm.GridAcciones.CurrentCell.Renderer.ControlText()
                m_bEditandoFechaAccion = False
                ' Rebuilds the cell text as dd-MM-yy HH:mm. Day, month and the year's last two
                ' digits come from the typed value, but hour and minute come from the clock. For
                ' example, day 5 and month 3 typed at 14:30 give 05-03-yy 14:30. Text that CDate
                ' cannot parse is left as typed.
                Try
                    'vamos a formatear el valor de la fecha In/Final de acciones
                    m_frm.GridAcciones.CurrentCell.Renderer.ControlText = CDate(sFecha).Day.ToString("00") & "-" & _
                                                                CDate(sFecha).Month.ToString("00") & "-" & _
                                                                CDate(sFecha).Year.ToString.Substring(2) & " " & _
                                                                Now.Hour.ToString("00") & ":" & _
                                                                Now.Minute.ToString("00")
                Catch ex As Exception
                    'dejamos como estaba
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub FormateaFechaFinalUsuarios()
        Dim sFecha As String
        Try
            ' The same formatting, applied to the responsible-user date columns 3 and 4.
            If (m_frm.GridUsuariosResponsables.CurrentCell.ColIndex = 4 Or m_frm.GridUsuariosResponsables.CurrentCell.ColIndex = 3) And m_bEditandoFechaUsuario Then
                sFecha = m_frm.GridUsuariosResponsables.CurrentCell.Renderer.ControlText()
                m_bEditandoFechaUsuario = False
                Try
                    'vamos a formatear el valor de la fecha In/Final de usuarios
                    m_frm.GridUsuariosResponsables.CurrentCell.Renderer.ControlText = CDate(sFecha).Day.ToString("00") & "-" & _
                                                                CDate(sFecha).Month.ToString("00") & "-" & _
                                                                CDate(sFecha).Year.ToString.Substring(2) & " " & _
                                                                Now.Hour.ToString("00") & ":" & _
                                                                Now.Minute.ToString("00")
                Catch ex As Exception
                    'dejamos como estaba
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Funciones de ToolBar"

    ''' <summary>
    ''' Deletion applies only to a saved incidencia (id not -1), after confirmation, and never when
    ''' the state combo shows 3. After deleting, the form is closed and disposed, so m_frm must not
    ''' be used afterwards.
    ''' </summary>
    Friend Sub Eliminar()
        Dim o As New Persona
        Try
            If Not m_frm.IdGC = -1 Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextEliminar") & " " & ResourcesPool.GetString("TextIncidencia") & " " & m_frm.IdGC & " " & ResourcesPool.GetString("TextDeseaContinuar"), _
                                                MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    If Not m_frm.comboEstado.SelectedValue = ID_ESTADO_CERRADA Then
                        o.SGCEliminarIncidencia(m_frm.IdGC)
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSGCIncidenciaBorrada"))
                        m_frm.Refresh()
                        m_frm.Close()
                        m_frm.Dispose()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageIncidenciaCerrada"))
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            o = Nothing
        End Try
    End Sub


#End Region

#Region " Funciones auxiliares "
#Region "GeneralResolucion"

    ''' <summary>
    ''' Defaults for a new incidencia: state 1, resolution 3 and priority 2. The current, opening
    ''' and action user combos are set to IdEntidadUsuario. It must run after LimpiarControles,
    ''' which would otherwise blank these values.
    ''' </summary>
    Private Sub ValoresDefecto()
        Try
            m_frm.comboEstado.SelectedValue = ESTADO_DEFAULT
            m_frm.comboEstadoResolucion.SelectedValue = ESTADO_RESOLUCION_DEFAULT
            m_frm.comboPrioridad.SelectedValue = PRIORIDAD_DEFAULT
            m_frm.comboUsuarioActual.SelectedValue = IdEntidadUsuario
            m_frm.comboUsuarioApertura.SelectedValue = IdEntidadUsuario
            m_frm.comboUsuarioAccion.SelectedValue = IdEntidadUsuario
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Empties the header controls. Both dates are set to now with the closing date unchecked.
    ''' Every combo loses its selection except the opening user, which is set to IdEntidadUsuario.
    ''' All text boxes and the eficaz box are cleared. m_dSetGC and the grids are left untouched.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            ' Formateamos las fechas.
            m_frm.WinDateTimePickerFCierre.Value = Now
            m_frm.WinDateTimePickerFCierre.Checked = False
            m_frm.WinDateTimePickerApertura.Value = Now

            ' Cuadros combo
            m_frm.comboUsuarioApertura.SelectedValue = IdEntidadUsuario
            m_frm.comboUsuarioActual.SelectedValue = Nothing
            m_frm.comboUsuarioCierre.SelectedValue = Nothing
            m_frm.comboUsuarioRevisor.SelectedValue = Nothing
            m_frm.comboPrioridad.SelectedValue = Nothing
            m_frm.comboAmbito.SelectedValue = Nothing
            m_frm.comboEstado.SelectedValue = Nothing
            m_frm.comboEstadoResolucion.SelectedValue = Nothing
            m_frm.comboProcesos.SelectedValue = Nothing

            ' Cuadros de texto
            m_frm.textboxDescripcion.Text = ""
            m_frm.textBoxCausas.Text = ""
            m_frm.textboxSolucion.Text = ""
            m_frm.TextBoxObservaciones.Text = ""
            m_frm.textboxCodExpediente.Text = ""
            m_frm.textboxDocumento.Text = ""
            m_frm.textboxcolegiado.Text = ""
            m_frm.textboxNCRelacionada.Text = ""
            m_frm.CheckBoxEficaz.Checked = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Function ComprobarCamposObligatorios() As Boolean
        ' Comprueba que los campos requeridos estan rellenos
        Try
            ' Starts True and turns False on any missing required value. Required are the opening
            ' and current users, state, process, detection type, priority, scope, resolution, a
            ' checked opening date, and a non-blank description. Closing user, reviewer, closing
            ' date, textboxCodExpediente, textboxcolegiado and the document are not required here;
            ' ComprobarCierre rules the closing fields.
            ComprobarCamposObligatorios = True
            If m_frm.comboUsuarioApertura.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboUsuarioActual.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
            End If
            If m_frm.comboUsuarioRevisor.SelectedValue Is Nothing Then
            End If
            If m_frm.comboEstado.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboProcesos.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboTipoDeteccion.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboPrioridad.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If Not m_frm.WinDateTimePickerApertura.Checked Then ComprobarCamposObligatorios = False
            If m_frm.comboAmbito.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If m_frm.comboEstadoResolucion.SelectedValue Is Nothing Then ComprobarCamposObligatorios = False
            If Not m_frm.WinDateTimePickerFCierre.Checked Then
            End If

            ' Los textobox son una caso aparte, se mira si estan a vacio o no
            If m_frm.textboxDescripcion.Text.Trim = "" Then ComprobarCamposObligatorios = False
            If m_frm.textboxCodExpediente.Text.Trim = "" Then
            End If
            If m_frm.textboxcolegiado.Text.Trim = "" Then
            End If
            If m_frm.textboxDocumento.Text.Trim = "" Then
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' ConfirmChanges followed by moving to cell 0,0 commits a pending grid edit first, so a user
    ''' just typed into the grid is counted. The function keeps its default False when there is no
    ''' dataset, no row or no opening user selected.
    ''' </summary>
    Private Function ComprobarUsuarioAperturaEnGrid() As Boolean
        Dim oRow As DataRow
        Try
            'forzamos el evento "celllostfocus" en el grid usuarios
            m_frm.GridUsuariosResponsables.CurrentCell.ConfirmChanges()
            'eliminamos filas vacias del grid de Usuarios_Responsables
            m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(0, 0)

            If Not m_dSetGC Is Nothing AndAlso m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows.Count > 0 _
                    And Not m_frm.comboUsuarioApertura.SelectedValue Is Nothing Then
                'primero: miramos que el usuario de apertura exista en el grid "Usuarios responsables"
                For Each oRow In m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows
                    ' Column 1 of the data row is id_usuario, compared by value, so a row holding
                    ' 7 matches SelectedValue 7. The loop stops at the first match.
                    If oRow.Item(1) = m_frm.comboUsuarioApertura.SelectedValue Then
                        ComprobarUsuarioAperturaEnGrid = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Private Function ComprobarCierre() As Boolean
        Try
            ' Closed state (3), a checked closing date and a closing user must come together: any
            ' one of them requires the other two. Each later check is guarded by the result so
            ' far, so only the first problem is reported and focused. For example, state 3 with a
            ' date but no closing user fails on the user; having none of the three passes.
            ComprobarCierre = True
            'comprobamos Cierre : la fechaCierre es obligatorio si existe el estado cierre
            If Me.m_frm.comboEstado.SelectedValue = ID_ESTADO_CERRADA Then
                'comprobamos: si estado=cerrado tiene que tener datos de cierre(fecha cierre y usuario cierre)
                If Not m_frm.WinDateTimePickerFCierre.Checked Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoDataCierreUsuarioCierre"))
                    m_frm.WinDateTimePickerFCierre.Focus()
                End If
                If ComprobarCierre AndAlso m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoDataCierreUsuarioCierre"))
                    m_frm.comboUsuarioCierre.Focus()
                End If
            End If

            'comprobamos:si hay usuarioCierre tiene que tener estado cierre y fechacierre
            If ComprobarCierre AndAlso Not m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
                ' A closing user without state 3 is rejected first; only then is the missing date
                ' checked.
                If Not m_frm.comboEstado.SelectedValue = ID_ESTADO_CERRADA Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoDataCierreEstadoCierre"))
                    m_frm.comboEstado.Focus()
                End If
                If ComprobarCierre AndAlso Not m_frm.WinDateTimePickerFCierre.Checked Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoDataCierreEstadoCierre"))
                    m_frm.comboUsuarioCierre.Focus()
                End If
            End If

            'comprobamos:si hay fecha_cierre tiene que tener estado_cierre y usuarioCierre
            If ComprobarCierre AndAlso m_frm.WinDateTimePickerFCierre.Checked Then
                ' A checked closing date requires state 3 and then a closing user.
                If Not m_frm.comboEstado.SelectedValue = ID_ESTADO_CERRADA Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoEstadoCierreUsuarioCierre"))
                    m_frm.comboEstado.Focus()
                End If
                If ComprobarCierre AndAlso m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
                    ComprobarCierre = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCierreIncidenciaIncompletoEstadoCierreUsuarioCierre"))
                    m_frm.comboUsuarioCierre.Focus()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    Private Sub CargaControles()
        Dim odt As DataTable

        Try
            ' Copies the single header row of table 0 into the controls. Each DBNull maps to an
            ' empty control: no combo selection, blank text, an unchecked box, or now for a date.
            ' With no dataset or no header row, nothing changes.
            If Not m_dSetGC Is Nothing AndAlso m_dSetGC.Tables(0).Rows.Count > 0 Then
                odt = m_dSetGC.Tables(0)
                ' Pasamos todos los valores a los controles
                'formatear fechas
                m_bCargandoFechas = True
                m_frm.TextBoxCodigoIncidencia.Text = m_frm.IdGC

                If Not odt.Rows(0)("id_usuario_apertura") Is System.DBNull.Value Then
                    m_frm.comboUsuarioApertura.SelectedValue = odt.Rows(0)("id_usuario_apertura")
                Else
                    m_frm.comboUsuarioApertura.SelectedValue = Nothing
                End If
                If Not odt.Rows(0)("id_usuario_Actual") Is System.DBNull.Value Then
                    m_frm.comboUsuarioActual.SelectedValue = odt.Rows(0)("id_usuario_Actual")
                Else
                    m_frm.comboUsuarioActual.SelectedValue = Nothing
                End If
                If Not odt.Rows(0)("id_usuario_cierre") Is System.DBNull.Value Then
                    m_frm.comboUsuarioCierre.SelectedValue = odt.Rows(0)("id_usuario_cierre")
                Else
                    m_frm.comboUsuarioCierre.SelectedValue = Nothing
                End If
                If Not odt.Rows(0)("id_usuario_revisor") Is System.DBNull.Value Then
                    m_frm.comboUsuarioRevisor.SelectedValue = odt.Rows(0)("id_usuario_revisor")
                Else
                    m_frm.comboUsuarioRevisor.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("id_estado") Is System.DBNull.Value Then
                    m_frm.comboEstado.SelectedValue = odt.Rows(0)("id_estado")
                Else
                    m_frm.comboEstado.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("id_estado_resolucion") Is System.DBNull.Value Then
                    m_frm.comboEstadoResolucion.SelectedValue = odt.Rows(0)("id_estado_resolucion")
                Else
                    m_frm.comboEstadoResolucion.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("id_proceso") Is System.DBNull.Value Then
                    m_frm.comboProcesos.SelectedValue = odt.Rows(0)("id_proceso")
                Else
                    m_frm.comboProcesos.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("id_ambito") Is System.DBNull.Value Then
                    m_frm.comboAmbito.SelectedValue = odt.Rows(0)("id_ambito")
                Else
                    m_frm.comboAmbito.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("Id_Tipo_Deteccion") Is System.DBNull.Value Then
                    m_frm.comboTipoDeteccion.SelectedValue = odt.Rows(0)("id_Tipo_Deteccion")
                Else
                    m_frm.comboTipoDeteccion.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("Id_prioridad") Is System.DBNull.Value Then
                    m_frm.comboPrioridad.SelectedValue = odt.Rows(0)("Id_prioridad")
                Else
                    m_frm.comboPrioridad.SelectedValue = Nothing
                End If

                If Not odt.Rows(0)("Fecha_Inicio") Is System.DBNull.Value Then
                    m_frm.WinDateTimePickerApertura.Value = odt.Rows(0)("Fecha_Inicio")
                    m_frm.WinDateTimePickerApertura.ChangeDisplayMode(1)

                Else
                    m_frm.WinDateTimePickerApertura.Value = Now
                End If

                ' The closing picker is checked only when Fecha_fin has a value. This is how
                ' Aceptar and ComprobarCierre later tell a closed record from an open one.
                If Not odt.Rows(0)("Fecha_fin") Is System.DBNull.Value Then
                    m_frm.WinDateTimePickerFCierre.Value = odt.Rows(0)("Fecha_fin")

                    m_frm.WinDateTimePickerFCierre.Text = odt.Rows(0)("Fecha_fin")
                    m_frm.WinDateTimePickerFCierre.ChangeDisplayMode(1)
                    m_frm.WinDateTimePickerFCierre.Checked = True
                    m_frm.WinDateTimePickerFCierre.Refresh()

                    m_frm.WinDateTimePickerFCierre.Value = odt.Rows(0)("Fecha_fin")
                    m_frm.WinDateTimePickerFCierre.Text = odt.Rows(0)("Fecha_fin")
                    m_frm.WinDateTimePickerFCierre.ChangeDisplayMode(1)
                    m_frm.WinDateTimePickerFCierre.Checked = True
                    m_frm.WinDateTimePickerFCierre.Refresh()
                Else
                    m_frm.WinDateTimePickerFCierre.Value = Now
                    m_frm.WinDateTimePickerFCierre.ChangeDisplayMode(1)
                    m_frm.WinDateTimePickerFCierre.Checked = False
                    m_frm.WinDateTimePickerFCierre.Refresh()
                End If


                If Not odt.Rows(0)("Id_colegiado") Is System.DBNull.Value Then
                    m_frm.textboxcolegiado.Text = odt.Rows(0)("Id_colegiado")
                Else
                    m_frm.textboxcolegiado.Text = ""
                End If

                If Not odt.Rows(0)("Expediente_codigo") Is System.DBNull.Value Then
                    m_frm.textboxCodExpediente.Text = odt.Rows(0)("Expediente_Codigo")
                Else
                    m_frm.textboxCodExpediente.Text = ""
                End If

                If Not odt.Rows(0)("Id_documento") Is System.DBNull.Value Then
                    m_frm.textboxDocumento.Text = odt.Rows(0)("Id_documento")
                Else
                    m_frm.textboxDocumento.Text = ""
                End If

                'eficaz
                If Not odt.Rows(0)("eficaz") Is System.DBNull.Value AndAlso odt.Rows(0)("eficaz") = 1 Then
                    ' The eficaz box is checked only for a stored 1; any other value or DBNull
                    ' leaves it unchecked.
                    m_frm.CheckBoxEficaz.Checked = True
                Else
                    m_frm.CheckBoxEficaz.Checked = False
                End If

                If Not odt.Rows(0)("descripcion") Is System.DBNull.Value Then
                    m_frm.textboxDescripcion.Text = odt.Rows(0)("descripcion")
                Else
                    m_frm.textboxDescripcion.Text = ""
                End If

                If Not odt.Rows(0)("causas") Is System.DBNull.Value Then
                    m_frm.textBoxCausas.Text = odt.Rows(0)("causas")
                Else
                    m_frm.textBoxCausas.Text = ""
                End If

                If Not odt.Rows(0)("observaciones") Is System.DBNull.Value Then
                    m_frm.TextBoxObservaciones.Text = odt.Rows(0)("observaciones")
                Else
                    m_frm.TextBoxObservaciones.Text = ""
                End If

                If Not odt.Rows(0)("Nc_Relacionada") Is System.DBNull.Value Then
                    m_frm.textboxNCRelacionada.Text = odt.Rows(0)("Nc_Relacionada")
                Else
                    m_frm.textboxNCRelacionada.Text = ""
                End If

                If Not odt.Rows(0)("Comunicado_Solucion") Is System.DBNull.Value Then
                    m_frm.textboxSolucion.Text = odt.Rows(0)("Comunicado_Solucion")
                Else
                    m_frm.textboxSolucion.Text = ""
                End If

                ' The grids are rebound after the header so they show the freshly loaded action
                ' and user tables.
                RellenaGridUsuarios()
                RellenaGridAcciones()

                'comprobamos valor IDExpediente:si tiene algun valor activamos la picturebox de expedientes
                If Not m_frm.textboxCodExpediente.Text.Trim = "" Then
                    ' The picture is shown only when there is a code for MenuIraExpediente to
                    ' resolve. ControlesSegunModoEdicion hides it again in edit mode.
                    m_frm.WinPictureExp.Visible = True
                Else
                    m_frm.WinPictureExp.Visible = False
                End If

                odt = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ' Nos deja los controles habilitados para editar o solo lectura
    Private Sub ControlesMenu(ByVal bActivo As Boolean)
        ' Enables or disables new, edit, delete, next, previous, refresh and close together. They
        ' are off while editing and are turned back on by Aceptar and by Cancelar on an existing
        ' record.
        Try
            ' Controles del menu
            m_frm.WinMenuNuevo.Enabled = bActivo
            m_frm.WinMenuEditar.Enabled = bActivo
            m_frm.WinMenuEliminar.Enabled = bActivo
            m_frm.WinMenuSiguiente.Enabled = bActivo
            m_frm.WinMenuAnterior.Enabled = bActivo
            m_frm.WinMenuRefrescar.Enabled = bActivo
            m_frm.WinMenuCerrar.Enabled = bActivo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

#Region "Grid acciones"

    ''' <summary>
    ''' Rebinds the actions grid to the current action table of m_dSetGC and reapplies all styling.
    ''' Layout is suspended while the columns are set up. This is needed after every reload because
    ''' Refrescar replaces the table.
    ''' </summary>
    Private Sub RellenaGridAcciones()
        Dim grid As WinDataGrid

        Try
            'Ajuste del grid
            '--------------
            'Var reduc
            grid = m_frm.GridAcciones

            grid.SuspendLayout()

            grid.EnableAddNew = False
            grid.EnableEdit = True
            grid.EnableRemove = False
            grid.Bind(m_dSetGC.Tables("SGC_Incidencias_Acciones"))


            grid.Properties.DisplayHorzLines = False
            grid.Properties.DisplayVertLines = False
            ' In consult mode (1) the grid takes the same mode as its group; otherwise the header
            ' column is narrowed to 15.
            If Not m_frm.groupboxUsuariosAcciones.DisplayMode = 1 Then
                grid.Model.ColWidths(0) = 15
            Else
                grid.ChangeDisplayMode(1)
            End If

            grid.DefaultRowHeight = 30

            'alineacion a la izquierda del texto de la columna de usuario
            grid.Binder.InternalColumns(3).StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left


            ' Indicamos los tipos de las columnas.
            grid.SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
            grid.SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
            grid.SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)

            'creamos el tipo combo para la columna de usuario
            grid.SetColumnCellType(3, WinDataGrid.CellTypes.ComboBox)
            grid.SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
            grid.SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)

            ' define the datasource and the members to value and display
            grid.Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            ' Binder column 3 (IdUsuario) becomes a combo over SEG_Usuarios that shows names and
            ' returns Id_Entidad as Int32, so the cell keeps the numeric id the table holds.
            grid.Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            grid.Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName

            ' set the type of value the cell will return 
            grid.Binder.InternalColumns(3).StyleInfo.CellValueType = Type.GetType("System.Int32")

            ' la columna de usuario no es clicable
            grid.Binder.InternalColumns(3).StyleInfo.Clickable = False

            'formatear fechas para acciones
            grid.Binder.InternalColumns(4).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA
            ' Binder columns 4 and 5 are the start and end dates.
            grid.Binder.InternalColumns(5).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA

            ' Because grid columns are enum + 1, this hides grid column 1 (the incidencia id) and
            ' grid columns 7 to 8 (MotivoBaja, Duracion). The hidden cells are still read and
            ' written by code: column 1 by the key handlers and column 8 for the duration.
            grid.SetColHidden(ColumnasAcciones.idIncidencia + 1, ColumnasAcciones.idIncidencia + 1, True)
            grid.SetColHidden(ColumnasAcciones.MotivoBaja + 1, ColumnasAcciones.Duracion + 1, True)

            grid.SetColWidth(ColumnasAcciones.idAccion + 1, ColumnasAcciones.idAccion + 1, 20)
            grid.SetColWidth(ColumnasAcciones.IdUsuario + 1, ColumnasAcciones.IdUsuario + 1, 120)
            grid.SetColWidth(ColumnasAcciones.Accion + 1, ColumnasAcciones.Accion + 1, 295)
            ' The range call sets both date columns (grid 5 and 6) to 140. The next line narrows
            ' grid 5 to 130, leaving grid 6 at 140.
            grid.SetColWidth(ColumnasAcciones.FechaInicio + 1, ColumnasAcciones.FechaFin + 1, 140)
            grid.SetColWidth(ColumnasAcciones.FechaInicio + 1, ColumnasAcciones.FechaInicio + 1, 130)

            'cambiamos color de grid datamode
            grid.BackColor = Color.White
            grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

            grid.ResumeLayout()

            grid = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region " Usuarios responsables "

    ''' <summary>
    ''' The same setup for the responsible users grid. Binder column 1 (idUsuario) is the user combo
    ''' and binder columns 2 and 3 are the dates.
    ''' </summary>
    Private Sub RellenaGridUsuarios()
        Dim grid As WinDataGrid
        Try
            'Ajuste del grid
            '--------------
            'Var reduc
            grid = m_frm.GridUsuariosResponsables

            grid.SuspendLayout()

            grid.EnableAddNew = False
            grid.EnableEdit = True
            grid.EnableRemove = False
            grid.Bind(m_dSetGC.Tables("SGC_Incidencias_usuarios"))

            grid.Properties.DisplayHorzLines = False
            grid.Properties.DisplayVertLines = False
            If Not m_frm.groupboxUsuarios.DisplayMode = 1 Then
                grid.Model.ColWidths(0) = 15
            Else
                grid.ChangeDisplayMode(1)
            End If

            ' Indicamos los tipos de las columnas.
            grid.SetColumnCellType(1, WinDataGrid.CellTypes.ComboBox)
            grid.SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)

            grid.SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)

            'alineacion a la izquierda del texto de la columna de usuario
            grid.Binder.InternalColumns(1).StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left


            'creamos el tipo combo para el grid incidencias usuarios

            ' define the datasource and the members to value and display
            grid.Binder.InternalColumns(1).StyleInfo.DataSource = m_dSetTipos.Tables("SEG_Usuarios")
            grid.Binder.InternalColumns(1).StyleInfo.DisplayMember = m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            grid.Binder.InternalColumns(1).StyleInfo.ValueMember = m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            ' set the type of value the cell will return 
            grid.Binder.InternalColumns(1).StyleInfo.CellValueType = Type.GetType("System.Int32")

            'Formateamos fechas
            grid.Binder.InternalColumns(2).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA
            grid.Binder.InternalColumns(3).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA

            ' Hides grid column 1, the incidencia id. The key and double-click handlers still read
            ' it to tell rows added here (-1) from saved ones.
            grid.SetColHidden(ColumnasUsuariosInc.idIncidencia + 1, ColumnasUsuariosInc.idIncidencia + 1, True)

            grid.SetColWidth(ColumnasUsuariosInc.idUsuario + 1, ColumnasUsuariosInc.idUsuario + 1, 120)
            grid.SetColWidth(ColumnasUsuariosInc.FechaInicio + 1, ColumnasUsuariosInc.FechaFin + 1, 120)
            'cambiamos color de grid datamode
            grid.BackColor = Color.White
            grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            grid.ResumeLayout()

            grid = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#End Region

#Region " ControlesParaDisplacement "

    Private Sub ControlesSegunModoEdicion(ByVal bEdicion As Boolean)
        'segun el modo:editamos controles o los ponemos en consulta
        Try
            ' True puts the form in edit mode (0), opens both side editors in add mode and hides
            ' the expediente picture. False puts the form and both grids in consult mode (1) with
            ' white bordered grids. In both cases, grid add and edit follow the flag and the code
            ' box stays disabled.
            If bEdicion Then
                ' El form principal
                m_frm.ChangeDisplayMode(0)
                ' los datagrid
                editarAcciones()
                editarUsuarios()
                m_frm.WinPictureExp.Visible = False
            Else
                ' El form principal
                m_frm.ChangeDisplayMode(1)
                ' Resto de controles
                m_frm.GridAcciones.ChangeDisplayMode(1)
                m_frm.GridUsuariosResponsables.ChangeDisplayMode(1)
                'cambiamos color de grid datamode
                m_frm.GridAcciones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                m_frm.GridAcciones.BackColor = Color.White
                m_frm.GridUsuariosResponsables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                m_frm.GridUsuariosResponsables.BackColor = Color.White
            End If

            'bloqueo de las funciones de los grid
            m_frm.GridAcciones.EnableAddNew = bEdicion
            m_frm.GridAcciones.EnableEdit = bEdicion
            m_frm.GridUsuariosResponsables.EnableAddNew = bEdicion
            m_frm.GridUsuariosResponsables.EnableEdit = bEdicion

            ' Los combos, textboxs...
            m_frm.TextBoxCodigoIncidencia.Enabled = False
            m_frm.comboUsuarioActual.ChangeDisplayMode(1)
            m_frm.comboUsuarioApertura.ChangeDisplayMode(1)


            ' Dentro de los grids no se ha de tocar
            m_frm.textboxAccion.Visible = bEdicion
            m_frm.comboUsuarioAccion.Visible = bEdicion
            m_frm.picturefechainicial.Visible = bEdicion
            m_frm.pictureFechaFinal.Visible = bEdicion
            m_frm.dtPickerFechaInicial.Visible = bEdicion
            m_frm.dtPickerFechaFinal.Visible = bEdicion
            If m_frm.dtPickerFechaFinal.Checked Then
                ' The duration spinners and labels show only while editing and only when the
                ' action end date is checked, because a duration needs both dates.
                m_frm.labelminutos.Visible = bEdicion
                m_frm.LabelSegundos.Visible = bEdicion
                m_frm.NUpDownduracion.Visible = bEdicion
                m_frm.NUpDownduracionSeg.Visible = bEdicion
            Else
                m_frm.labelminutos.Visible = False
                m_frm.LabelSegundos.Visible = False
                m_frm.NUpDownduracion.Visible = False
                m_frm.NUpDownduracionSeg.Visible = False
            End If

            m_frm.buttonAccionToGrid.Visible = bEdicion
            m_frm.textboxIdAccion.Visible = bEdicion

            m_frm.dtPickerFechaInicialUsu.Visible = bEdicion
            m_frm.dtPickerFechaFinalUsu.Visible = bEdicion
            m_frm.picturefechainicialusu.Visible = bEdicion
            m_frm.pictureFechaFinalusu.Visible = bEdicion
            m_frm.comboUsuario.Visible = bEdicion

            m_frm.WinRoundPanel1.Enabled = bEdicion

            m_frm.WinMenueditarAcciones.Text = ResourcesPool.GetString("TexteditarAccionesGC")
            m_frm.WinMenuEditarUsuarios.Text = ResourcesPool.GetString("TexteditarusuariosGC")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#Region "Acciones"

    Private Sub VisibilidadControlesEdicionAccion(ByVal bEdicion As Boolean)
        Try

            ' Shows or hides the action editor controls. The id box is always disabled because its
            ' value comes from editarAcciones or from the grid row.
            m_frm.textboxAccion.Visible = bEdicion
            m_frm.comboUsuarioAccion.Visible = bEdicion
            m_frm.picturefechainicial.Visible = bEdicion
            m_frm.pictureFechaFinal.Visible = bEdicion
            m_frm.dtPickerFechaInicial.Visible = bEdicion
            m_frm.dtPickerFechaFinal.Visible = bEdicion

            If m_frm.dtPickerFechaFinal.Checked = True Then
                m_frm.labelminutos.Visible = bEdicion
                m_frm.LabelSegundos.Visible = bEdicion
                m_frm.NUpDownduracion.Visible = bEdicion
                m_frm.NUpDownduracionSeg.Visible = bEdicion
            Else
                m_frm.labelminutos.Visible = False
                m_frm.LabelSegundos.Visible = False
                m_frm.NUpDownduracion.Visible = False
                m_frm.NUpDownduracionSeg.Visible = False
            End If
            m_frm.buttonAccionToGrid.Visible = bEdicion
            m_frm.textboxIdAccion.Visible = bEdicion
            m_frm.textboxIdAccion.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region
#Region "Usuarios"

    Private Sub VisibilidadControlesEdicionUsuarios(ByVal bEdicion As Boolean)
        Try
            If bEdicion Then
                ' Both branches leave the current-user combo in display mode 1; only the
                ' visibility of the editor controls follows the flag.
                m_frm.comboUsuarioActual.ChangeDisplayMode(1)
            Else
                m_frm.comboUsuarioActual.ChangeDisplayMode(1)
            End If

            m_frm.comboUsuario.Visible = bEdicion
            m_frm.dtPickerFechaInicialUsu.Visible = bEdicion
            m_frm.dtPickerFechaFinalUsu.Visible = bEdicion

            m_frm.picturefechainicialusu.Visible = bEdicion
            m_frm.pictureFechaFinalusu.Visible = bEdicion

            m_frm.buttonUsuarioToGrid.Visible = bEdicion
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#End Region

#Region "Limpiar datos usuarios + acciones"

    Private Sub ControlesEdicionAccionLimpiar()
        Try
            ' Blank action editor: empty text, IdEntidadUsuario, start now, no end date and zero
            ' duration.
            m_frm.textboxAccion.Text = ""
            m_frm.comboUsuarioAccion.SelectedValue = IdEntidadUsuario
            m_frm.dtPickerFechaInicial.Value = Now
            m_frm.dtPickerFechaFinal.Checked = False
            m_frm.NUpDownduracion.Value = 0
            m_frm.NUpDownduracionSeg.Value = 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub ControlesEdicionUsuariosLimpiar()
        Try
            ' Blank user editor: IdEntidadUsuario, start now and no end date.
            m_frm.comboUsuario.SelectedValue = IdEntidadUsuario
            m_frm.dtPickerFechaInicialUsu.Value = Now
            m_frm.dtPickerFechaFinalUsu.Checked = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Refrescar usuario apertura"
    Friend Sub UsuarioAperturaDesdeComboAlGrid()
        Dim oRow As DataRow

        Try
            'en una incidencia nueva, si cambian el combo del usuario de apertura
            'aparece el nuevo valor en el grid
            If m_bFormLoad AndAlso m_frm.IdGC = -1 AndAlso (Not m_dSetGC Is Nothing AndAlso m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows.Count > 0 _
                And Not m_frm.comboUsuarioApertura.SelectedValue Is Nothing) Then

                'pasamos el usuario de apertura del combo de cabecera
                'al grid
                m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows(0).Item(1) = m_frm.comboUsuarioApertura.SelectedValue
                ' Only after Load, for a new incidencia with rows and an opening user chosen. Data
                ' row 0, which Nuevo seeded, takes the opening user from the combo in column 1,
                ' and the grid is rebound so the change shows.
                RellenaGridUsuarios()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Comprobaciones de usuario actual"
    'esta funcion comprueba si hay cero o un usuario actual en usuarios_responsables
    'si solo hay un usuario ponemos el combo del usuario actual
    Friend Sub CompruebaUsuarioActual()
        ' Sets the current-user combo from the grid when exactly one responsible user has no end
        ' date.
        Dim oRow As DataRow
        Dim iContador As Integer
        Try
            Try
                Dim iFilaUsuario As Integer
                iFilaUsuario = m_frm.GridUsuariosResponsables.CurrentCell.RowIndex
                ' Runs only after Load and when a data row is current, since row 0 is the header.
                ' Committing the edit and moving away and back flushes the typed value into
                ' m_dSetGC before the rows are counted.
                If m_bFormLoad And iFilaUsuario > 0 Then
                    m_frm.GridUsuariosResponsables.CurrentCell.ConfirmChanges()
                    m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(0, 0)
                    m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(iFilaUsuario, m_frm.GridUsuariosResponsables.CurrentCell.ColIndex)

                    If Not m_dSetGC Is Nothing AndAlso m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows.Count > 0 _
                    And Not m_frm.comboUsuarioActual.SelectedValue Is Nothing Then

                        'contamos el numero de usuarios_actuales en el grid
                        For Each oRow In m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows
                            ' Rows whose FechaFin (column 3) is DBNull are open. For example, rows
                            ' with an end date, no end date and an end date give a count of 1.
                            If oRow.Item(3) Is System.DBNull.Value Then
                                iContador = iContador + 1
                            End If
                        Next
                    End If

                    ' With exactly one open row, that row's user becomes the current user. With 0,
                    ' or 2 or more, open rows the combo is left unchanged. Any exception in this
                    ' block is swallowed, so UsuarioToGrid is not interrupted by it.
                    If iContador = 1 Then
                        If Not m_dSetGC Is Nothing AndAlso m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows.Count > 0 _
                        And Not m_frm.comboUsuarioActual.SelectedValue Is Nothing Then

                            'buscamos el usuario actual en el grid
                            For Each oRow In m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows
                                If oRow.Item(3) Is System.DBNull.Value And Not oRow.Item(1) Is System.DBNull.Value Then
                                    m_frm.comboUsuarioActual.SelectedValue = oRow.Item(1)
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                End If
            Catch ex As Exception
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

#Region "Eventos de los grid"

    Friend Sub GridUsuariosResponsables_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            'eliminar no vacio del grid todas las columnas excepto la fecha final del usuario
            If m_bFormLoad AndAlso sender.CurrentCell.RowIndex > 0 AndAlso e.KeyChar = Chr(27) Then
                ' Esc on a data row deletes it only when the hidden incidencia id cell (grid
                ' column 1) is negative, that is, a row added here with -1. Saved ids get an error
                ' message. The table row index is the grid row minus 1, so grid row 3 deletes
                ' table row 2.
                If sender.Item(sender.CurrentCell.RowIndex, 1).text <> "" Then
                    If Not sender.Item(sender.CurrentCell.RowIndex, 1).Cellvalue >= 0 Then
                        Me.m_dSetGC.Tables("SGC_Incidencias_Usuarios").Rows(sender.CurrentCell.RowIndex - 1).Delete()
                        sender.CurrentCell.ConfirmChanges()
                        VisibilidadControlesEdicionUsuarios(False)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageEliminarRegistroExistenteNoPermitido"))
                    End If
                End If

            ElseIf m_bFormLoad AndAlso sender.CurrentCell.RowIndex > 0 And e.KeyChar = Chr(13) _
            And sender.CurrentCell.colindex = 4 Then
                'pulsar intro en cualquier celda del grid saca el editor de algunas celdas
                sender.CurrentCell.ConfirmChanges()
                ' Enter in the end-date column (4) commits the cell and moves to the next row's
                ' user column (2).
                sender.CurrentCell.moveto(sender.CurrentCell.RowIndex + 1, 2)

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridAcciones_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            'eliminar no vacio del grid todas las columnas excepto el motivo de baja de la accion
            If m_bFormLoad AndAlso sender.CurrentCell.RowIndex > 0 And e.KeyChar = Chr(27) Then
                ' The same rules for actions: Esc removes only rows with a negative incidencia id,
                ' deleting table row grid row - 1.
                If sender.Item(sender.CurrentCell.RowIndex, 1).text <> "" Then
                    If Not sender.Item(sender.CurrentCell.RowIndex, 1).CellValue >= 0 Then
                        Me.m_dSetGC.Tables("SGC_Incidencias_Acciones").Rows(sender.CurrentCell.RowIndex - 1).Delete()
                        sender.CurrentCell.ConfirmChanges()
                        VisibilidadControlesEdicionAccion(False)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageEliminarRegistroExistenteNoPermitido"))
                    End If
                End If
            ElseIf m_bFormLoad AndAlso sender.CurrentCell.RowIndex > 0 And e.KeyChar = Chr(13) _
            And sender.CurrentCell.colindex = 6 Then
                ' Enter in the end-date column (6) commits the cell and moves to the next row's
                ' action text column (3).
                sender.CurrentCell.ConfirmChanges()
                sender.CurrentCell.moveto(sender.CurrentCell.RowIndex + 1, 3)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region


#Region "FechasAcciones"

    Friend Sub dtPickerFechas_ValueChanged()
        Dim dSegundos As Double
        Try

            'ocultar los controles de minuto segundo mientras la fecha final sea "sin fecha"
            If m_frm.dtPickerFechaFinal.Checked Then
                ' The spinners show only while the end date is checked.
                m_frm.labelminutos.Visible = True
                m_frm.LabelSegundos.Visible = True
                m_frm.NUpDownduracion.Visible = True
                m_frm.NUpDownduracionSeg.Visible = True
            Else
                m_frm.labelminutos.Visible = False
                m_frm.LabelSegundos.Visible = False
                m_frm.NUpDownduracion.Visible = False
                m_frm.NUpDownduracionSeg.Visible = False
            End If

            'formamos la duracion en minutos+segundos
            If m_frm.dtPickerFechaFinal.Checked Then

                ' Ticks are 100 ns units, so dividing the span by 10,000,000 and rounding gives
                ' whole seconds. A span of 125 s becomes 2 minutes and 5 seconds, and a zero or
                ' negative span gives 0 and 0. Exceptions here are swallowed without logging.
                dSegundos = m_frm.dtPickerFechaFinal.Value.Ticks() - m_frm.dtPickerFechaInicial.Value.Ticks()
                dSegundos = Generic.ServiceComponents.Utilities.Round(dSegundos / (10000000), 0)

                If dSegundos > 0 Then
                    m_frm.NUpDownduracion.Value = dSegundos \ 60
                    m_frm.NUpDownduracionSeg.Value = ((dSegundos) Mod 60)
                Else
                    m_frm.NUpDownduracion.Value = 0
                    m_frm.NUpDownduracionSeg.Value = 0
                End If
            End If
        Catch ex As LogSavedException
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Friend Sub NUpDownXPegPorPag_ValueChanged()
        Try
            ' Moves the end date to the start plus the minute spinner, so start 10:00 with 15
            ' minutes gives 10:15. Only the minute spinner is used. The first call after
            ' CargaControles only clears m_bCargandoFechas.
            If Not m_bCargandoFechas Then
                m_frm.dtPickerFechaFinal.Value = m_frm.dtPickerFechaInicial.Value.AddMinutes(m_frm.NUpDownduracion.Value)
            Else
                m_bCargandoFechas = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub FechaFinalNow()
        Try
            m_frm.dtPickerFechaFinal.Value = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub FechaInicialNow()
        Try
            m_frm.dtPickerFechaInicial.Value = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Acciones"

    Friend Sub AccionToGrid()
        Dim oRow As DataRow
        Dim iDuracion As Integer
        Dim dFechaFin As Double

        Try
            ' An action needs text; without it a message is shown and focus returns to the text
            ' box.
            If Not m_frm.textboxAccion.Text.Trim = "" Then

                ' Pasamos los datos al grid
                iDuracion = -1

                If m_frm.dtPickerFechaFinal.Checked Then
                    ' The duration is in seconds and stays -1, stored as DBNull, when there is no
                    ' end date. With both spinners empty or 0, it is the end minus start span, so
                    ' dates 90 s apart give 90. Otherwise it is minutes*60 + seconds, so 2 and 5
                    ' give 125.
                    If (m_frm.NUpDownduracion.Text = "" Or m_frm.NUpDownduracion.Value = 0) _
                        And (m_frm.NUpDownduracionSeg.Text = "" Or m_frm.NUpDownduracionSeg.Value = 0) Then
                        'formamos la duracion en minutos+segundos

                        dFechaFin = m_frm.dtPickerFechaFinal.Value.Ticks() - m_frm.dtPickerFechaInicial.Value.Ticks()
                        iDuracion = Generic.ServiceComponents.Utilities.Round(dFechaFin / (10000000), 0)
                    Else
                        iDuracion = m_frm.NUpDownduracion.Value * 60 + m_frm.NUpDownduracionSeg.Value
                    End If
                End If
                If m_iIdAccion = 0 Then
                    ' Pasamos los datos al grid
                    oRow = m_dSetGC.Tables("SGC_Incidencias_Acciones").NewRow
                    ' New rows carry incidencia id -1, which lets the Esc handler delete them
                    ' until they are saved. The action id is the one proposed in textboxIdAccion,
                    ' or 1 when the grid is empty.
                    oRow("Id_incidencia") = -1
                    If m_frm.GridAcciones.Binder.RecordCount > 0 Then
                        oRow("Id_accion") = m_frm.textboxIdAccion.Text

                    Else
                        oRow("Id_accion") = 1
                    End If
                    oRow("accion") = m_frm.textboxAccion.Text
                    oRow("fecha_inicio") = m_frm.dtPickerFechaInicial.Value
                    If Not m_frm.comboUsuarioAccion.SelectedValue Then
                        oRow("id_usuario_responsable") = m_frm.comboUsuarioAccion.SelectedValue
                    Else
                        oRow("id_usuario_responsable") = IdEntidadUsuario
                    End If
                    If m_frm.dtPickerFechaFinal.Checked Then
                        oRow("fecha_fin") = m_frm.dtPickerFechaFinal.Value
                    Else
                        oRow("fecha_fin") = System.DBNull.Value
                    End If
                    If iDuracion = -1 Then
                        oRow("duracion") = System.DBNull.Value
                    Else
                        oRow("duracion") = iDuracion
                    End If
                    m_dSetGC.Tables("SGC_Incidencias_Acciones").Rows.Add(oRow)
                    ' The new row is the last grid row, at index RecordCount because row 0 is the
                    ' header, and the grid moves there on the action column.
                    If m_frm.GridAcciones.Binder.RecordCount > 0 Then
                        m_frm.GridAcciones.CurrentCell.MoveTo(m_frm.GridAcciones.Binder.RecordCount, 3)
                        m_frm.GridAcciones.Focus()
                    End If
                    ' Keeps the new row's id in m_iIdAccion. The editor is hidden next, and a
                    ' double-click or editarAcciones resets the id before the next entry.
                    m_iIdAccion = oRow("Id_accion")
                Else
                    ' Actualizamos el dataset (ya se hace automaticamente)
                    ' Pasamos los datos al grid
                    m_frm.GridAcciones(m_iFilaAccion, 3).Text = m_frm.textboxAccion.Text
                    ' Edit mode writes straight into grid row m_iFilaAccion by grid column: 3
                    ' text, 4 user, 5 start, 6 end, 8 duration. The bound table receives the
                    ' values through the grid, and ConfirmChanges commits the current cell.
                    m_frm.GridAcciones(m_iFilaAccion, 5).CellValue = m_frm.dtPickerFechaInicial.Value

                    If Not m_frm.comboUsuarioAccion.SelectedValue Then
                        m_frm.GridAcciones(m_iFilaAccion, 4).CellValue = m_frm.comboUsuarioAccion.SelectedValue
                    Else
                        m_frm.GridAcciones(m_iFilaAccion, 4).CellValue = IdEntidadUsuario
                    End If
                    If m_frm.dtPickerFechaFinal.Checked Then
                        m_frm.GridAcciones(m_iFilaAccion, 6).CellValue = m_frm.dtPickerFechaFinal.Value
                    Else
                        m_frm.GridAcciones(m_iFilaAccion, 6).Text = ""
                    End If
                    If iDuracion = -1 Then
                        m_frm.GridAcciones(m_iFilaAccion, 8).CellValue = System.DBNull.Value
                    Else
                        m_frm.GridAcciones(m_iFilaAccion, 8).CellValue = iDuracion.ToString
                    End If
                    m_frm.GridAcciones.CurrentCell.ConfirmChanges()
                    m_frm.GridAcciones.CurrentCell.MoveTo(m_frm.GridAcciones.CurrentCell.RowIndex, 3)
                    m_frm.GridAcciones.Focus()
                End If
                VisibilidadControlesEdicionAccion(False)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
                m_frm.textboxAccion.Focus()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

#Region "Usuarios"

    Friend Sub UsuarioToGrid()
        Dim oRow As DataRow
        Try
            ' Needs a user in the editor combo; otherwise a message is shown and nothing changes.
            If Not Me.m_frm.comboUsuario.SelectedValue Is Nothing Then
                'llenamos el grid con los datos
                If m_bUsuarioNuevo Then
                    ' In add mode a row is appended with incidencia id -1 (deletable with Esc) and
                    ' a DBNull end when the end date is unchecked.
                    oRow = m_dSetGC.Tables("SGC_Incidencias_usuarios").NewRow
                    oRow("Id_incidencia") = -1
                    oRow("fecha_inicio") = m_frm.dtPickerFechaInicialUsu.Value
                    If Not m_frm.comboUsuarioActual.SelectedValue Then
                        oRow("id_usuario") = m_frm.comboUsuario.SelectedValue
                    Else
                        oRow("id_usuario") = IdEntidadUsuario
                    End If
                    If m_frm.dtPickerFechaFinalUsu.Checked Then
                        oRow("fecha_fin") = m_frm.dtPickerFechaFinalUsu.Value
                    Else
                        oRow("fecha_fin") = System.DBNull.Value
                    End If
                    m_dSetGC.Tables("SGC_Incidencias_usuarios").Rows.Add(oRow)
                    If m_frm.GridUsuariosResponsables.Binder.RecordCount > 0 Then
                        ' The appended row is the last grid row, at index RecordCount, and the
                        ' grid moves to its user column.
                        m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(m_frm.GridUsuariosResponsables.Binder.RecordCount, 2)
                        m_frm.GridUsuariosResponsables.Focus()
                    End If
                Else
                    ' Edit mode writes grid row m_iFilaUsuario by grid column: 2 user, 3 start, 4
                    ' end.
                    m_frm.GridUsuariosResponsables(m_iFilaUsuario, 3).CellValue = m_frm.dtPickerFechaInicialUsu.Value
                    If Not m_frm.comboUsuario.SelectedValue Then
                        m_frm.GridUsuariosResponsables(m_iFilaUsuario, 2).CellValue = m_frm.comboUsuario.SelectedValue
                    Else
                        m_frm.GridUsuariosResponsables(m_iFilaUsuario, 2).CellValue = IdEntidadUsuario
                    End If
                    If m_frm.dtPickerFechaFinalUsu.Checked Then
                        m_frm.GridUsuariosResponsables(m_iFilaUsuario, 4).CellValue = m_frm.dtPickerFechaFinalUsu.Value
                    Else
                        m_frm.GridUsuariosResponsables(m_iFilaUsuario, 4).Text = ""
                    End If
                    m_frm.GridUsuariosResponsables.CurrentCell.ConfirmChanges()
                    m_frm.GridUsuariosResponsables.CurrentCell.MoveTo(m_frm.GridUsuariosResponsables.CurrentCell.RowIndex, 2)
                    m_frm.GridUsuariosResponsables.Focus()
                End If

                ' The editor is hidden, and CompruebaUsuarioActual may then move the current-user
                ' combo to the single open responsible user.
                VisibilidadControlesEdicionUsuarios(False)
                'Esta funcion pone el campo "usuario actual" del combo de la pestaña1 segun los datos del grid "usuarios_responsables"
                CompruebaUsuarioActual()

            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Eventos Doubleclick grid"

    Friend Sub GridAcciones_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim g As WinDataGrid

        Try

            ' Acts only while the group is in edit mode (0). The header row, or a row with an
            ' empty id cell (grid column 2), puts the editor in add mode. Otherwise the row loads
            ' into the editor and m_iIdAccion takes its id, so AccionToGrid overwrites that row
            ' through m_iFilaAccion.
            If m_frm.groupboxUsuariosAcciones.DisplayMode = 0 Then
                g = m_frm.GridAcciones
                m_iFilaAccion = g.CurrentCell.RowIndex
                If g.CurrentCell.RowIndex <= 0 Or g.Item(g.CurrentCell.RowIndex, 2).Text = "" Then
                    m_iIdAccion = 0
                    ControlesEdicionAccionLimpiar()
                    m_frm.buttonAccionToGrid.Text = ResourcesPool.GetString("TextAniadir")
                Else
                    m_iIdAccion = g.Item(g.CurrentCell.RowIndex, 2).Text
                    m_frm.textboxIdAccion.Text = g.Item(g.CurrentCell.RowIndex, 2).Text
                    m_frm.textboxAccion.Text = g.Item(g.CurrentCell.RowIndex, 3).Text

                    If Not g.Item(g.CurrentCell.RowIndex, 4).Text = "" Then
                        m_frm.comboUsuarioAccion.SelectedValue = g.Item(g.CurrentCell.RowIndex, 4).CellValue
                    Else
                        m_frm.comboUsuarioAccion.SelectedValue = IdEntidadUsuario
                    End If
                    If Not g.Item(g.CurrentCell.RowIndex, 5).Text = "" Then
                        m_frm.dtPickerFechaInicial.Value = g.Item(g.CurrentCell.RowIndex, 5).Text
                    Else
                        m_frm.dtPickerFechaInicial.Value = Now
                    End If
                    If Not g.Item(g.CurrentCell.RowIndex, 6).Text = "" Then
                        m_frm.dtPickerFechaFinal.Value = g.Item(g.CurrentCell.RowIndex, 6).Text
                        m_frm.dtPickerFechaFinal.Checked = True
                    Else
                        m_frm.dtPickerFechaFinal.Checked = False
                    End If
                    Try
                        ' The duration cell holds seconds and is split for the spinners, so 125
                        ' gives 2 and 5. A value that cannot be read leaves the spinners
                        ' unchanged.
                        If Not g.Item(g.CurrentCell.RowIndex, 8).Text = "" Then
                            m_frm.NUpDownduracion.Value = g.Item(g.CurrentCell.RowIndex, 8).CellValue \ 60
                            m_frm.NUpDownduracionSeg.Value = g.Item(g.CurrentCell.RowIndex, 8).CellValue Mod 60
                        End If
                    Catch ex As Exception
                    End Try

                    m_frm.buttonAccionToGrid.Text = ResourcesPool.GetString("TextModificar")
                End If
                VisibilidadControlesEdicionAccion(True)
                g = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridUsuarios_DoubleClick()
        Dim g As WinDataGrid

        Try

            ' The same for users, except that a row counts as existing when its hidden incidencia
            ' id cell (column 1) has text. m_bUsuarioNuevo False then makes UsuarioToGrid update
            ' row m_iFilaUsuario.
            If m_frm.groupboxUsuarios.DisplayMode = 0 Then
                g = m_frm.GridUsuariosResponsables
                m_iFilaUsuario = g.CurrentCell.RowIndex
                If g.CurrentCell.RowIndex <= 0 Or g.Item(g.CurrentCell.RowIndex, 1).Text = "" Then
                    m_iFilaUsuario = 0
                    m_bUsuarioNuevo = True
                    ControlesEdicionUsuariosLimpiar()
                    m_frm.buttonUsuarioToGrid.Text = ResourcesPool.GetString("TextAniadir")
                Else
                    If Not g.Item(g.CurrentCell.RowIndex, 2).Text = "" Then
                        m_frm.comboUsuario.SelectedValue = g.Item(g.CurrentCell.RowIndex, 2).CellValue
                    Else
                        m_frm.comboUsuario.SelectedValue = IdEntidadUsuario
                    End If
                    If Not g.Item(g.CurrentCell.RowIndex, 3).Text = "" Then
                        m_frm.dtPickerFechaInicialUsu.Value = g.Item(g.CurrentCell.RowIndex, 3).Text
                    Else
                        m_frm.dtPickerFechaInicialUsu.Value = Now
                    End If
                    If Not g.Item(g.CurrentCell.RowIndex, 4).Text = "" Then
                        m_frm.dtPickerFechaFinalUsu.Value = g.Item(g.CurrentCell.RowIndex, 4).Text
                        m_frm.dtPickerFechaFinalUsu.Checked = True
                    Else
                        m_frm.dtPickerFechaFinalUsu.Checked = False
                    End If
                    m_bUsuarioNuevo = False
                    m_frm.buttonUsuarioToGrid.Text = ResourcesPool.GetString("TextModificar")
                End If
                VisibilidadControlesEdicionUsuarios(True)
                g = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "NuevaAccion"

    ' Devuelve el ID de acción de la última acción que aparece en la "pantallita"
    Private Function DameIdUltimaAccionEnPantalla() As Byte
        Try
            ' The last grid row is RecordCount because row 0 is the header, and its column 2 is
            ' the action id. An empty grid returns 0. The result is a Byte, so an id above 255
            ' fails conversion and surfaces as a logged LogSavedException.
            If m_frm.GridAcciones.Binder.RecordCount > 0 Then _
                Return m_frm.GridAcciones.Item(m_frm.GridAcciones.Binder.RecordCount, 2).CellValue
            Return 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

#End Region

End Class
