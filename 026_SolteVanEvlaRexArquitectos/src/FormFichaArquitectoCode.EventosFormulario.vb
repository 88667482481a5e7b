' Handler bodies for the architect record form, which is reached through
' m_frmMeFormFichaArquitecto. The handlers switch panels and the shown membership number, reload
' controls on a language change, save or cancel edits, show photo and signature viewers, list
' related files or documents, and step to the next or previous member. They share the
' m_bLanzarEventos flag: code that fills controls sets it to False so the type and check box
' handlers cannot overwrite the number text. IdColegiado decides whether a record is new (zero) or
' existing, and several methods branch on it. Every method logs an unexpected exception remotely
' and rethrows it as a LogSavedException.
Imports System.Windows.Forms
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing.Color
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.UtilityForms
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Drawing
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormFichaArquitectoCode

#Region " Variables de instancia "

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Width and height given to FormFoto when UcDatosPersona1_WinPictureBox_Click enlarges the
    ''' member photo.
    ''' </summary>
    Private Const ITAMAÑOFOTOX As Integer = 224
    Private Const ITAMAÑOFOTOY As Integer = 296
    ''' <summary>
    ''' Width and height given to FormFoto when the signature is enlarged.
    ''' </summary>
    Private Const ITAMAÑOFIRMAX As Integer = 406
    Private Const ITAMAÑOFIRMAY As Integer = 196

    'Keys de las propiedades a establecer al formulario
    'Constantes de la tabla Colegiados

#End Region

#Region " Métodos de formulario "

#End Region

#Region " Métodos high level "


    ''' <summary>
    ''' Runs only when both m_bLanzarEventos and m_bYaCambioModoView are True. Combo value 1 shows
    ''' the person panel with m_iIdColegiado. Values 2, 3 and 4 show the organisation panel with the
    ''' matching company number. Any other value leaves panel visibility and number text unchanged.
    ''' </summary>
    Friend Sub WinComboBoxTipoColegiado_SelectedValueChanged()
        Try
            'Cambiamos el número de colegiado del control winTextBoxNumColegiado a mostrar en funcion del tipo de colegiado seleccionado en el ComboBox
            If m_bLanzarEventos Then
                If m_bYaCambioModoView Then
                    ' SelectedValue is an Object, so it is compared with the literals 1 to 4
                    ' rather than with the TiposColegiados constants used in
                    ' WinCheckBoxHabilitado_CheckedChanged.
                    If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 1 Then
                        Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = False
                        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible = True
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiado
                    ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 2 Then
                        Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = True
                        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible = False
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoSociedad
                    ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 3 Then
                        Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = True
                        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible = False
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoSociedadProfesional
                    ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 4 Then
                        Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = True
                        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible = False
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoSociedadMultidisciplinar
                    End If
                    ' This check runs after the type branch, so a ticked WinCheckBoxHabilitado
                    ' replaces whatever that branch wrote. For example, type 3 with the box ticked
                    ' ends up showing m_iIdColegiadoHabilitado, not
                    ' m_iIdColegiadoSociedadProfesional.
                    If Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoHabilitado
                    End If
                End If
            End If
        Catch logError As LogSavedException
            ' An exception that is already logged passes through unchanged, so it is not written
            ' to the remote log a second time here.
            Throw logError
        Catch ex As Exception
            ' Any other exception is logged once and then replaced by a LogSavedException, so
            ' callers further up only rethrow it.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Picks the number shown in WinTextBoxNumColegiado from three inputs: whether the record
    ''' exists, the stored enabled state, and the new check box state. Here the type combo only
    ''' separates Arquitectos, which gets m_iIdColegiado, from every other type, which gets
    ''' m_iIdColegiadoSociedad. The type handler, by contrast, has a separate number for types 3 and
    ''' 4.
    ''' </summary>
    Friend Sub WinCheckBoxHabilitado_CheckedChanged()
        Try
            If m_bLanzarEventos Then
                ' For an existing record this branch reads row 0 of TABLA_COLEGIADOS, so
                ' m_dSetColegiado must already hold the loaded record.
                If Me.m_frmMeFormFichaArquitecto.IdColegiado <> 0 Then
                    'Obtenemos el estado de la check del colegiado mostrado, read-mode o write-mode
                    If Me.m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0).Item(CAMPO_HABILITADO) = ComponentesDeServidor.Constantes.TiposHabilitados.Habilitado Then
                        If Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                            'Colegiado No habilitado mostrado
                            Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoHabilitado
                        Else
                            'Colegiado habilitado mostrado
                            Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoMostrado
                        End If
                    Else
                        ' The stored record is not enabled, so the mapping changes: ticking shows
                        ' m_iIdColegiadoMostrado, and unticking falls back to the type-based
                        ' number.
                        If Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                            'Colegiado habilitado mostrado
                            Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoMostrado
                        Else
                            If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                                'Colegiado No habilitado mostrado
                                Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiado
                            Else
                                'Colegiado No habilitado mostrado
                                Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoSociedad
                            End If
                        End If
                    End If
                Else
                    ' New record (IdColegiado is zero): no stored row is read. The box alone
                    ' chooses between m_iIdColegiadoHabilitado and the type-based number.
                    If Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                        'Colegiado No habilitado mostrado
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoHabilitado
                    Else
                        If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                            'Colegiado No habilitado mostrado
                            Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiado
                        Else
                            'Colegiado No habilitado mostrado
                            Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = Me.m_iIdColegiadoSociedad
                        End If
                    End If
                End If
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Combos and control values are reloaded only when the language differs from
    ''' m_iCurrentLanguage or nothing has been loaded yet. On the first call m_bLenguajeCargado is
    ''' False, so the reload runs even if the languages match. Form properties, view mode, images,
    ''' age and the suspension check run on every call.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                'Cargar combos
                Me.m_bLanzarEventos = False
                CargarCombosDeTipos()
                ' A Nothing data set means no record is loaded, so only the combos are filled.
                If Not Me.m_dSetColegiado Is Nothing Then 'El colegiado no es nuevo
                    'Carga los datos del colegiado en los controles
                    SeleccionarValoresControles()
                End If
                ' Events are re-enabled only after the reload. Recording the language means a
                ' later call with the same ResourcesPool.ActualLanguage skips the reload.
                Me.m_bLanzarEventos = True
                m_bLenguajeCargado = True
                Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If

            ' Only a positive id counts as existing. Zero or a negative id gets the KEY_NUEVO
            ' properties.
            If Me.m_frmMeFormFichaArquitecto.IdColegiado > 0 Then
                EstablecerPropiedadesFormulario(KEY_EXISTENTE)
            Else
                EstablecerPropiedadesFormulario(KEY_NUEVO)
            End If

            ' ChangeDisplayMode is called with the mode the form already has, so the view-mode
            ' settings are applied again after the controls were reloaded above.
            If Me.m_frmMeFormFichaArquitecto.DisplayMode = DisplayModes.View Then
                Me.m_frmMeFormFichaArquitecto.ChangeDisplayMode(Gui.DisplayModes.View)
            End If

            ' Photo and signature are loaded only in read mode. The signature is skipped under
            ' TORNERA.
            If Me.m_frmMeFormFichaArquitecto.DisplayMode = DisplayModes.View Then
                'mostrar imagen
                CargarFotoColegiado()
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    'mostrar firma
                    CargarFirmaColegiado()
                End If
            End If


            ' The age is computed only when a record's data set is loaded. A new record has
            ' nothing to compute from.
            If Not Me.m_dSetColegiado Is Nothing Then
                Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.CalcularValorDeEdad()
            End If
            ' Runs on every call, including when the language reload was skipped.
            ComprobarSuspensionYSanciones()

        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Existing record: validate, save, return to View and lock the panel. New record: validate and
    ''' insert. Only a successful insert leads to Refrescar and the switch to the KEY_EXISTENTE
    ''' properties. A failed insert leaves the form as a new record.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Try
            If Me.m_frmMeFormFichaArquitecto.IdColegiado <> 0 Then
                If ComprobarCamposObligatorios() Then

                    GuardarCambios()
                    ''cambiamos el controlbox del formulario
                    Me.m_frmMeFormFichaArquitecto.SuspendLayout()
                    Me.m_frmMeFormFichaArquitecto.ChangeDisplayMode(Gui.DisplayModes.View)
                    Me.m_frmMeFormFichaArquitecto.ResumeLayout()
                    ' The panel is disabled in View. ChangeDisplayMode(Edit) below enables it
                    ' again.
                    Me.m_frmMeFormFichaArquitecto.WinRoundPanel1.Enabled = False
                End If
            Else
                If ComprobarCamposObligatorios() Then
                    If GuardarNuevoColegiado() Then
                        Refrescar()
                        EstablecerPropiedadesFormulario(KEY_EXISTENTE)
                    End If

                End If
            End If

            ' Runs after either branch. Only WinMenuImprimirSobres is tested for Nothing, so
            ' WinMenuImprimirEtiquetas is assumed to exist whenever it does.
            If Not Me.m_frmMeFormFichaArquitecto.WinMenuImprimirSobres Is Nothing Then
                Me.m_frmMeFormFichaArquitecto.WinMenuImprimirSobres.Enabled = True
                Me.m_frmMeFormFichaArquitecto.WinMenuImprimirEtiquetas.Enabled = True
            End If

        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub Activated()
        Try
            ' Para el estudio siempre esta en modo WriteMode, por lo tanto no lanza el evento de ActivatedFichaBase
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' Under TORNERA, OcultarInfoTorneRa runs on every activation. The suspension check
                ' below runs whether TORNERA is set or not.
                OcultarInfoTorneRa()
            End If
            ComprobarSuspensionYSanciones()
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Existing record: the controls are reloaded with events suppressed and the form returns to
    ''' View with the panel locked. New record: there is nothing to restore, so the form is closed
    ''' and disposed.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            If Me.m_frmMeFormFichaArquitecto.IdColegiado <> 0 Then
                m_bLanzarEventos = False
                ' The colegiado data set is loaded back into the controls while m_bLanzarEventos
                ' is False, so the type and check box handlers do not fire during the reload.
                CargarDataSetColegiadoEnControles(False)
                m_bLanzarEventos = True
                'cambiamos el controlbox del formulario
                Me.m_frmMeFormFichaArquitecto.SuspendLayout()
                Me.m_frmMeFormFichaArquitecto.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.ResumeLayout()
                Me.m_frmMeFormFichaArquitecto.WinRoundPanel1.Enabled = False
            Else
                Me.m_frmMeFormFichaArquitecto.Close()
                Me.m_frmMeFormFichaArquitecto.Dispose()
                ' After this line the form reference is Nothing, so no other method of this
                ' instance can use it.
                Me.m_frmMeFormFichaArquitecto = Nothing
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing until a photo bitmap is loaded. For example, in Edit mode ChangeLanguage does
    ''' not call CargarFotoColegiado.
    ''' </summary>
    Friend Sub UcDatosPersona1_WinPictureBox_Click()
        Try
            If Not Me.m_bitmapFotoColegiado Is Nothing Then
                ' Using disposes the dialog once ShowDialog returns.
                Using frm As New FormFoto(Me.m_bitmapFotoColegiado, ITAMAÑOFOTOX, ITAMAÑOFOTOY, False)
                frm.ApplyStyle(Constantes.oEstilo)
                frm.ShowDialog()
                End Using
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no signature bitmap is loaded, for example under TORNERA when
    ''' ChangeLanguage skips loading it.
    ''' </summary>
    Friend Sub UcDatosPersona1_WinPictureBoxFirma_Click()
        Try
            If Not Me.m_bitmapFirmaColegiado Is Nothing Then
                ' Same viewer as for the photo, but with the signature size constants and a final
                ' argument of True instead of False.
                Using frm As New FormFoto(Me.m_bitmapFirmaColegiado, ITAMAÑOFIRMAX, ITAMAÑOFIRMAY, True)
                frm.ApplyStyle(Constantes.oEstilo)
                frm.ShowDialog()
                End Using
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Only Edit does anything here. Any other mode leaves the controls as they are, and
    ''' WinButtonAceptar_Click and WinButtonCancelar_Click disable the panel when they return to
    ''' View.
    ''' </summary>
    Friend Sub ChangeDisplayMode(ByVal iMode As DisplayModes)

        Try
            If (iMode = DisplayModes.Edit) Then
                ' The enabled, leave, situation, state, payment status and collection controls
                ' stay read-only even while the rest of the record is edited.
                Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.ChangeDisplayMode(DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.WinComboBoxBajas.ChangeDisplayMode(DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.WinComboBoxSituacion.ChangeDisplayMode(DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.WinComboBoxEstado.ChangeDisplayMode(DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.ChangeDisplayMode(DisplayModes.View)
                Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.ChangeDisplayMode(DisplayModes.View)
                ' The delegation combo is locked only for an existing record (id above zero), so a
                ' new record can still choose its delegation.
                If Me.m_frmMeFormFichaArquitecto.IdColegiado > 0 Then
                    Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.ChangeDisplayMode(DisplayModes.View)
                End If
                'Se establece el panel como habilitado en modo edición
                Me.m_frmMeFormFichaArquitecto.WinRoundPanel1.Enabled = True
            End If

        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Needs a nonzero IdEntidad. The first page is fetched along with the total count. No match
    ''' shows a message. Exactly one match goes straight to LevantarElementosSeleccionados. Two or
    ''' more open a paged FormResultados.
    ''' </summary>
    Friend Sub MenuVerExpedientes()
        Dim dtResultados As DataTable = Nothing
        ' Starts at -1. Together with eOrdenAplicado it receives the ordering the query applied,
        ' which is handed to the results grid.
        Dim iColumnaOrdenacion As Integer = -1
        Dim iNumRegistrosBusqueda As Integer
        Dim eOrdenAplicado As DataOrdering
        Dim arrDatosExpedientes As ArrayList
        Dim oFiltroPredefinido As FiltrosPredefinidosServidor = Nothing
        Dim sFiltroConsultaExp As String
        Try
            If Me.m_frmMeFormFichaArquitecto.IdEntidad <> 0 Then
                oFiltroPredefinido = New FiltrosPredefinidosServidor()
                sFiltroConsultaExp = Me.DameFiltroConsultaExp() 'filtro de expedientes
                'sacamos 'cuentaresultadospaginados' y un datatable en modo resumen con esa consulta
                dtResultados = oFiltroPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion _
                (iNumRegistrosBusqueda, TiposEntidadesBuscables.Expedientes, sFiltroConsultaExp, NUMERO_REGISTROS_POR_PAGINA, _
                1, ResourcesPool.ActualLanguage, iColumnaOrdenacion, eOrdenAplicado, -1, True, True)

                ' iNumRegistrosBusqueda is the total match count returned with the first page. It
                ' is not the number of rows in dtResultados.
                If iNumRegistrosBusqueda > 0 Then
                    If iNumRegistrosBusqueda = 1 Then
                        arrDatosExpedientes = New ArrayList(1)
                        ' With a count of 1, row 0 of the first page is the only match. It is
                        ' wrapped in a list because LevantarElementosSeleccionados takes a list of
                        ' rows.
                        arrDatosExpedientes.Add(dtResultados.Rows(0))
                        'levantamos el elemento a select
                        Me.m_frmMeFormFichaArquitecto.LevantarElementosSeleccionados(TiposEntidadesBuscables.Expedientes, arrDatosExpedientes)
                    Else
                        Dim frm As New FormResultados 'formulario de resultados de consulta

                        'el frm resultados tiene unos parametros reservados para ordenar, solo hay que establecerlo
                        frm.oWinPaginationDataGrid.OrderingColumn = iColumnaOrdenacion
                        ' Giving the grid the same column and direction as the first query keeps
                        ' that order when the paging handlers fetch further pages.
                        frm.oWinPaginationDataGrid.OrderingDirection = eOrdenAplicado

                        'al formulario le pasamos los parametros para que repita la consulta
                        frm.Consulta = sFiltroConsultaExp
                        ' con la tabla obtenida de la consulta bindeamos el datagrid
                        frm.buttonSelect.Visible = False 'para que no aparezca el boton de seleccionar
                        frm.buttonSearch.Visible = False 'para que no aparezca el boton de buscar
                        frm.EntidadABuscar = TiposEntidadesBuscables.Expedientes
                        frm.TabbedForm = True 'para que no se le actualice el editor 
                        frm.MultipleSelection = False 'no permito multiselccion, de momento
                        ' The total count, not dtResultados.Rows.Count, so the grid can show the
                        ' correct number of pages.
                        frm.oWinPaginationDataGrid.RegisterCount = iNumRegistrosBusqueda '(para informar el datatable)

                        'columnas primarias
                        frm.BasicColumns = frm.DameColumnasBasicas(dtResultados, TiposEntidadesBuscables.Expedientes)
                        'adjudicamos el manejador del evento que nos envia niColegiado
                        AddHandler frm.DataSelected, AddressOf Me.m_frmMeFormFichaArquitecto.LevantarElementosSeleccionados
                        '//añadimos el manejador del evento clickbutton del datagrid, para repaginar
                        AddHandler frm.PreviousPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                        ' The shared Utilidades handlers do the paging, printing and reordering
                        ' for this form, using the Consulta and ordering values set above.
                        AddHandler frm.NextPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                        AddHandler frm.BeforePrintPreview, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_BeforePrint
                        AddHandler frm.BeforePrint, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_BeforePrint
                        AddHandler frm.OrderByColumn, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_OrderByColumn
                        'añadimos el resultado de la consulta en el datasource del datagrid
                        frm.Bind(dtResultados)

                        'por defecto ocultamos la columna de tipo entidad
                        frm.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                        'establecemos el keyResource del texto cuando se destapa la forma
                        frm.ResourceKeyForText = "TextBusquedaExp"
                        ' Only the columns from DameColumnasBasicas are shown.
                        frm.ShowBasicColumnsOnly()
                        frm.RowsPerPage = NUMERO_REGISTROS_POR_PAGINA
                        ' The results form is not shown modally here. It is passed to the host
                        ' form's OnFormShow.
                        Me.m_frmMeFormFichaArquitecto.OnFormShow(frm, True)
                    End If
                Else
                    ' A count of zero means this architect has no files, so only a message is
                    ' shown.
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenExpDeArquitecto"))
                End If
            Else
                ' With no entity id there is nothing to filter on, so no query is run.
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clears the local reference whether the method succeeded or threw.
            If Not oFiltroPredefinido Is Nothing Then oFiltroPredefinido = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Works like MenuVerExpedientes but for documents and their filter. Unlike that method, it
    ''' runs the query without checking IdEntidad.
    ''' </summary>
    Friend Sub MenuVerDocumentos()
        Dim dtResultados As DataTable = Nothing ' El dataTable a pasar al formulario de resultados de documentos
        Dim iColumnaOrdenacion As Integer = -1
        Dim iNumRegistrosBusqueda As Integer
        Dim eOrdenAplicado As DataOrdering
        Dim arrDatosDocumentos As Collections.ArrayList
        Dim oFiltroPredefinido As FiltrosPredefinidosServidor = Nothing
        Dim sFiltroConsultaDoc As String

        Try
            oFiltroPredefinido = New FiltrosPredefinidosServidor()
            sFiltroConsultaDoc = DameFiltroConsultaDoc() 'filtro de documentos
            'sacamos 'cuentaresultadospaginados' y un datatable en modo resumen con esa consulta
            dtResultados = oFiltroPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion _
            (iNumRegistrosBusqueda, TiposEntidadesBuscables.Documentos, sFiltroConsultaDoc, NUMERO_REGISTROS_POR_PAGINA, _
            1, ResourcesPool.ActualLanguage, iColumnaOrdenacion, eOrdenAplicado, 0, True, True)

            ' Zero matches shows a message, one match is raised directly, and more than one opens
            ' the paged results form.
            If iNumRegistrosBusqueda > 0 Then
                If iNumRegistrosBusqueda = 1 Then
                    arrDatosDocumentos = New ArrayList(1)
                    ' The only match is row 0 of the first page, wrapped in a list for
                    ' LevantarElementosSeleccionados.
                    arrDatosDocumentos.Add(dtResultados.Rows(0))
                    'levantamos el elemento a select
                    Me.m_frmMeFormFichaArquitecto.LevantarElementosSeleccionados(TiposEntidadesBuscables.Documentos, arrDatosDocumentos)
                Else
                    Dim frm As New FormResultados 'formulario de resultados de consulta

                    'el frm resultados tiene unos parametros reservados para ordenar, solo hay que establecerlo
                    frm.oWinPaginationDataGrid.OrderingColumn = iColumnaOrdenacion
                    ' The query's ordering is carried into the grid so that later pages keep it.
                    frm.oWinPaginationDataGrid.OrderingDirection = eOrdenAplicado

                    'al formulario le pasamos los parametros para que repita la consulta
                    frm.Consulta = sFiltroConsultaDoc
                    ' con la tabla obtenida de la consulta bindeamos el datagrid
                    frm.buttonSelect.Visible = False 'para que no aparezca el boton de seleccionar
                    frm.buttonSearch.Visible = False 'para que no aparezca el boton de buscar
                    frm.EntidadABuscar = TiposEntidadesBuscables.Documentos
                    frm.TabbedForm = True 'para que no se le actualice el editor 
                    frm.MultipleSelection = False 'no permito multiselccion, de momento
                    ' The total match count, used by the grid for paging.
                    frm.oWinPaginationDataGrid.RegisterCount = iNumRegistrosBusqueda '(para informar el datatable)

                    'columnas primarias
                    frm.BasicColumns = frm.DameColumnasBasicas(dtResultados, TiposEntidadesBuscables.Documentos)
                    'adjudicamos el manejador del evento que nos envia niColegiado
                    AddHandler frm.DataSelected, AddressOf Me.m_frmMeFormFichaArquitecto.LevantarElementosSeleccionados
                    '//añadimos el manejador del evento clickbutton del datagrid, para repaginar
                    AddHandler frm.PreviousPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                    ' Paging, printing and reordering go through the shared Utilidades handlers,
                    ' which run Consulta again.
                    AddHandler frm.NextPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                    AddHandler frm.BeforePrintPreview, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler frm.BeforePrint, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_BeforePrint
                    AddHandler frm.OrderByColumn, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_OrderByColumn
                    'añadimos el resultado de la consulta en el datasource del datagrid
                    frm.Bind(dtResultados)

                    'por defecto ocultamos la columna de tipo entidad
                    frm.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    'establecemos el keyResource del texto cuando se destapa la forma
                    frm.ResourceKeyForText = "TextBusquedaDoc"
                    frm.ShowBasicColumnsOnly()
                    ' Here RowsPerPage is set after the form is passed to OnFormShow.
                    Me.m_frmMeFormFichaArquitecto.OnFormShow(frm, True)
                    frm.RowsPerPage = NUMERO_REGISTROS_POR_PAGINA
                End If
            Else
                ' No documents matched, so only a message is shown.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenDocDePersona"))
            End If

        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clears the local reference on every exit path.
            If Not oFiltroPredefinido Is Nothing Then oFiltroPredefinido = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Arquitecto.CompruebaColegiadoSiguiente returns -1 when there is no next member. In that case
    ''' the current record stays shown and a message appears.
    ''' </summary>
    Friend Sub NextColegiado()
        Try
            Dim iIDColegiadoNext As Integer
            Dim arquitecto As New Arquitecto
            iIDColegiadoNext = arquitecto.CompruebaColegiadoSiguiente(Me.m_frmMeFormFichaArquitecto.IdColegiado)
            If iIDColegiadoNext <> -1 Then
                ' The id changes before Refrescar and the KEY_EXISTENTE setup. This is the same
                ' order used after a new record is saved in WinButtonAceptar_Click.
                Me.m_frmMeFormFichaArquitecto.IdColegiado = iIDColegiadoNext
                Refrescar()
                EstablecerPropiedadesFormulario(KEY_EXISTENTE)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors NextColegiado using CompruebaColegiadoAnterior, where -1 means there is no previous
    ''' member.
    ''' </summary>
    Friend Sub PreviousColegiado()
        Try
            Dim iIDColegiadoPrev As Integer
            Dim arquitecto As New Arquitecto
            iIDColegiadoPrev = arquitecto.CompruebaColegiadoAnterior(Me.m_frmMeFormFichaArquitecto.IdColegiado)
            If iIDColegiadoPrev <> -1 Then
                ' The new id is assigned first, then the form is refreshed and given the
                ' existing-record properties.
                Me.m_frmMeFormFichaArquitecto.IdColegiado = iIDColegiadoPrev
                Refrescar()
                EstablecerPropiedadesFormulario(KEY_EXISTENTE)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch logError As LogSavedException
            Throw logError
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
