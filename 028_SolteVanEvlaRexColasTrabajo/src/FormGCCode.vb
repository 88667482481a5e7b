' Drives the incident list form: it fills the filter combos from lookup tables fetched once, turns
' the filter controls into query arguments, binds the resulting incident table to the main grid,
' and shows the actions and users of one incident in two side grids. Load must run first, because
' it builds m_dSetTipos and m_dSetEficaz, which every combo and every lookup column of the three
' grids reads afterwards. Refrescar is the central path: it collects the filters (-1 meaning no
' filter, Nothing meaning no date), lets GetSGCIncidencias replace m_dSet, then reconfigures all
' three grids. A single click on a row reloads only the two side grids, while a double-click or
' IrAIncidencia raises FormShow with an edit form for the host to display. Most methods log
' unexpected exceptions remotely and rethrow them as LogSavedException, letting one that is
' already of that type pass through unchanged.
Imports Generic.Log
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Resources
Imports Gui
Imports Gui.Forms

''' <summary>
''' Has no controls of its own: it works on the FormGC passed to the constructor and keeps the
''' DataSets that the form's combos and grids are bound to, so replacing one of these fields only
''' takes effect on screen once the matching combo or grid is bound again.
''' </summary>
Public Class FormGCCode

#Region "Attributes"
    '-----------------------------------------------------------------------------------
    ' Form
    Private m_frm As FormGC

    'Variable para almacenar los elementos de la consulta lanzada por el formulario
    Private m_dSet As DataSet

    'Variable para almacenar los elementos necesarios para cubrir los combos del formulario
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Built in memory by CargarTipos with two rows, Id 0 and Id 1, labelled by the resource
    ''' strings TextNo and TextSi; comboEficaz and the Eficaz column of the main grid both use it as
    ''' their lookup.
    ''' </summary>
    Private m_dSetEficaz As DataSet
    ''' <summary>
    ''' Actions of one incident, bound to GridAcciones: after a refresh they belong to the first row
    ''' of m_dSet, after a click to the clicked row.
    ''' </summary>
    Private m_dSetAcciones As DataSet
    ''' <summary>
    ''' Users of one incident, bound to GridUsuarios, replaced at the same moments as m_dSetAcciones
    ''' so both side grids always refer to the same incident.
    ''' </summary>
    Private m_dSetUsuarios As DataSet

    'Variable para controlar si has de lanzar el evento de cambio en las casillas o no
    Private m_bLanzarEvento As Boolean

    'Formatos para las celdas de tipo fecha
    Private Const FORMATO_GRID_CELDA_FECHA As String = "dd-MM-yy HH:mm"

    'Estado por defecto
    Private Const ESTADO_DEFAULT As Byte = 1

    'Estado de resolucion por defecto
    Private Const ESTADO_RESOLUCION_DEFAULT As Byte = 3

#End Region


#Region "Public events"
    ''' <summary>
    ''' Hands a newly built FormGCEdicion to whoever handles this event, which is what actually
    ''' displays it; every raise in this class passes True for bTieneHijos.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Methods"

#Region "Code"


    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    Public Sub New(ByRef frmForm As FormGC)

        Try
            ' Only stores the form reference; no data is fetched and no control is touched until
            ' Load is called.
            m_frm = frmForm

        Catch ocleException As Generic.Log.LogSavedException
            ' A LogSavedException comes from a call that has already gone through the logging
            ' branch below, so it is rethrown as is instead of being logged and wrapped a second
            ' time.
            Throw ocleException

        Catch ex As Exception
            ' Any other exception is sent to the remote log first and then replaced by a
            ' LogSavedException built without arguments, so the original exception object does not
            ' travel to the caller.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Método que carga los datos del formulario
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Load()

        Dim m_oUsuarios As New ComponentesDeServidor.Seguridad.Usuarios

        ' Order matters in this block: m_dSetTipos must exist before CargarTipos and
        ' CargarEntidades add their tables to it, and those tables must be in place before any
        ' CargarCombo call binds a combo to them or Refrescar configures the grid lookups.
        Try
            'Se instancia la clase donde se almacenan los elementos necesarios para cubrir los combos
            m_dSetTipos = New DataSet

            'Se cargan los elementos
            CargarTipos()
            ' Adds the user table that CargarComboEntidades binds to the four user combos on the
            ' next line.
            CargarEntidades()
            CargarComboEntidades()

            ' The entry date filter starts on the last seven days: the lower picker is checked and
            ' set to now minus 7 days, the upper one set to now. Refrescar only sends the date
            ' part of each through ToShortDateString, so the time of day set here does not reach
            ' the query.
            m_frm.WinDateTimePickerFechaEntradaI.Checked = True
            m_frm.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-7)
            m_frm.WinDateTimePickerFechaEntradaII.Value = Now

            'Combo con los tipos de estados
            CargarComboEstados()

            'Combo con los tipos de estados de resolucion
            CargarComboEstadosResolucion()

            'Combo con los tipos de estados de deteccion
            CargarComboEstadosDeteccion()

            'Combo con los tipos de prioridades
            CargarComboPrioridades()

            'Combo con los tipos de estados de Ambitos
            CargarComboAmbitos()

            'Combo con los tipos de estados de Procesos
            CargarComboProcesos()

            'Combo Eficacia
            CargarComboEficaz()

            'Indicamos en que modo lo cargaremos al principio
            m_frm.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)

            ' Preselects the logged-in user's entity as the current-user filter. If the form
            ' routes this combo's change to comboUsuarioActual_SelectedValueChanged, that method
            ' does nothing here because m_bformload is still False, so the grid is filled once, by
            ' the Refrescar call below.
            m_frm.comboUsuarioActual.SelectedValue = EstadoDeUsuario.IdEntidadUsuario


            'Refrescamos el Grid
            Refrescar()

            ' From this point on a change of comboUsuarioActual refreshes the grid; no code in
            ' this class sets the flag back to False.
            m_bformload = True

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' False until Load has finished; keeps the user combo's change handler from refreshing while
    ''' Load is still binding and preselecting the combos and before the lookup tables are ready.
    ''' </summary>
    Private m_bformload As Boolean
    ''' <summary>
    ''' Refreshes the whole grid when the current-user filter changes, but only after Load has
    ''' completed.
    ''' </summary>
    Friend Sub comboUsuarioActual_SelectedValueChanged()
        Try
            If m_bformload = True Then
                'Refrescamos el Grid
                Refrescar()
            End If

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Rewritten on each Refrescar run: True when the connected user holds the VisionGlobal
    ''' permission, False otherwise.
    ''' </summary>
    Private m_bAdministrador As Boolean
    ''' <summary>
    ''' Cargar TODOS los elementos
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Refrescar()
        ' Overload for calls that have no event to forward: it passes sender and e without
        ' assigning them, so both are Nothing, which does no harm because the two-argument
        ' overload never reads them.
        Dim p As EventArgs
        Dim o As Object
        Try
            Refrescar(o, p)

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the view from the current filters: each control becomes an argument,
    ''' GetSGCIncidencias replaces m_dSet, the main grid is rebound and counted, and the side grids
    ''' are loaded for the first incident. The wait cursor is set first and put back in Finally, so
    ''' it is restored even when a step throws.
    ''' </summary>
    Friend Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        'Inicializamos el cursor
        Try


            m_frm.Cursor = Cursors.WaitCursor

            ' Permission object for the connected user; only used to decide below whether the
            ' current-user filter can be chosen freely.
            Dim ipermiso As New Seguridad.Permisos(EstadoDeUsuario.UsuarioConectado)


            'Obtenemos los datos 
            Dim iIdUsuarioActual As Integer
            Dim iIdUsuarioApertura As Integer
            Dim iIdUsuarioCierre As Integer
            Dim iIdUsuarioRevisor As Integer
            Dim iIdProceso As Integer
            Dim iIdTipoDeteccion As Integer
            Dim iIdPrioridad As Integer
            ' Users without VisionGlobal always query their own entity, whatever
            ' comboUsuarioActual shows. Users with it get the combo's value, except that a value
            ' of 0 is turned into -1, which the query receives as no user filter; e.g. picking the
            ' entity with Id 12 sends 12, picking 0 sends -1.
            If Not ipermiso.TienePermisosPara(Seguridad.Permisos.Funcionalidades.VisionGlobal) Then
                iIdUsuarioActual = EstadoDeUsuario.IdEntidadUsuario
                m_bAdministrador = False
            Else
                If m_frm.comboUsuarioActual.SelectedValue = 0 Then
                    iIdUsuarioActual = -1
                Else
                    iIdUsuarioActual = CInt(m_frm.comboUsuarioActual.SelectedValue)
                End If
                m_bAdministrador = True
            End If
            ' Each optional combo follows the same rule: -1 when nothing is selected, otherwise
            ' the selected Id converted with CInt; e.g. no opening user chosen gives
            ' iIdUsuarioApertura = -1.
            iIdUsuarioApertura = -1
            If Not m_frm.comboUsuarioApertura.SelectedValue Is Nothing Then
                iIdUsuarioApertura = CInt(m_frm.comboUsuarioApertura.SelectedValue)
            End If

            iIdUsuarioCierre = -1
            If Not m_frm.comboUsuarioCierre.SelectedValue Is Nothing Then
                iIdUsuarioCierre = CInt(m_frm.comboUsuarioCierre.SelectedValue)
            End If

            iIdUsuarioRevisor = -1
            If Not m_frm.comboUsuarioRevisor.SelectedValue Is Nothing Then
                iIdUsuarioRevisor = CInt(m_frm.comboUsuarioRevisor.SelectedValue)
            End If



            ' Process, detection type and priority use the same -1 default as the user combos
            ' above.
            iIdProceso = -1
            If Not m_frm.comboProcesos.SelectedValue Is Nothing Then
                iIdProceso = CInt(m_frm.comboProcesos.SelectedValue)
            End If

            iIdTipoDeteccion = -1
            If Not m_frm.comboTipoDeteccion.SelectedValue Is Nothing Then
                iIdTipoDeteccion = CInt(m_frm.comboTipoDeteccion.SelectedValue)
            End If


            iIdPrioridad = -1
            If Not m_frm.comboPrioridad.SelectedValue Is Nothing Then
                iIdPrioridad = CInt(m_frm.comboPrioridad.SelectedValue)
            End If

            Dim sdtFechaInicial As String
            ' Date filters travel as strings in the current culture's short date format, with no
            ' time part; an unchecked picker leaves the variable Nothing, and that Nothing is
            ' passed on unchanged to SGCGetIncidencias.
            If m_frm.WinDateTimePickerFechaEntradaI.Checked Then

                sdtFechaInicial = m_frm.WinDateTimePickerFechaEntradaI.Value.ToShortDateString
            End If

            Dim sdtFechaFinal As String
            ' Upper bound of the entry date range; it is only sent when this picker's own Checked
            ' is set, which Load does not do.
            If m_frm.WinDateTimePickerFechaEntradaII.Checked Then
                sdtFechaFinal = m_frm.WinDateTimePickerFechaEntradaII.Value.ToShortDateString
            End If

            Dim sdtFechaFinDesde As String
            ' Second date range, on the closing date, with its own pair of pickers and the same
            ' rule: Nothing unless the picker is checked.
            If m_frm.WinDateTimePickerFechaFinI.Checked Then
                sdtFechaFinDesde = m_frm.WinDateTimePickerFechaFinI.Value.ToShortDateString
            End If

            Dim sdtFechaFinHasta As String
            If m_frm.WinDateTimePickerFechaFinII.Checked Then
                sdtFechaFinHasta = m_frm.WinDateTimePickerFechaFinII.Value.ToShortDateString
            End If


            Dim iIdColegiado As Integer
            ' Text that CInt cannot convert, including blank text, lands in the Catch, which
            ' empties the box and drops the filter; e.g. "abc" becomes "" and -1, while " 42 " is
            ' trimmed and sent as 42.
            Try
                iIdColegiado = CInt(m_frm.textboxcolegiado.Text.Trim)
            Catch ex As Exception
                m_frm.textboxcolegiado.Text = ""
                iIdColegiado = -1
            End Try

            ' Load preselects Id ESTADO_DEFAULT in this combo when it has items, so the first
            ' refresh already filters by state; with no selection -1 is sent.
            Dim iIdEstado As Integer = -1
            If Not m_frm.comboEstado.SelectedValue Is Nothing Then
                iIdEstado = CInt(m_frm.comboEstado.SelectedValue)
            End If

            Dim iIdAmbito As Integer = -1
            If Not m_frm.comboAmbito.SelectedValue Is Nothing Then
                iIdAmbito = CInt(m_frm.comboAmbito.SelectedValue)
            End If

            'Estado de Resolucion
            Dim iIdEstadoResolucion As Integer = -1
            ' Load preselects ESTADO_RESOLUCION_DEFAULT here when the combo has items, so the
            ' first query also filters by resolution state.
            If Not m_frm.ComboBoxEstadoResolucion.SelectedValue Is Nothing Then
                iIdEstadoResolucion = CInt(m_frm.ComboBoxEstadoResolucion.SelectedValue)
            End If

            'Estado de eficaz
            Dim iIdEficaz As Integer = -1
            ' Load leaves this combo without selection, so -1 is sent until the user picks the row
            ' with Id 0 or Id 1 from m_dSetEficaz.
            If Not m_frm.comboEficaz.SelectedValue Is Nothing Then
                iIdEficaz = CInt(m_frm.comboEficaz.SelectedValue)
            End If


            Dim iIdDocumento As Integer = -1
            ' Blank text means no document filter. Text that CInt cannot convert is cleared and
            ' also treated as no filter.
            If m_frm.txtDocumento.Text.Trim = "" Then
                iIdDocumento = -1
            Else
                Try
                    iIdDocumento = CInt(m_frm.txtDocumento.Text.Trim)
                Catch ex As Exception
                    m_frm.txtDocumento.Text = ""
                    iIdDocumento = -1
                End Try
            End If


            'Comprobamos si han mandado un número de caso para filtrar por él
            m_frm.TextoBoxRegistros.Text = ""
            ' The incident number filter: blank text skips the conversion and keeps -1, text that
            ' fails CInt is cleared and also gives -1.
            Dim iIdIncidencia As Integer
            Try
                iIdIncidencia = -1
                If m_frm.textboxCodigo.Text.Trim <> "" Then iIdIncidencia = CInt(m_frm.textboxCodigo.Text)

            Catch ex As Exception
                m_frm.textboxCodigo.Text = ""
                iIdIncidencia = -1
            End Try

            ' GetSGCIncidencias takes 24 positional arguments, so their order must match its
            ' parameter list exactly. The observations text is passed as typed, without Trim, and
            ' the last argument, the related NC text, is passed as an empty string here.
            GetSGCIncidencias(iIdIncidencia, iIdUsuarioActual, iIdUsuarioApertura, iIdUsuarioCierre, iIdUsuarioRevisor, iIdColegiado, m_frm.txtCodExpediente.Text.Trim, iIdDocumento, iIdTipoDeteccion, iIdAmbito, iIdProceso, iIdEstado, iIdEstadoResolucion, iIdPrioridad, m_frm.textboxDescripcion.Text.Trim, m_frm.textBoxCausas.Text.Trim, m_frm.textBoxSolucion.Text.Trim, m_frm.TextBoxObservaciones.Text, sdtFechaInicial, sdtFechaFinal, sdtFechaFinDesde, sdtFechaFinHasta, iIdEficaz, "")

            'Mostramos los datos
            'Cargar TODOS los elementos
            Configura_Columnas_Grid()

            'Contamos cuantos elementos hay
            m_frm.TextoBoxRegistros.Text = CStr(CType(m_frm.GridTareas, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount)


            ' Server-side component used only to fetch the actions and users for the side grids.
            Dim oPadre As New ComponentesDeServidor.Entidades.Persona

            ' With at least one record, the side grids are loaded for the Id_Incidencia of the
            ' first row in m_dSet's first table; with none, Id -1 is requested so the side grids
            ' are rebound to that result instead of keeping the rows of an incident from an
            ' earlier query.
            If CType(m_frm.GridTareas, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount > 0 Then
                m_dSetAcciones = oPadre.SGCGetAccionesIncidencia(CInt(m_dSet.Tables(0).Rows(0).Item("Id_Incidencia")))
                m_dSetUsuarios = oPadre.SGCGetUsuariosIncidencia(CInt(m_dSet.Tables(0).Rows(0).Item("Id_Incidencia")))
            Else
                m_dSetAcciones = oPadre.SGCGetAccionesIncidencia(-1)
                m_dSetUsuarios = oPadre.SGCGetUsuariosIncidencia(-1)
            End If

            ' Both configure methods bind their grid to the DataSet just fetched as well as
            ' setting the column layout, so calling them is what makes the new actions and users
            ' appear.
            Configura_Columnas_Grid_Acciones()
            Configura_Columnas_Grid_Usuarios()


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the form never stays with the wait cursor after a
            ' refresh.
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the edit form for a new incident: -1 is passed as the Id, matching the -1 used for
    ''' "none" elsewhere in this class. The form is handed to the host through FormShow; this class
    ''' does not show it.
    ''' </summary>
    Friend Sub Nuevo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Creamos el formulario
            Dim frm As FormGCEdicion
            frm = New FormGCEdicion(-1)
            RaiseEvent FormShow(frm, True)

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Borramos los filtros
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Limpiarfiltros()
        ' Resets the filter text boxes and combos only: the date pickers keep their values and no
        ' refresh is started here, so the grid keeps showing the previous results until Refrescar
        ' runs again.
        Try

            m_frm.textBoxCausas.Text = ""
            m_frm.textboxCodigo.Text = ""
            m_frm.textboxcolegiado.Text = ""
            m_frm.textboxDescripcion.Text = ""
            m_frm.TextBoxObservaciones.Text = ""
            m_frm.textBoxSolucion.Text = ""
            m_frm.txtCodExpediente.Text = ""
            m_frm.txtDocumento.Text = ""
            m_frm.txtNCRelacionada.Text = ""

            m_frm.comboAmbito.SelectedValue = Nothing
            m_frm.ComboBoxEstadoResolucion.SelectedValue = Nothing
            m_frm.comboTipoDeteccion.SelectedValue = Nothing
            m_frm.comboEficaz.SelectedValue = Nothing
            m_frm.comboEstado.SelectedValue = Nothing
            m_frm.comboPrioridad.SelectedValue = Nothing
            m_frm.comboProcesos.SelectedValue = Nothing
            m_frm.comboUsuarioApertura.SelectedValue = Nothing
            m_frm.comboUsuarioCierre.SelectedValue = Nothing
            m_frm.comboUsuarioRevisor.SelectedValue = Nothing
            ' The current-user combo is not cleared but set back to the logged-in user's entity,
            ' the same value Load selects, so the default view of a user is restored.
            m_frm.comboUsuarioActual.SelectedValue = EstadoDeUsuario.IdEntidadUsuario

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Se ha hecho click sobre un elemento del Grid
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Grid_CellDoubleClick()

        Try
            ' Row 0 is the grid's header row, so only data rows open an incident. Column 1 holds
            ' the incident Id, the first bound column after the row-header column 0
            ' (Columnas.iIdIncidencia + 1); an empty cell is skipped so CInt only converts a
            ' filled Id.
            If m_frm.GridTareas.CurrentCell.RowIndex > 0 Then
                If m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text <> "" Then
                    'Creamos el formulario
                    Dim frm As FormGCEdicion
                    ' Builds the edit form for the Id in the cell and applies the shared resource
                    ' manager's language before raising FormShow, so the host receives a form
                    ' already localized.
                    frm = New FormGCEdicion(CInt(m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text))
                    frm.ChangeLanguage(ResourcesPool.Manager)
                    RaiseEvent FormShow(frm, True)
                    ' Drops only this local reference; the form lives on through whatever the
                    ' FormShow handler keeps.
                    frm = Nothing
                End If
            End If


        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Se ha hecho click sobre un elemento del Grid
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Grid_CellClick()
        Dim m_oPadre As New ComponentesDeServidor.Entidades.Persona
        ' Reloads only the two side grids for the clicked incident, leaving the main grid and the
        ' filters untouched. AndAlso stops before reading the Id cell when the header row is
        ' clicked, and the empty-cell check keeps CInt from converting blank text.
        Try
            'Mostramos los datos
            If m_frm.GridTareas.CurrentCell.RowIndex > 0 AndAlso m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text <> "" Then
                ' The same cell Id feeds both the actions query and the users query, so both side
                ' grids always show the same incident.
                m_dSetAcciones = m_oPadre.SGCGetAccionesIncidencia(CInt(m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text))
                Configura_Columnas_Grid_Acciones()

                m_dSetUsuarios = m_oPadre.SGCGetUsuariosIncidencia(CInt(m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text))
                Configura_Columnas_Grid_Usuarios()
            End If
        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same guards and steps as Grid_CellDoubleClick, for callers that open the selected incident
    ''' without a double-click on the grid.
    ''' </summary>
    Friend Sub IrAIncidencia()
        Try
            If m_frm.GridTareas.CurrentCell.RowIndex > 0 Then
                If m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text <> "" Then
                    'Creamos el formulario
                    Dim frm As FormGCEdicion
                    frm = New FormGCEdicion(CInt(m_frm.GridTareas.Item(m_frm.GridTareas.CurrentCell.RowIndex, 1).Text))
                    frm.ChangeLanguage(ResourcesPool.Manager)
                    RaiseEvent FormShow(frm, True)
                    frm = Nothing
                End If
            End If


        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Zero-based positions of the columns in the incident table returned by SGCGetIncidencias, so
    ''' the order here must match the order of that result. They index Binder.InternalColumns
    ''' directly, while grid column numbers (widths, hiding) are one higher because grid column 0 is
    ''' the row header; e.g. iIdEstado is InternalColumns(13) but grid column 14.
    ''' </summary>
    Private Enum Columnas As Integer
        iIdIncidencia = 0
        iIdUsuarioApertura = 1
        iIdUsuarioActual = 2
        iIdUsuarioCierre = 3
        iIdUsuarioRevisor = 4
        sdtFechaInicial = 5
        sdtFechaFinal = 6
        iIdColegiado = 7
        iIdExpediente = 8
        iIdDocumento = 9
        iIdTipoDeteccion = 10
        iIdAmbito = 11
        iIdProceso = 12
        iIdEstado = 13
        iIdEstadoResolucion = 14
        iIdPrioridad = 15
        iIdObjetoUnicoAvisable = 16
        sDescripcion = 17
        sCausas = 18
        sComunicadoSolucion = 19
        sObservaciones = 20
        iEficaz = 21
        sNCRelacionada = 22
        sCodExpediente = 23
    End Enum
    'Configuracion del Grid
    Friend Sub Configura_Columnas_Grid()

        ' Binds m_dSet's first table to GridTareas and turns the lookup Id columns into read-only
        ' combo cells that display text from m_dSetTipos or m_dSetEficaz; CargarTipos and
        ' CargarEntidades must therefore have run before this is called.
        Try

            Dim oGrid As WinDataGrid
            oGrid = m_frm.GridTareas
            ' Layout and painting are held back for all the changes below and released together by
            ' EndUpdate(True) and ResumeLayout at the end, so the grid is redrawn once rather than
            ' after every setting.
            oGrid.SuspendLayout()
            oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            ' Adding, editing and removing rows are all switched off, so the bound DataSet cannot
            ' be changed through this grid.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableAddNew = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableEdit = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableRemove = False
            oGrid.Bind(m_dSet.Tables(0))

            ' Column 0 is the row header and gets 20. The loop gives 100 to grid columns 1 to
            ' Columns.Count - 1; e.g. with 24 data columns that is grid columns 1 to 23. The
            ' widths set further down then override some of these.
            oGrid.Model.ColWidths(0) = 20

            For i As Integer = 1 To m_dSet.Tables(0).Columns.Count - 1
                oGrid.Model.ColWidths(i) = 100
            Next

            oGrid.ChangeDisplayMode(DisplayModes.View)

            ' Combo cells let an Id column show the lookup's display text instead of the raw
            ' number; the lookup tables themselves are attached further down.
            oGrid.SetColumnCellType(Columnas.iIdUsuarioActual, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iIdUsuarioRevisor, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iIdAmbito, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iIdProceso, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iIdEstado, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iIdPrioridad, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas.iEficaz, Gui.Forms.WinDataGrid.CellTypes.ComboBox)

            ' 5 and 6 are the positions of sdtFechaInicial and sdtFechaFinal in Columnas; they are
            ' made text cells so the date format set below applies to them.
            oGrid.SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(6, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(Columnas.sNCRelacionada, Gui.Forms.WinDataGrid.CellTypes.TextBox)

            oGrid.SetColumnCellType(Columnas.sDescripcion, Gui.Forms.WinDataGrid.CellTypes.TextBox)

            'Eficacia
            oGrid.SetColumnCellType(Columnas.iEficaz, Gui.Forms.WinDataGrid.CellTypes.ComboBox)

            ' Each lookup column receives a DataSource, a DisplayMember, a ValueMember, ReadOnly
            ' True and Clickable True. e.g. a cell holding 7 in the current-user column shows the
            ' id_nombre_usuario of the SEG_Usuarios row whose id_entidad is 7.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.DataSource =
                        m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            ' CellValueType Int32 is set on the user columns and the Eficaz column only; the type
            ' lookup columns below leave it as it is.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioActual).StyleInfo.Clickable = True


            ' The closing, reviewing and opening user columns reuse the same SEG_Usuarios lookup
            ' as the current-user column, with the same display and value columns.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.DataSource =
                        m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioCierre).StyleInfo.Clickable = True

            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.DataSource =
                        m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioRevisor).StyleInfo.Clickable = True


            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.DataSource =
                        m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdUsuarioApertura).StyleInfo.Clickable = True

            ' The type lookups all display their Descripcion column and use their own Id column as
            ' value, the same pairs the filter combos use.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Procesos")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Procesos").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Procesos").Columns("id_Proceso").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.Clickable = True

            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Ambitos")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Ambitos").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Ambitos").Columns("id_Ambito").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.Clickable = True

            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Estados")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Estados").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Estados").Columns("id_Estado").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.Clickable = True

            ' Resolution state keeps its lookup even though its grid column is hidden further
            ' down.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstadoResolucion).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Estados_Resolucion")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstadoResolucion).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Estados_Resolucion").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstadoResolucion).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Estados_Resolucion").Columns("id_Estado_Resolucion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstadoResolucion).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstadoResolucion).StyleInfo.Clickable = True


            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Prioridades")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Prioridades").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Prioridades").Columns("id_Prioridad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.Clickable = True


            ' The detection type column gets its lookup too, although it falls inside the range of
            ' grid columns hidden below.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdTipoDeteccion).StyleInfo.DataSource =
                        m_dSetTipos.Tables("Tipos_SGC_Deteccion")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdTipoDeteccion).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("Tipos_SGC_Deteccion").Columns("Descripcion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdTipoDeteccion).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("Tipos_SGC_Deteccion").Columns("id_Tipo_Deteccion").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdTipoDeteccion).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdTipoDeteccion).StyleInfo.Clickable = True

            'Eficacia
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.DataSource =
                        m_dSetEficaz.Tables(0)
            ' Display text comes from the two resource strings stored in m_dSetEficaz, so the grid
            ' shows the same labels as comboEficaz.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.DisplayMember =
                        m_dSetEficaz.Tables(0).Columns("Valor").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.ValueMember =
                        m_dSetEficaz.Tables(0).Columns("Id").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.Clickable = True


            'Aplicamos formatos especiales a las celdas
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(5).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA
            ' FORMATO_GRID_CELDA_FECHA shows two-digit day, month and year separated by dashes,
            ' then the 24-hour time, and is applied to both date columns (5 and 6) through
            ' InternalColumns.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(6).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA

            'Ocultamos las columnas
            oGrid.SetColHidden(Columnas.iIdUsuarioApertura + 1, Columnas.iIdUsuarioApertura + 1, True)
            ' SetColHidden takes grid column numbers, hence the +1 on each enum value; a range
            ' call hides both of its ends and every column between them.
            oGrid.SetColHidden(Columnas.iIdUsuarioCierre + 1, Columnas.iIdUsuarioCierre + 1, True)
            ' Hides grid columns 8 to 11: colegiado, expediente, documento and detection type.
            oGrid.SetColHidden(Columnas.iIdColegiado + 1, Columnas.iIdTipoDeteccion + 1, True)
            oGrid.SetColHidden(Columnas.iIdEstadoResolucion + 1, Columnas.iIdEstadoResolucion + 1, True)
            oGrid.SetColHidden(Columnas.iIdObjetoUnicoAvisable + 1, Columnas.iIdObjetoUnicoAvisable + 1, True)
            ' Hides grid columns 19 to 21: causes, communicated solution and observations; their
            ' values stay in m_dSet even though they are not shown.
            oGrid.SetColHidden(Columnas.sCausas + 1, Columnas.sObservaciones + 1, True)

            ' The expediente code column, grid 24, is hidden as well.
            oGrid.SetColHidden(Columnas.sCodExpediente + 1, Columnas.sCodExpediente + 1, True)
            'Establecemos el tamaño de las columnas
            oGrid.Model.ColWidths(Columnas.iIdIncidencia + 1) = 32
            ' Widths go to the visible columns in grid numbering; e.g. the incident Id is grid
            ' column 1 at 32 and the description, grid column 18, is the widest at 180.
            oGrid.Model.ColWidths(Columnas.iIdUsuarioActual + 1) = 60
            oGrid.Model.ColWidths(Columnas.iIdUsuarioRevisor + 1) = 60
            oGrid.Model.ColWidths(Columnas.sdtFechaInicial + 1) = 52
            oGrid.Model.ColWidths(Columnas.sdtFechaFinal + 1) = 52
            oGrid.Model.ColWidths(Columnas.iIdAmbito + 1) = 45
            oGrid.Model.ColWidths(Columnas.iIdProceso + 1) = 55
            oGrid.Model.ColWidths(Columnas.iIdEstado + 1) = 62
            oGrid.Model.ColWidths(Columnas.iIdPrioridad + 1) = 42
            oGrid.Model.ColWidths(Columnas.iEficaz + 1) = 37
            oGrid.Model.ColWidths(Columnas.sNCRelacionada + 1) = 95

            oGrid.Model.ColWidths(Columnas.sDescripcion + 1) = 180

            'alineciones horizontales centradas
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdAmbito).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            ' Centres the short lookup columns; alignment is set through InternalColumns, so these
            ' calls use the enum values without the +1.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdProceso).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdEstado).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iIdPrioridad).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas.iEficaz).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center


            ' Ends the update started by BeginUpdate and repaints the grid with all the settings
            ' above in place.
            oGrid.EndUpdate(True)

            oGrid.ResumeLayout()

            ' Releases only this local variable; the grid itself remains on the form.
            oGrid = Nothing

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Column positions in the table returned by SGCGetUsuariosIncidencia; as with Columnas, grid
    ''' column numbers are one higher.
    ''' </summary>
    Private Enum Columnas_Usuarios As Integer
        iIdIncidencia = 0
        iIdUsuario = 1
        sdtFechaInicial = 2
        sdtFechaFinal = 3
    End Enum

    'Configuracion del Grid
    Friend Sub Configura_Columnas_Grid_Usuarios()

        ' Same steps as Configura_Columnas_Grid for GridUsuarios bound to m_dSetUsuarios: only the
        ' user column is a lookup, shown through SEG_Usuarios, and both date columns use the
        ' shared date format.
        Try

            Dim oGrid As WinDataGrid
            oGrid = m_frm.GridUsuarios
            oGrid.SuspendLayout()
            oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableAddNew = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableEdit = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableRemove = False
            oGrid.Bind(m_dSetUsuarios.Tables(0))

            oGrid.Model.ColWidths(0) = 20

            For i As Integer = 1 To m_dSetUsuarios.Tables(0).Columns.Count - 1
                oGrid.Model.ColWidths(i) = 100
            Next
            oGrid.ChangeDisplayMode(DisplayModes.View)

            oGrid.SetColumnCellType(Columnas_Usuarios.iIdUsuario, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas_Usuarios.sdtFechaInicial, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(Columnas_Usuarios.sdtFechaFinal, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.DataSource =
                        m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.ReadOnly = True
            ' Unlike the user columns of the main grid, this one is not clickable.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.iIdUsuario).StyleInfo.Clickable = False
            'Aplicamos formatos especiales a las celdas
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.sdtFechaInicial).StyleInfo.Format =
                      FORMATO_GRID_CELDA_FECHA
            ' Both date columns of this grid share the format used in the main grid.
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Usuarios.sdtFechaFinal).StyleInfo.Format =
                        FORMATO_GRID_CELDA_FECHA

            'Ocultamos las columnas
            oGrid.SetColHidden(Columnas_Usuarios.iIdIncidencia + 1, Columnas_Usuarios.iIdIncidencia + 1, True)

            'Establecemos el tamaño de las columnas
            oGrid.Model.ColWidths(Columnas_Usuarios.iIdUsuario + 1) = 85
            ' Hides grid column 1, the incident Id; the visible columns are the user at 85 and the
            ' two dates at 90 each.
            oGrid.Model.ColWidths(Columnas_Usuarios.sdtFechaInicial + 1) = 90
            oGrid.Model.ColWidths(Columnas_Usuarios.sdtFechaFinal + 1) = 90

            oGrid.EndUpdate(True)

            oGrid.ResumeLayout()

            oGrid = Nothing

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Column positions in the table returned by SGCGetAccionesIncidencia; grid column numbers are
    ''' one higher.
    ''' </summary>
    Private Enum Columnas_Acciones As Integer
        iIdIncidencia = 0
        iIdAccion = 1
        sAccion = 2
        iIdUsuarioResponsable = 3
        sdtFechaInicial = 4
        sdtFechaFinal = 5
        iIdMotivoBaja = 6
    End Enum

    'Configuracion del Grid
    Friend Sub Configura_Columnas_Grid_Acciones()

        ' Same steps as the other configure methods for GridAcciones bound to m_dSetAcciones, with
        ' the responsible user as a non-clickable lookup on SEG_Usuarios.
        Try

            Dim oGrid As WinDataGrid
            oGrid = m_frm.GridAcciones
            oGrid.SuspendLayout()
            oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableAddNew = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableEdit = False
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableRemove = False
            oGrid.Bind(m_dSetAcciones.Tables(0))

            oGrid.Model.ColWidths(0) = 20

            For i As Integer = 1 To m_dSetAcciones.Tables(0).Columns.Count - 1
                oGrid.Model.ColWidths(i) = 100
            Next
            oGrid.ChangeDisplayMode(DisplayModes.View)

            oGrid.SetColumnCellType(Columnas_Acciones.iIdUsuarioResponsable, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(Columnas_Acciones.sAccion, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(Columnas_Acciones.sdtFechaInicial, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(Columnas_Acciones.sdtFechaFinal, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.DataSource =
            m_dSetTipos.Tables("SEG_Usuarios")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.DisplayMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_nombre_usuario").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.ValueMember =
                        m_dSetTipos.Tables("SEG_Usuarios").Columns("id_entidad").ColumnName
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.CellValueType =
                        System.Type.GetType("System.Int32")
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.ReadOnly = True
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.iIdUsuarioResponsable).StyleInfo.Clickable = False

            'Aplicamos formatos especiales a las celdas
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.sdtFechaInicial).StyleInfo.Format =
                      FORMATO_GRID_CELDA_FECHA
            CType(oGrid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Item(Columnas_Acciones.sdtFechaFinal).StyleInfo.Format =
                        FORMATO_GRID_CELDA_FECHA

            'Ocultamos las columnas
            oGrid.SetColHidden(Columnas_Acciones.iIdIncidencia + 1, Columnas_Acciones.iIdAccion + 1, True)
            ' The preceding call hides grid columns 1 and 2, the incident and action Ids; this one
            ' hides the iIdMotivoBaja column, grid column 7.
            oGrid.SetColHidden(Columnas_Acciones.iIdMotivoBaja + 1, Columnas_Acciones.iIdMotivoBaja + 1, True)

            'Establecemos el tamaño de las columnas
            oGrid.Model.ColWidths(Columnas_Acciones.iIdUsuarioResponsable + 1) = 85
            ' The action text is the widest visible column at 210, the two dates 83 each.
            oGrid.Model.ColWidths(Columnas_Acciones.sAccion + 1) = 210
            oGrid.Model.ColWidths(Columnas_Acciones.sdtFechaInicial + 1) = 83
            oGrid.Model.ColWidths(Columnas_Acciones.sdtFechaFinal + 1) = 83

            oGrid.EndUpdate(True)

            oGrid.ResumeLayout()

            oGrid = Nothing

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


    ''' <summary>
    ''' Obtener las incidencias SGC
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetSGCIncidencias(iIdIncidencia As Integer, iIdUsuarioActual As Integer, iIdUsuarioApertura As Integer, iIdUsuarioCierre As Integer, iIdUsuarioRevisor As Integer, iIdColegiado As Integer, sCodExpediente As String, iIdDocumento As Integer, iIdTipoDeteccion As Integer, iIdAmbito As Integer, iIdProceso As Integer, iIdEstado As Integer, iIdEstadoResolucion As Integer, iIdPrioridad As Integer, sDescripcion As String, sCausas As String, sComunicadoSolucion As String, sObservaciones As String, sdtFechaInicial As String, sdtFechaFinal As String, sdtFechaFinDesde As String, sdtFechaFinHasta As String, iEficaz As Integer, sNCRelacionada As String)


        ' The only step that fetches incidents: the whole result replaces m_dSet, and binding is
        ' left to the caller. Refrescar then reads the incidents from m_dSet.Tables(0), both for
        ' the grid and for the first Id_Incidencia.
        Dim m_oPadre As New ComponentesDeServidor.Entidades.Persona
        Try
            m_dSet = m_oPadre.SGCGetIncidencias(iIdIncidencia, iIdUsuarioActual, iIdUsuarioApertura, iIdUsuarioCierre, iIdUsuarioRevisor, iIdColegiado, sCodExpediente, iIdDocumento, iIdTipoDeteccion, iIdAmbito, iIdProceso, iIdEstado, iIdEstadoResolucion, iIdPrioridad, sDescripcion, sCausas, sComunicadoSolucion, sObservaciones, sdtFechaInicial, sdtFechaFinal, sdtFechaFinDesde, sdtFechaFinHasta, iEficaz, sNCRelacionada)

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub



    ''' <summary> 
    ''' Cambio de idioma de los controles incluidas las columnas del grid
    ''' </summary>
    ''' <param name="oMultiLanguage">Clase que contiene y se encarga de gestionar los recursos multi idioma</param>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try


            ' Strings are read through ResourcesPool.GetString rather than through the
            ' oMultiLanguage argument.
            m_frm.Text = ResourcesPool.GetString("TextSGCIncidencias")

            'Denominaciones de los ususarios
            CType(m_frm.labelUsuarioActual, System.Windows.Forms.TextBox).Text = ResourcesPool.GetString("TextUsuarioactual").Replace("Usuario", "Usu.")
            ' Each user label is shortened by replacing "Usuario" with "Usu."; e.g. a resource
            ' text "Usuario revisor" becomes "Usu. revisor". Replace is case-sensitive, so a
            ' lower-case "usuario" is left unchanged. The labels are cast to TextBox, so a control
            ' of any other type ends in the generic Catch.
            CType(m_frm.labelUsuarioDeApertura, System.Windows.Forms.TextBox).Text = ResourcesPool.GetString("TextUsuarioApertura").Replace("Usuario", "Usu.")
            CType(m_frm.LabelUsuariorevisor, System.Windows.Forms.TextBox).Text = ResourcesPool.GetString("TextUsuariorevisor").Replace("Usuario", "Usu.")
            CType(m_frm.labelUsuarioCierre, System.Windows.Forms.TextBox).Text = ResourcesPool.GetString("TextUsuariocierre").Replace("Usuario", "Usu.")


        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try


    End Sub

#End Region

#Region "Fill"

    ''' <summary>
    ''' Obtener los tipos de incidencias SGC
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarTipos()

        Dim m_oPadre As New ComponentesDeServidor.Entidades.Persona

        ' Fetches all type lookups in one call for the current UI language and copies six named
        ' tables into m_dSetTipos. Copy is needed because a DataTable can belong to only one
        ' DataSet at a time, and dSet still holds the originals; the copies keep their names,
        ' which is how the combos and grid columns find them.
        Try

            Dim dSet As DataSet 'Dataset donde se almacenan los tipos
            'Obtenemos los tipos
            dSet = m_oPadre.SGCgetTiposIncidencias(ResourcesPool.ActualLanguage)

            'Cargamos los tipos de incidencias
            'Los almacenamos en el dataset general
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Estados").Copy)
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Estados_Resolucion").Copy)
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Deteccion").Copy)
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Ambitos").Copy)
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Prioridades").Copy)
            m_dSetTipos.Tables.Add(dSet.Tables("Tipos_SGC_Procesos").Copy)

            'Eficacia
            m_dSetEficaz = New DataSet
            ' The efficacy list is built in memory rather than fetched: Id 0 labelled by TextNo
            ' and Id 1 by TextSi. m_dSetEficaz is created only here, so CargarComboEficaz and
            ' Configura_Columnas_Grid need CargarTipos to have run first.
            m_dSetEficaz.Tables.Add(New DataTable())
            m_dSetEficaz.Tables(0).Columns.Add("Id", System.Type.GetType("System.Int32"))
            m_dSetEficaz.Tables(0).Columns.Add("Valor", System.Type.GetType("System.String"))

            m_dSetEficaz.Tables(0).Rows.Add(0, ResourcesPool.GetString("TextNo"))
            m_dSetEficaz.Tables(0).Rows.Add(1, ResourcesPool.GetString("TextSi"))

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Binds the state combo and, when the table has rows, preselects Id ESTADO_DEFAULT so the
    ''' first refresh already filters on it; with an empty table the combo stays without selection
    ''' and Refrescar sends -1.
    ''' </summary>
    Private Sub CargarComboEstados()

        Try
            'Cargamos el combo de tipos
            m_frm.comboEstado.DataSource =
                m_dSetTipos.Tables("Tipos_SGC_Estados")
            m_frm.comboEstado.DisplayMember = "Descripcion"
            m_frm.comboEstado.ValueMember = "Id_Estado"
            'Si hay algún elemento
            If CType(m_frm.comboEstado, System.Windows.Forms.ComboBox).Items.Count > 0 Then
                'Indicamos el estado por defecto
                m_frm.comboEstado.SelectedValue = ESTADO_DEFAULT
            End If

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Binds the efficacy combo to the two in-memory rows and leaves it without selection, so the
    ''' first refresh sends -1 and applies no efficacy filter.
    ''' </summary>
    Private Sub CargarComboEficaz()

        Try
            'Cargamos el combo de tipos
            m_frm.comboEficaz.DataSource = m_dSetEficaz.Tables(0)
            m_frm.comboEficaz.DisplayMember = "Valor"
            m_frm.comboEficaz.ValueMember = "Id"
            'Si hay algún elemento
            If CType(m_frm.comboEficaz, System.Windows.Forms.ComboBox).Items.Count > 0 Then
                'Por defecto no se selecciona ninguno
                m_frm.comboEficaz.SelectedValue = Nothing
            End If

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub
    ''' <summary>
    ''' Binds the process combo to its lookup table; unlike the state and resolution combos, no
    ''' value is set here.
    ''' </summary>
    Private Sub CargarComboProcesos()

        Try
            'Cargamos el combo de tipos
            m_frm.comboProcesos.DataSource =
                    m_dSetTipos.Tables("Tipos_SGC_Procesos")
            m_frm.comboProcesos.DisplayMember = "Descripcion"
            m_frm.comboProcesos.ValueMember = "Id_Proceso"

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub
    ''' <summary>
    ''' Binds the resolution state combo and, when the table has rows, preselects Id
    ''' ESTADO_RESOLUCION_DEFAULT so the first refresh filters on it.
    ''' </summary>
    Private Sub CargarComboEstadosResolucion()

        Try
            'Cargamos el combo de tipos
            m_frm.ComboBoxEstadoResolucion.DataSource =
             m_dSetTipos.Tables("Tipos_SGC_Estados_Resolucion")
            m_frm.ComboBoxEstadoResolucion.DisplayMember = "Descripcion"
            m_frm.ComboBoxEstadoResolucion.ValueMember = "Id_Estado_Resolucion"
            'Si hay algún elemento
            If CType(m_frm.ComboBoxEstadoResolucion, System.Windows.Forms.ComboBox).Items.Count > 0 Then
                'Indicamos el estado de resolucion por defecto
                m_frm.ComboBoxEstadoResolucion.SelectedValue = ESTADO_RESOLUCION_DEFAULT
            End If

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub
    ''' <summary>
    ''' Binds the detection type combo; no value is set here.
    ''' </summary>
    Private Sub CargarComboEstadosDeteccion()

        Try
            'Cargamos el combo de tipos
            m_frm.comboTipoDeteccion.DataSource =
                    m_dSetTipos.Tables("Tipos_SGC_Deteccion")
            m_frm.comboTipoDeteccion.DisplayMember = "Descripcion"
            m_frm.comboTipoDeteccion.ValueMember = "Id_Tipo_Deteccion"

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Binds the scope combo; no value is set here.
    ''' </summary>
    Private Sub CargarComboAmbitos()

        Try
            'Cargamos el combo de tipos
            m_frm.comboAmbito.DataSource = m_dSetTipos.Tables("Tipos_SGC_Ambitos")
            m_frm.comboAmbito.DisplayMember = "Descripcion"
            m_frm.comboAmbito.ValueMember = "Id_Ambito"

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Binds the priority combo; no value is set here.
    ''' </summary>
    Private Sub CargarComboPrioridades()

        Try
            'Cargamos el combo de tipos
            m_frm.comboPrioridad.DataSource =
                    m_dSetTipos.Tables("Tipos_SGC_Prioridades")
            m_frm.comboPrioridad.DisplayMember = "Descripcion"
            m_frm.comboPrioridad.ValueMember = "Id_Prioridad"

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' The four user filters all take the one SEG_Usuarios table as DataSource, showing
    ''' Id_Nombre_Usuario and returning Id_Entidad as the selected value that Refrescar converts
    ''' with CInt.
    ''' </summary>
    Private Sub CargarComboEntidades()

        Try
            'Cargamos el combo de usuarios
            m_frm.comboUsuarioApertura.DataSource =
                    m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioApertura.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioApertura.ValueMember = "Id_Entidad"

            'Cargamos el combo de usuarios
            m_frm.comboUsuarioCierre.DataSource =
                    m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioCierre.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioCierre.ValueMember = "Id_Entidad"

            m_frm.comboUsuarioRevisor.DataSource =
                   m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioRevisor.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioRevisor.ValueMember = "Id_Entidad"

            m_frm.comboUsuarioActual.DataSource =
              m_dSetTipos.Tables("SEG_Usuarios")
            m_frm.comboUsuarioActual.DisplayMember = "Id_Nombre_Usuario"
            m_frm.comboUsuarioActual.ValueMember = "Id_Entidad"

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


    ''' <summary>
    ''' Adds the first table returned by GetUsuariosEntidad to m_dSetTipos as a copy. The rest of
    ''' the class finds it by the name SEG_Usuarios, so it must come back with that name;
    ''' m_dSetTipos must already exist, which Load ensures before calling this.
    ''' </summary>
    Private Sub CargarEntidades()

        Dim m_oUsuarios As New ComponentesDeServidor.Seguridad.Usuarios
        Try


            'Cargamos las entidades
            m_dSetTipos.Tables.Add(m_oUsuarios.GetUsuariosEntidad().Tables(0).Copy)

        Catch ocleException As Generic.Log.LogSavedException
            Throw ocleException

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


#End Region

#End Region
End Class
