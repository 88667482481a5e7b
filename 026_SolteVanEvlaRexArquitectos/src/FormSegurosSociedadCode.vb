' Drives the insurance-policy window of a company member: it loads the member's policies, shows
' either current or cancelled ones in a grid, and runs the add and cancel flows on the
' FormSegurosSociedad instance it was given. FormSegurosSociedad_Load resets the window to view
' mode, reloads the policies and cancellation reasons and formats the grid, and Refrescar reruns
' it after every save. Adding starts in MenuNuevoSeguro, may pass through the simple or advanced
' search, whose chosen row arrives in DataSelected, and ends in WinButtonAceptar_Click, which
' creates or updates the organism before inserting the policy. Cancelling goes from
' MenuEliminarSeguro to WinButtonAceptarEliminacion_Click, linked by m_iFilaEliminar, while
' m_iIdEntidadSeguro links the add steps. Unexpected errors are logged remotely and rethrown as
' LogSavedException, except in the menu and language handlers, which show them.
Option Explicit On

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources

''' <summary>
''' Holds no controls of its own; every control it touches belongs to the FormSegurosSociedad passed
''' to the constructor, whose m_iIdColegiado must already be set because the constructor reads it
''' for the title.
''' </summary>
Public Class FormSegurosSociedadCode

#Region "Miembros"
    ''' <summary>
    ''' Format for the Suma column: grouping separator, two decimals and a trailing euro sign.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"
    ''' <summary>
    ''' Column names shared by the new-organism table built in GuardarNuevoOrganismo, the search
    ''' rows read in DataSelected and the stored organism row compared in GuardarCambios.
    ''' </summary>
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const TABLA_TIPO_ORGANISMO As String = "Tipos_Organismos"
    Private Const KEY_TEXT_BUSQUEDA_SIN_RESULTADOS As String = "TextBusquedaSinResultados"

    ''' <summary>
    ''' Created anew each time the advanced search is opened; its DataSelected and FormShow events
    ''' are handled below through WithEvents.
    ''' </summary>
    Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada
    ''' <summary>
    ''' Results window currently open, if any; DataSelected closes and disposes it through
    ''' CerrarFormularioDeResultadosDeBusqueda and sets it back to Nothing.
    ''' </summary>
    Private WithEvents m_frmResultadosBusqueda As FormResultados
    ''' <summary>
    ''' Window whose controls this class drives, kept for the life of the object.
    ''' </summary>
    Private m_frmMeFormSegurosSociedad As FormSegurosSociedad
    ''' <summary>
    ''' Language and loaded flag let ChangeLanguage skip work when the window already shows the
    ''' current language.
    ''' </summary>
    Private m_iCurrentLanguage As LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' Policies of the member as returned by GetSegurosSociedad; replaced on every load and read by
    ''' ConfiguraGrid and CompruebaFechaSeguro.
    ''' </summary>
    Private m_dSetSeguros As DataSet
    ''' <summary>
    ''' Organism being saved: the one-row table built for an insert, or the row fetched for an
    ''' update.
    ''' </summary>
    Private m_dSetOrganismo As DataSet
    ''' <summary>
    ''' Created once in the constructor and kept across reloads, so CargarTipos fetches the
    ''' cancellation reasons only the first time.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' -1 means the organism typed in the add panel is new; any other value is the id of the
    ''' organism picked in a search or just inserted, and WinButtonAceptar_Click chooses the insert
    ''' or the update path from it.
    ''' </summary>
    Private m_iIdEntidadSeguro As Integer
    ''' <summary>
    ''' Grid row chosen for cancellation, -1 when none; set by MenuEliminarSeguro and reset by every
    ''' load.
    ''' </summary>
    Private m_iFilaEliminar As Integer
    'Diferencia en meses entre las fechas inicial y final de un seguro nuevo
    Private m_iDiferenciaMesesFechaInicialFinal As Integer
    ''' <summary>
    ''' Result of the GestionDeArquitectos permission check, reused when the view switches so the
    ''' delete menu stays off for users without it.
    ''' </summary>
    Private m_bPermisoArq As Boolean
#End Region

#Region "Enumerados"
    ''' <summary>
    ''' Enum values start at 0 (Compania is 2, Historico is 9, Ultima_Modificacion_Fecha is 10) and
    ''' are passed directly as column indices to the grid calls in ConfiguraGrid.
    ''' </summary>
    Private Enum Columnas
        Id_Colegiado_Sociedad
        Id_Entidad_Seguro
        Compania
        NIF
        Suma
        Fecha_Inicial
        Fecha_Final
        Fecha_Alta
        Fecha_Baja
        Historico
        Ultima_Modificacion_Fecha
        Ultima_Modificacion_Usuario
    End Enum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Takes the window it will drive and titles it with the member number; an app setting supplies
    ''' the month gap used for a new policy's default end date.
    ''' </summary>
    Public Sub New(ByRef frmFormSegurosSociedad As FormSegurosSociedad)
        MyBase.New()
        Try
            'No ocultamos la ventana ya que no es modal
            m_frmMeFormSegurosSociedad = frmFormSegurosSociedad
            m_frmMeFormSegurosSociedad.Text = ResourcesPool.GetString("TextSeguros") + " Col. " & _
                                                                        CStr(m_frmMeFormSegurosSociedad.m_iIdColegiado)
            ' The AppSettings string is converted implicitly to Integer; a setting of 12 makes
            ' InicializarFormularioAlta propose an end date one year after today.
            m_iDiferenciaMesesFechaInicialFinal = System.Configuration.ConfigurationSettings.AppSettings.Get("DiferenciaMesesFechaInicialFinalSeguro")

            m_iCurrentLanguage = ResourcesPool.ActualLanguage

            'Inicializamos el Dataset de Tipos
            m_dSetTipos = New DataSet

        Catch ex As LogSavedException
            ' Exceptions already logged pass through unchanged; any other one is logged remotely
            ' first and replaced by LogSavedException, so callers can tell it has already been
            ' logged.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos Generales"
    ''' <summary>
    ''' Returns at once when the language is unchanged and the texts were already loaded; otherwise
    ''' it only records the language and marks it as loaded.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            'En caso de que el formulario este cargado en un idioma diferente al actual se recarga para mostrar 
            'el texto en el idioma actual.
            If m_iCurrentLanguage = ResourcesPool.ActualLanguage AndAlso m_bLenguajeCargado Then Exit Sub
            m_bLenguajeCargado = True
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch ex As LogSavedException
            'Se trata la excepcion guardada
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'En caso de que ocurra un problema mostrando los textos no se propaga mas alla ya que
            ' el mensaje que sale para el porque no hay textos en el idioma actual no es relevante.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Métodos de Evento"
    ''' <summary>
    ''' Brings the window back to its initial view mode and rebuilds it; the order matters because
    ''' ConfiguraGrid reads m_dSetSeguros filled by CargaDataSetSeguros and the reason table filled
    ''' by CargarTipos.
    ''' </summary>
    Friend Sub FormSegurosSociedad_Load()
        Try
            ' Clears any row chosen for cancellation, so a reload never leaves a stale row for
            ' WinButtonAceptarEliminacion_Click.
            m_iFilaEliminar = -1
            InicializarFormulario()
            'Cargamos el DataSet con los seguros del Colegiado
            CargaDataSetSeguros()
            'Cargamos los Tipos
            CargarTipos()
            'APLICAMOS ASPECTO A NUESTRO GRID
            ConfiguraGrid()
            'APLICAMOS LOS PERMISOS DEL USUARIO
            If Not Seguridad.Permisos.PermisosUsuario Is Nothing Then
                ' The check runs only when a permission set exists; with none, both menus keep the
                ' enabled state set by InicializarFormulario and m_bPermisoArq keeps its previous
                ' value.
                m_bPermisoArq = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos)
                If (Not m_bPermisoArq) Then
                    ' Without the permission, adding and cancelling are blocked by disabling their
                    ' menus right after InicializarFormulario enabled them.
                    m_frmMeFormSegurosSociedad.WinMenuEliminarSeguro.Enabled = False
                    m_frmMeFormSegurosSociedad.WinMenuNuevoSeguro.Enabled = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Saves a new policy once the fields pass ComprobarCamposObligatorios and the user confirms
    ''' with OK; Cancel leaves everything as typed.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Dim oArquitecto As Arquitecto
        Dim oEntidad As Entidad
        Dim dSet As DataSet
        Dim bNuevoOrganismo As Boolean
        Dim sMensajeConfirm As String
        ' Starts True so both the search path and a freshly inserted organism go on to insert the
        ' policy; only an existing NIF clears it.
        bNuevoOrganismo = True
        Try
            ' Every exit path, including the early one and both catch blocks, puts the cursor back
            ' to default.
            m_frmMeFormSegurosSociedad.Cursor = Cursors.WaitCursor
            If ComprobarCamposObligatorios() Then
                ' The confirmation text joins the member number, the organism name and the sum,
                ' each between resource strings, followed by the euro label.
                sMensajeConfirm = ResourcesPool.GetString("TextConfirmacionAltaSeguro") & _
                                  m_frmMeFormSegurosSociedad.m_iIdColegiado & ResourcesPool.GetString("TextConfirmacionAltaSeguro2") & _
                                  m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text & ResourcesPool.GetString("TextConfirmacionAltaSeguro3") & _
                                  m_frmMeFormSegurosSociedad.txtSuma.DecimalNumber & ResourcesPool.GetString("TextLabelEuros")

                If WinMsgForm.ShowQuestion(sMensajeConfirm, MessageBoxButtons.OKCancel) = DialogResult.OK Then
                    ' No organism was picked from a search, so the typed NIF is checked on the
                    ' server before creating a new organism.
                    If m_iIdEntidadSeguro = -1 Then
                        oEntidad = New Entidad()
                        dSet = New DataSet()
                        ' The returned set must contain an ExisteNif table whose first row holds
                        ' an ExisteNif flag; only that flag is read here.
                        dSet = oEntidad.CompruebaExisteNIFDevuelveEntidadesDelegadas(m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim())
                        If Not dSet.Tables("ExisteNif").Rows(0)("ExisteNif") = True Then
                            ' On a failed insert the id goes back to -1, so another press of OK
                            ' takes the new-organism path again.
                            If Not GuardarNuevoOrganismo() Then
                                m_iIdEntidadSeguro = -1
                                m_frmMeFormSegurosSociedad.Cursor = Cursors.Default
                                WinMsgForm.ShowError(ResourcesPool.DefaultError)
                                Exit Sub
                            End If
                        Else
                            ' The NIF already belongs to an organism that was not picked through
                            ' the search; the policy is not inserted and the user is told the NIF
                            ' exists.
                            bNuevoOrganismo = False
                        End If
                    Else
                        'Si existe el Organismo le actualizamos los datos
                        GuardarCambios()
                    End If

                    If bNuevoOrganismo Then
                        oArquitecto = New Arquitecto
                        ' The end date is sent only when its picker is checked, otherwise Nothing
                        ' is passed; the organism id is the one picked in the search or just
                        ' inserted.
                        oArquitecto.InsertSeguroSociedad(m_frmMeFormSegurosSociedad.m_iIdColegiado, _
                                                         m_iIdEntidadSeguro, _
                                                         m_frmMeFormSegurosSociedad.txtSuma.DecimalNumber, _
                                                         m_frmMeFormSegurosSociedad.dtpFechaInicial.Value, _
                                                         IIf(m_frmMeFormSegurosSociedad.dtpFechaFinal.Checked, m_frmMeFormSegurosSociedad.dtpFechaFinal.Value, Nothing),
                                                         EstadoDeUsuario.UsuarioConectado)

                        ' Reloading resets the window to view mode and shows the new policy in the
                        ' grid.
                        Refrescar()
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextExisteNif"))
                    End If
                End If
            End If
            m_frmMeFormSegurosSociedad.Cursor = Cursors.Default
        Catch ex As LogSavedException
            m_frmMeFormSegurosSociedad.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            m_frmMeFormSegurosSociedad.Cursor = Cursors.Default
            Throw New LogSavedException
        Finally
            oArquitecto = Nothing
            oEntidad = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the policy on the row stored by MenuEliminarSeguro with the reason chosen in
    ''' cmbTiposBorrado; with no stored row it does nothing, and with no reason it shows the
    ''' missing-data message.
    ''' </summary>
    Friend Sub WinButtonAceptarEliminacion_Click()

        Dim oArquitecto As Arquitecto
        Dim Seguro_id As Integer
        Dim iEntidadSeguro As Integer
        Dim iTipoMotivoBaja As Integer
        Dim dtFechaBaja As Date

        Try
            If m_iFilaEliminar <> -1 Then
                ' Hay Elemento activo en la grid
                If m_frmMeFormSegurosSociedad.cmbTiposBorrado.SelectedIndex > -1 Then
                    ' Se ha elegido el tipo de motivo de la baja
                    iTipoMotivoBaja = CInt(m_frmMeFormSegurosSociedad.cmbTiposBorrado.SelectedValue)
                    ' Ids and date are read from fixed grid columns of the stored row: columns 2
                    ' and 1 give the two ids and column 6 gives the date passed as the
                    ' cancellation date.
                    Seguro_id = CInt(m_frmMeFormSegurosSociedad.GridSeguros.Item(m_iFilaEliminar, 2).Text)
                    iEntidadSeguro = CInt(m_frmMeFormSegurosSociedad.GridSeguros.Item(m_iFilaEliminar, 1).Text)
                    dtFechaBaja = CDate(m_frmMeFormSegurosSociedad.GridSeguros.Item(m_iFilaEliminar, 6).CellValue)
                    oArquitecto = New Arquitecto()
                    oArquitecto.UpdateFechaBajaSeguroSociedad(Seguro_id, iEntidadSeguro, dtFechaBaja, iTipoMotivoBaja, EstadoDeUsuario.UsuarioConectado)
                    ' The reload resets m_iFilaEliminar to -1 and hides the cancellation panel.
                    Refrescar()
                Else
                    ' No se ha elegido el tipo de motivo de la baja
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArquitecto = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reports a non-numeric entry, then selects the whole text of the box and focuses it so the
    ''' user can retype the value at once.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the grid with the filter of the selected view, then enables the delete menu only in
    ''' the current-policies view and only for users with the permission.
    ''' </summary>
    Friend Sub WinRbtVigentes_CheckedChanged()
        Try
            ConfiguraGrid()
            If m_bPermisoArq Then m_frmMeFormSegurosSociedad.WinMenuEliminarSeguro.Enabled = m_frmMeFormSegurosSociedad.rbtVigentes.Checked
            ' The historical view puts the grid in Edit display mode, where ConfiguraGrid has set
            ' up the Historico reason combo.
            If m_frmMeFormSegurosSociedad.rbtEliminados.Checked Then
                m_frmMeFormSegurosSociedad.GridSeguros.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Else
                m_frmMeFormSegurosSociedad.GridSeguros.ChangeDisplayMode(Gui.DisplayModes.View)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the row picked in the advanced search to DataSelected.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        Try
            DataSelected(iEntidadBuscable, DataRowsCollection)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The simple search's results: a single one is taken as chosen; several are shown in the results
    ''' form, and the row chosen there comes back to DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        Dim DataRowsCollection As System.Collections.ArrayList
        Try
            ' No results: only a message is shown and the add panel keeps what was typed.
            If iCuentaResultados = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextBusquedaSinResultados"))
            ElseIf iCuentaResultados = 1 Then
                ' A single match skips the results window and is handled as if chosen;
                ' m_frmResultadosBusqueda is then Nothing, so the close step in DataSelected does
                ' nothing.
                DataRowsCollection = New System.Collections.ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                DataSelected(m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.EntidadABuscar, DataRowsCollection)
            Else
                m_frmResultadosBusqueda = New FormResultados
                m_frmResultadosBusqueda.EntidadABuscar = m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.EntidadABuscar
                m_frmResultadosBusqueda.OrderingColumn = iOrderingColumn
                m_frmResultadosBusqueda.OrderingDirection = iOrderingDirection
                m_frmResultadosBusqueda.RegisterCount = iCuentaResultados
                m_frmResultadosBusqueda.Consulta = m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.Consulta
                ' Single selection matches DataSelected, which reads only the first row.
                m_frmResultadosBusqueda.MultipleSelection = False
                m_frmResultadosBusqueda.BasicColumns = dColumnasBasicas
                m_frmResultadosBusqueda.Bind(dTablaResultados)
                m_frmResultadosBusqueda.ShowBasicColumnsOnly()
                ' The handler is attached to each newly created results form; ShowDialog blocks
                ' until that window closes.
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

    ''' <summary>
    ''' Creates a fresh advanced-search manager for the given entity, replacing any earlier one, and
    ''' asks it to show its filters; its results come back through FormShow and DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        Try
            oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(m_frmMeFormSegurosSociedad, iEntidad, EstadoDeUsuario.UsuarioConectado)
            oGestorBusquedaAvanzada.MostrarFiltros()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, CInt(iEntidad))
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow
        Try
            ' The cast fails for a form that is not a FormResultados, and that error is logged and
            ' rethrown as LogSavedException; storing the form lets DataSelected close it after the
            ' pick.
            m_frmResultadosBusqueda = CType(form, FormResultados)
            EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
            m_frmResultadosBusqueda.ShowDialog()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the add panel with empty fields and marks the organism as new (-1) until a search
    ''' result replaces the id.
    ''' </summary>
    Friend Sub MenuNuevoSeguro()
        Try

            InicializarFormularioAlta()
            m_iIdEntidadSeguro = -1

        Catch ex As LogSavedException
            'Tratamos la exepcion mostrando un mensaje 
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Menu handlers end the error chain here by showing the message instead of rethrowing.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub MenuEliminarSeguro()
        Try
            ' Only a row index above zero is accepted; otherwise nothing happens and
            ' m_iFilaEliminar keeps its value.
            If m_frmMeFormSegurosSociedad.GridSeguros.CurrentCell.RowIndex > 0 Then
                m_iFilaEliminar = m_frmMeFormSegurosSociedad.GridSeguros.CurrentCell.RowIndex
                InicializarFormularioEliminacion()
            End If
        Catch ex As LogSavedException
            'Tratamos la exepcion mostrando un mensaje 
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reruns the whole load, which also discards any add or cancel panel the user had open.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            FormSegurosSociedad_Load()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuAbrirFichaOrganismo()
        Dim iFilaSeleccionada As Integer
        Dim OrganismoId As Integer
        Dim frmFichaOrganismo As Entidades.FormFichaOrganismo

        Try
            ' Opens the organism card for the selected row with the id taken from grid column 2;
            ' the window is not shown here but handed to the host through FormShow with
            ' bTieneHijos True.
            iFilaSeleccionada = m_frmMeFormSegurosSociedad.GridSeguros.CurrentCell.RowIndex

            If iFilaSeleccionada > 0 Then

                OrganismoId = m_frmMeFormSegurosSociedad.GridSeguros.Item(iFilaSeleccionada, 2).CellValue
                frmFichaOrganismo = New Entidades.FormFichaOrganismo(OrganismoId)
                RaiseEvent FormShow(frmFichaOrganismo, True)

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuVerOcultarHistorico()
        Try

            ' Checking one radio button unchecks the other, so this flips between the current and
            ' historical views.
            If m_frmMeFormSegurosSociedad.rbtVigentes.Checked Then
                m_frmMeFormSegurosSociedad.rbtEliminados.Checked = True
            Else
                m_frmMeFormSegurosSociedad.rbtVigentes.Checked = True
            End If

        Catch ex As LogSavedException
            'Tratamos la exepcion mostrando un mensaje 
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Función que inicializa los componentes del entorno en modo inserción
    ''' </summary>
    Private Sub InicializarFormularioAlta()
        Try

            ' Turns the grid and view switches to Edit display mode and disables all four menus,
            ' so no other action starts until a save or a reload returns the window to view mode.
            m_frmMeFormSegurosSociedad.GridSeguros.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormSegurosSociedad.rbtVigentes.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormSegurosSociedad.rbtEliminados.ChangeDisplayMode(Gui.DisplayModes.Edit)

            m_frmMeFormSegurosSociedad.WinMenuEliminarSeguro.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuNuevoSeguro.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuRefrescar.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuIrAFicha.Enabled = False

            m_frmMeFormSegurosSociedad.grpDatos.Visible = True
            m_frmMeFormSegurosSociedad.WinRoundPanel1.Visible = True

            ' The start date defaults to now and the end date to now plus the configured months;
            ' with 12 months the end is one year ahead.
            m_frmMeFormSegurosSociedad.dtpFechaInicial.Value = Now()
            m_frmMeFormSegurosSociedad.dtpFechaFinal.Value = Now.AddMonths(m_iDiferenciaMesesFechaInicialFinal)
            ' Both the text and the decimal value are cleared so neither keeps the previous sum.
            m_frmMeFormSegurosSociedad.txtSuma.Text = ""
            m_frmMeFormSegurosSociedad.txtSuma.DecimalNumber = 0

            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.Visible = True
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.CargarComboTipos()
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Text = ""
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text = ""
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text = ""
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Focus()
            ' The NIF is editable for a new organism; DataSelected disables it again once an
            ' existing one is picked.
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Enabled = True
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinLabelNifDelegado.Visible = False
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.comboNifDelegado.Visible = False
            ' The simple search is limited to organisms, whose rows DataSelected reads by the
            ' columns Nombre, Nif, TipoOrganismo, Observaciones and Id_Entidad.
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Organismos
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = True
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.Visible = True
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.InicializarFoco()
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.LimpiarTextoBusqueda()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Función que inicializa los componentes del entorno en modo eliminación
    ''' </summary>
    Private Sub InicializarFormularioEliminacion()
        Dim sCIF As String

        Try
            ' Locks the menus, shows the cancellation panel with the NIF of the stored row, read
            ' from grid column 3, and loads the reason combo.
            m_frmMeFormSegurosSociedad.WinMenuEliminarSeguro.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuNuevoSeguro.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuRefrescar.Enabled = False
            m_frmMeFormSegurosSociedad.WinMenuIrAFicha.Enabled = False
            m_frmMeFormSegurosSociedad.GridSeguros.ChangeDisplayMode(Gui.DisplayModes.Edit)

            m_frmMeFormSegurosSociedad.grpDatosEliminacion.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormSegurosSociedad.txtCIFEliminacion.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormSegurosSociedad.rbtVigentes.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormSegurosSociedad.rbtEliminados.ChangeDisplayMode(Gui.DisplayModes.Edit)

            m_frmMeFormSegurosSociedad.grpDatosEliminacion.Visible = True

            sCIF = m_frmMeFormSegurosSociedad.GridSeguros.Item(m_iFilaEliminar, 3).Text

            m_frmMeFormSegurosSociedad.txtCIFEliminacion.Text = sCIF

            CargaComboTiposBorrado()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Función que carga el DataSet con los datos de los seguros del Colegiado
    ''' </summary>
    Private Sub CargaDataSetSeguros()
        Dim oArquitecto As Arquitecto

        Try

            ' Fetches the member's policies afresh on every call; the previous set is replaced,
            ' not merged.
            oArquitecto = New Arquitecto()

            'Obtenemos los datos
            m_dSetSeguros = oArquitecto.GetSegurosSociedad(m_frmMeFormSegurosSociedad.m_iIdColegiado)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArquitecto = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the review message at most once per call, for the first policy that is neither
    ''' cancelled nor given an end date and that started more than a year ago.
    ''' </summary>
    Friend Sub CompruebaFechaSeguro()
        Dim drFila As DataRow

        Try
            If Not (m_dSetSeguros Is Nothing) Then
                If m_dSetSeguros.Tables("Seguros").Rows.Count > 0 Then
                    ' For example, a policy started 13 months ago with both the cancellation and
                    ' end dates empty triggers the message; one started 11 months ago does not.
                    For Each drFila In m_dSetSeguros.Tables("Seguros").Rows
                        'Comprobamos que no esta eliminado, que no tiene fecha final y que la fecha inicial tiene mas de un año
                        If drFila("fecha_baja") Is DBNull.Value AndAlso drFila("fecha_final") Is DBNull.Value _
                        AndAlso drFila("fecha_inicial").addyears(1) < Now Then
                            'Mostramos un mensaje de la necesidad de revisar los seguros 
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageRevisarSeguroSociedad"))
                            ' Exit For keeps it to one message however many policies match.
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Configuramos los datos para cargarlos
    ''' </summary>
    Private Sub ConfiguraGrid()
        Dim dtTabla As DataTable
        Dim dvVista As DataView
        Try
            'Seleccionamos el grid
            Dim oGrid As WinDataGrid

            dtTabla = New DataTable()

            ' Works on the DefaultView of the first table, so the row filter set here stays on
            ' that table until the next load replaces the set.
            dtTabla = m_dSetSeguros.Tables(0)
            dvVista = dtTabla.DefaultView
            'Aplicamos los filtros al grid
            If m_frmMeFormSegurosSociedad.rbtVigentes.Checked Then
                ' Current policies are those with no cancellation date; the other view shows only
                ' cancelled ones.
                dvVista.RowFilter = "Fecha_Baja IS NULL "
            Else
                dvVista.RowFilter = "Fecha_Baja IS NOT NULL "
            End If

            oGrid = m_frmMeFormSegurosSociedad.GridSeguros

            ' Adding, removing and editing through the grid are turned off; changes go through the
            ' add and cancel panels.
            oGrid.EnableAddNew = False
            oGrid.EnableRemove = False
            oGrid.EnableEdit = False

            'Ocultamos los campos Id_Colegiado_Sociedad e Id_Entidad_Seguro
            oGrid.SetColHidden(1, 2, True)
            'Ocultamos los campos "Fecha_Alta", Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario
            oGrid.SetColHidden(8, 12, True)
            'Bindamos el DataSource al Grid
            oGrid.Bind(dvVista)
            'Cambiamos el idioma
            oGrid.ChangeLanguage(ResourcesPool.Manager)
            m_frmMeFormSegurosSociedad.Refresh()
            'Establecemos los tipos de celda
            oGrid.SetColumnCellType(Columnas.Compania, WinDataGrid.CellTypes.[Static])
            oGrid.SetColumnCellType(Columnas.NIF, WinDataGrid.CellTypes.[Static])

            'Configuramos la celda combo de tipos de compañía al final de la grid
            If m_frmMeFormSegurosSociedad.rbtEliminados.Checked Then
                ' In the historical view the Historico column becomes a combo bound to the first
                ' table of m_dSetTipos, showing Nombre and storing Id_Tipo_Motivo_Baja as Int32;
                ' this needs CargarTipos to have run first.
                oGrid.SetColumnCellType(Columnas.Historico, WinDataGrid.CellTypes.ComboBox)

                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.DataSource = m_dSetTipos.Tables(0)
                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.DisplayMember = m_dSetTipos.Tables(0).Columns(CAMPO_NOMBRE).ColumnName
                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.ValueMember = m_dSetTipos.Tables(0).Columns("Id_Tipo_Motivo_Baja").ColumnName
                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.CellValueType = System.Type.GetType("System.Int32")
                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.ExclusiveChoiceList = True
                oGrid.Binder.InternalColumns(Columnas.Historico).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center

            End If
            ''PARA EL ID_ENTIDAD SEGURO (columna 1) haremos una columna oculta, en la cadena del grid formatearé la columna
            oGrid.SetColumnCellType(Columnas.Fecha_Inicial, WinDataGrid.CellTypes.[Static])
            oGrid.SetColumnCellType(Columnas.Fecha_Final, WinDataGrid.CellTypes.[Static])

            'PARA LA SUMA DE SEGUROS: formatear columna
            oGrid.Binder.InternalColumns(Columnas.Suma).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

            'PARA EL N.I.F.: alinear a la derecha la columna
            oGrid.Binder.InternalColumns(Columnas.NIF).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Right

            'Anchura de las columnas
            'Columnas.Suma
            oGrid.Model.ColWidths(Columnas.Suma) = 75
            'Columnas.Fecha_Inicial
            oGrid.Model.ColWidths(Columnas.Fecha_Inicial) = 100
            'Columnas.Fecha_Final
            oGrid.Model.ColWidths(Columnas.Fecha_Final) = 75
            'Columnas.Fecha_Alta
            oGrid.Model.ColWidths(Columnas.Fecha_Alta) = 75

            ' The historical view shows column 10 again, which the 8 to 12 range above hid, and
            ' narrows NIF from 300 to 269 to make room.
            If m_frmMeFormSegurosSociedad.rbtEliminados.Checked Then
                'Columnas.Ultima_Modificacion_Fecha
                oGrid.Model.ColWidths(Columnas.Ultima_Modificacion_Fecha) = 65
                'Columnas.NIF 
                oGrid.Model.ColWidths(Columnas.NIF) = 269
                oGrid.SetColHidden(Columnas.Ultima_Modificacion_Fecha, Columnas.Ultima_Modificacion_Fecha, False)

            Else
                'Columnas.NIF
                oGrid.Model.ColWidths(Columnas.NIF) = 300
            End If
            m_frmMeFormSegurosSociedad.Refresh()
            oGrid = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Función que comprueba que los campos básicos del form tienen todos contenido
    ''' </summary>
    ''' <returns>Boolean: Sí o No</returns>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bRes As Boolean

        Try
            ' Fields are checked in the order NIF, name, type, sum; the first missing one stops
            ' the chain, and only the sum box receives focus.
            bRes = True
            'Hay que comprobar que el campo obligatorio NIF contenga algo
            If m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Text = "" Then
                bRes = False
                'Comprobamos el Nombre
            ElseIf m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text = "" Then
                bRes = False
                'Comprobamos el combo de Tipos de Organismo
            ElseIf m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue Is Nothing Then
                bRes = False
            ElseIf m_frmMeFormSegurosSociedad.txtSuma.Text.Trim = "" Then
                m_frmMeFormSegurosSociedad.txtSuma.Focus()
                bRes = False
            ElseIf m_frmMeFormSegurosSociedad.txtSuma.Text.Trim = "0,00" Then
                m_frmMeFormSegurosSociedad.txtSuma.Focus()
                bRes = False
            End If

            ' The date check runs only when the fields passed and the end date is checked: an end
            ' one day before the start fails, an end equal to the start passes.
            If Not bRes Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            ElseIf m_frmMeFormSegurosSociedad.dtpFechaFinal.Checked AndAlso _
                   m_frmMeFormSegurosSociedad.dtpFechaFinal.Value < m_frmMeFormSegurosSociedad.dtpFechaInicial.Value Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFechaInicialDebeSerMenorFechaFinal"))
                bRes = False
            End If

            Return bRes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Se ha seleccionado un elemento en formulario de resultados de búsqueda
    ''' </summary>
    ''' <param name="iEntidad">Tipo de Entidad o Tabla en la que se hizo la búsqueda</param>
    ''' <param name="DataRowsCollection">Fila seleccionada en la Grid del formulario de resultados</param>
    Private Sub DataSelected(ByVal iEntidad As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
        Dim drFilaAux As DataRow
        Dim oOrganismo As Organismo

        Try
            'Obtenemos la fila
            drFilaAux = CType(DataRowsCollection(0), DataRow)

            'Rellenamos los datos                
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text = CStr(drFilaAux.Item(CAMPO_NOMBRE))
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Text = CStr(drFilaAux.Item(CAMPO_NIF))
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinComboBoxTipos.Text = CStr(drFilaAux.Item("TipoOrganismo"))
            ' Convert.ToString turns a DBNull note into an empty string, where CStr would throw.
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text = Convert.ToString(drFilaAux.Item(CAMPO_OBSERVACIONES))

            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.comboNifDelegado.Visible = False
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinLabelNifDelegado.Visible = False

            ' An existing organism's NIF is locked; GuardarCambios saves only name, type and
            ' notes.
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Enabled = False

            ' A value other than -1 here sends WinButtonAceptar_Click to GuardarCambios instead of
            ' the NIF check and insert.
            m_iIdEntidadSeguro = CInt(drFilaAux.Item(CAMPO_ID_ENTIDAD))

            'Asignamos la suma a cero porque la suma es para cada Colegiado
            m_frmMeFormSegurosSociedad.txtSuma.Text = ""
            ' Clearing both the text and the number forces the user to enter this member's own sum
            ' before ComprobarCamposObligatorios passes.
            m_frmMeFormSegurosSociedad.txtSuma.DecimalNumber = 0

            m_frmMeFormSegurosSociedad.txtSuma.Focus()

            'Cerramos el Form de Resultados
            CerrarFormularioDeResultadosDeBusqueda()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, CInt(iEntidad), DataRowsCollection.ToString)
            Throw New LogSavedException
        Finally
            oOrganismo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Establecemos el aspecto del formulario donde salen los resultados de la búsqueda
    ''' </summary>
    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)
        Try
            frmResultados.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            frmResultados.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            frmResultados.MaximizeBox = False
            frmResultados.MinimizeBox = False
            frmResultados.CerrarPulsandoEscape = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Cerramos el formulario de los resultados de la búsqueda hecha para un Organismo
    ''' </summary>
    Private Sub CerrarFormularioDeResultadosDeBusqueda()
        Try
            ' Does nothing when no results window is open, as after a single-match search, so the
            ' search text is then left as it was.
            If Not m_frmResultadosBusqueda Is Nothing Then
                m_frmResultadosBusqueda.Hide()
                m_frmResultadosBusqueda.Close()
                ' The form is disposed and dropped, so a later search creates a new one.
                m_frmResultadosBusqueda.Dispose()
                m_frmResultadosBusqueda = Nothing
                m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.LimpiarTextoBusqueda()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Función que revisa los datos y los guarda en la BD
    ''' </summary>
    Private Function GuardarNuevoOrganismo() As Boolean
        Dim dTabla As DataTable
        Dim objOrganismo As Organismo
        Dim dSetNewOrg As DataSet
        Dim dTablaPadreEntidad As DataTable
        Dim row(5) As Object
        Dim iResultadoInsercion As Integer

        Try
            ' Builds a one-row table whose six columns follow the six slots of row (indices 0 to
            ' 5); the id 0 is a placeholder replaced by the server's answer.
            dTabla = New DataTable

            'Creamos la columna Id_Entidad
            dTabla.Columns.Add(CAMPO_ID_ENTIDAD, System.Type.GetType("System.Int64"))
            row(0) = 0

            'Creamos la columna de NIF
            dTabla.Columns.Add(CAMPO_NIF, System.Type.GetType("System.String"))
            row(1) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim()

            'Creamos la columna Observaciones
            dTabla.Columns.Add(CAMPO_OBSERVACIONES, System.Type.GetType("System.String"))
            row(2) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim()

            'Creamos la columna Nombre
            dTabla.Columns.Add(CAMPO_NOMBRE, System.Type.GetType("System.String"))
            row(3) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()

            'Creamos la columna Tipo_Organismo
            dTabla.Columns.Add(CAMPO_TIPO_ORGANISMO, System.Type.GetType("System.String"))
            ' The type is the combo's selected value, stored in a string column.
            row(4) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue

            'Creamos la columna Id_Entidad_Padre
            dTabla.Columns.Add("Id_Entidad_Padre", System.Type.GetType("System.Int64"))
            row(5) = DBNull.Value

            dTabla.Rows.Add(row)


            'Asignamos el DataSet
            m_dSetOrganismo = New DataSet()
            m_dSetOrganismo.Tables.Add(dTabla)

            'Creamos una tabla vacia de la Entidad Padre para que no nos salte error en la BD
            dTablaPadreEntidad = New DataTable("EntidadPadre")
            m_dSetOrganismo.Tables.Add(dTablaPadreEntidad)

            objOrganismo = New Organismo
            iResultadoInsercion = objOrganismo.InsertOrganismo(m_dSetOrganismo, EstadoDeUsuario.UsuarioConectado)

            ' -1 is treated as failure; any other value is taken as the new organism's id.
            If iResultadoInsercion <> -1 Then
                'Actualizamos el DataSet con el Id_Organismo para posteriormente seguir trabajando con el
                'y, si lo hubiese, insertar los datos relacionados con él
                m_dSetOrganismo.Tables(0).Rows.Item(0).Item(CAMPO_ID_ENTIDAD) = iResultadoInsercion
                ' The id is written back and accepted, and m_iIdEntidadSeguro takes it so
                ' WinButtonAceptar_Click inserts the policy against it.
                m_dSetOrganismo.AcceptChanges()
                m_iIdEntidadSeguro = iResultadoInsercion
                GuardarNuevoOrganismo = True
            Else
                m_dSetOrganismo.RejectChanges()
                m_dSetOrganismo.Dispose()
                m_dSetOrganismo = Nothing
                ' On failure the function returns its default False with the id left at 0; the
                ' caller then resets it to -1.
                m_iIdEntidadSeguro = 0
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objOrganismo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Función que guarda los cambios de un organismo ya existente en la BD
    ''' </summary>
    Private Sub GuardarCambios()
        Dim drFila As DataRow
        Dim objOrganismo As Organismo
        Dim bHuboCambios As Boolean

        Try
            m_dSetOrganismo = New DataSet

            'Comprobamos los cambios que ha habido para actualizar
            objOrganismo = New Organismo
            ' Reads the stored organism and writes only when name, type or notes differ, so a
            ' plain confirmation causes no update.
            m_dSetOrganismo = objOrganismo.GetOrganismo(m_iIdEntidadSeguro)

            drFila = m_dSetOrganismo.Tables(0).Rows(0)

            'Comprobamos si han cambiado el nombre o el tipo
            If m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim() <> drFila(CAMPO_NOMBRE) _
                OrElse m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue <> drFila(CAMPO_TIPO_ORGANISMO) Then
                bHuboCambios = True
            Else
                ' A null note on the server and a blank note box count as equal, so that case
                ' leaves bHuboCambios False.
                If IsDBNull(drFila(CAMPO_OBSERVACIONES)) Then
                    If m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim() <> "" Then
                        bHuboCambios = True
                    End If
                Else
                    If m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim() <> drFila(CAMPO_OBSERVACIONES) Then
                        bHuboCambios = True
                    End If
                End If
            End If

            If bHuboCambios Then
                'Cambiamos los datos
                drFila.Item(CAMPO_NOMBRE) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()
                drFila.Item(CAMPO_OBSERVACIONES) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim()
                drFila.Item(CAMPO_TIPO_ORGANISMO) = m_frmMeFormSegurosSociedad.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue

                ' All three fields are written together, and the set is accepted only after
                ' UpdateOrganismo returns.
                objOrganismo.UpdateOrganismo(m_iIdEntidadSeguro, m_dSetOrganismo, EstadoDeUsuario.UsuarioConectado)
                m_dSetOrganismo.AcceptChanges()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            drFila = Nothing
            objOrganismo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Función que calcula los meses cumplidos entre dos fechas
    ''' </summary>
    ''' <param name="dtFechaInicio">Es la fecha de inicio</param>
    ''' <param name="dtFechaFin">Es la fecha de fin</param>
    ''' <returns>Devuelve un entero que es el número de meses de diferencia entre las dos fechas</returns>
    Private Function CalculaMeses(ByVal dtFechaInicio As Date, _
                                    ByVal dtFechaFin As Date) As Integer
        Dim iMeses As Integer

        Try
            ' DateDiff counts month boundaries crossed; from the 20th of one month to the 10th
            ' three months later it gives 3, and since 20 is greater than 10 the result becomes 2
            ' completed months.
            iMeses = DateDiff(DateInterval.Month, dtFechaInicio, dtFechaFin)
            'En caso que el día de inicio sea más que el de fin, el mes no es cumplido entonces disminuiminis uno.
            If dtFechaInicio.Day > dtFechaFin.Day Then iMeses -= 1
            Return iMeses

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Puts the window into its resting state: current-policies view, every panel hidden, grid and
    ''' switches in View mode and all four menus enabled; FormSegurosSociedad_Load may disable two
    ''' menus right after.
    ''' </summary>
    Private Sub InicializarFormulario()
        Try

            ' Checking rbtVigentes here means ConfiguraGrid, later in the same load, filters to
            ' current policies.
            m_frmMeFormSegurosSociedad.rbtVigentes.Checked = True

            m_frmMeFormSegurosSociedad.grpDatos.Visible = False
            m_frmMeFormSegurosSociedad.WinRoundPanel1.Visible = False

            m_frmMeFormSegurosSociedad.grpDatosEliminacion.Visible = False
            m_frmMeFormSegurosSociedad.PanelBusquedaSencilla.Visible = False
            m_frmMeFormSegurosSociedad.UcDatosOrganismo1.Visible = False

            m_frmMeFormSegurosSociedad.GridSeguros.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormSegurosSociedad.rbtVigentes.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormSegurosSociedad.rbtEliminados.ChangeDisplayMode(Gui.DisplayModes.View)

            m_frmMeFormSegurosSociedad.WinMenuEliminarSeguro.Enabled = True
            m_frmMeFormSegurosSociedad.WinMenuNuevoSeguro.Enabled = True
            m_frmMeFormSegurosSociedad.WinMenuRefrescar.Enabled = True
            m_frmMeFormSegurosSociedad.WinMenuIrAFicha.Enabled = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sirve para activar el tooltip 
    ''' </summary>
    ''' <param name="sTipText"></param>
    ''' <param name="oControl"></param>
    Private Sub ActivarTooltip(ByVal sTipText As String, _
                                ByVal oControl As System.Windows.Forms.Control)
        Try
            ' The form's ToolTipBorrado holds one text per control, so a later call on the same
            ' control replaces its text.
            With m_frmMeFormSegurosSociedad.ToolTipBorrado
                .Active = True
                .AutoPopDelay = 10000 '10 segundos
                .SetToolTip(oControl, sTipText)
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CargarTipos()
        Dim oCache As CacheBDCliente

        Try
            ' Fetches the reasons table in the current language only while m_dSetTipos lacks it;
            ' because the set survives reloads, a language change after the first load does not
            ' refetch it.
            If m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja") Is Nothing Then
                oCache = New CacheBDCliente()
                oCache.DameTablaEnIdioma(m_dSetTipos, "Tipos_Arq_SociedadesProfesionales_Motivos_Baja", "Id_Tipo_motivo_Baja", ResourcesPool.ActualLanguage)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CargaComboTiposBorrado()
        Dim drFilas() As DataRow
        Dim dsNew As DataSet
        Try

            If Not (m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja") Is Nothing) Then

                ' Select() with no filter returns every row, and Merge copies them into a new
                ' DataSet, so the combo binds to its own copy rather than the table behind the
                ' grid's Historico combo.
                drFilas = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Select()
                dsNew = New DataSet()
                dsNew.Merge(drFilas, True, MissingSchemaAction.AddWithKey)

                With m_frmMeFormSegurosSociedad.cmbTiposBorrado
                    .DataSource = dsNew
                    .DisplayMember = CAMPO_NOMBRE
                    ' With a DataSet as DataSource the value member is qualified by the table
                    ' name.
                    .ValueMember = "Tipos_Arq_SociedadesProfesionales_Motivos_Baja.Id_Tipo_Motivo_Baja"
                End With
                ' SelectedValue 0 is applied right after binding;
                ' WinButtonAceptarEliminacion_Click accepts any reason whose SelectedIndex is not
                ' -1.
                m_frmMeFormSegurosSociedad.cmbTiposBorrado.SelectedValue() = 0
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Raised by MenuAbrirFichaOrganismo so the host shows the organism card; bTieneHijos is passed
    ''' as True.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

End Class
