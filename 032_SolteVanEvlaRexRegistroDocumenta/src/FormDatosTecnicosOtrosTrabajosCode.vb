' Drives the technical-data and fee screen for an "other works" document. It reads the document's
' saved job, grid parameters, fees, technical data and status flags from the server into one
' DataSet, and loads lookup tables for the current language from a client cache. For the selected
' job it loads a grid template whose formula cell yields the recommended fee. Load and refresh run
' a chain of steps in which each step uses state set by the one before: clear the previous job,
' read the document, load the lookups, read the flags, fill the controls, then load the template.
' Saving copies the grid, fees and technical data back into the DataSet rows and sends the whole
' set in one call, while m_bLanzarEvento and m_bEditado keep the combo and grid handlers from
' reacting to changes the code makes itself. Most methods log unexpected exceptions remotely and
' rethrow them as LogSavedException, and let an already logged LogSavedException pass through
' unchanged.
Imports System.Text
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports Gui.Reports
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.RegistroDocumental.formDatosTecnicosEdificacion
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Syncfusion.Windows.Forms.Grid

Public Class FormDatosTecnicosOtrosTrabajosCode

#Region " Variables privadas"

    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_iIdTituloDocumento As Integer
    Friend m_IdExpediente As Integer
    Friend m_IdDocumento As Integer
    Friend m_iIdTipoFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
    Friend m_iIdEnvioCompleto As Integer
    Friend m_iIdTipoTrabajoDocumento As Integer
    Friend m_iIdDelegacionTramite As Integer
    Friend m_dtFechaEntrada As DateTime
    Private m_iIdMotivo As Integer
    ''' <summary>
    ''' Job currently shown; ID_TRABAJO_EMPTY (-1) means none. CargarTrabajo changes it only after
    ''' the job's template has loaded, so after a failed load it still names the previous job.
    ''' CambioComboTrabajos and buttonCancelar_Click compare the combo selection against this value.
    ''' </summary>
    Private m_iIdTrabajo As Integer
    ''' <summary>
    ''' When True, the recommended and final boxes hold a price (columns Precio and Precio_Final)
    ''' and the reference and final fee columns are stored as DBNull. When False it is the other way
    ''' round. It is set from the calcula_precio column for the job and title, starts True, and
    ''' ResetForm sets it back to True.
    ''' </summary>
    Private m_bCalculaPrecioyNoBases As Boolean = True
    ''' <summary>
    ''' Read from the Baremacion_Confirmacion table, and set True after a confirmation here or False
    ''' after a deletion. It decides whether the confirm menu item is enabled and whether the
    ''' confirmation label shows.
    ''' </summary>
    Private m_bBaremacionConfirmada As Boolean
    ''' <summary>
    ''' Set when the Baremacion_Conceptos_Cobrados table reports the document as charged. Editing,
    ''' manual fees and deletion then need an extra Yes or are refused.
    ''' </summary>
    Private m_bDocumentoCobrado As Boolean
    Private m_bDocumentoTramitado As Boolean
    Private m_WXPContextMenuGroup As WinXPContextMenuGroup
    Private m_oFrm As FormDatosTecnicosOtrosTrabajos
    Private m_oCache As CacheBDCliente
    ''' <summary>
    ''' Lookup tables in the current language, rebuilt by CargarTipos. Job-specific tables
    ''' (TIPOS_PARAMETROS and the per-parameter interval tables) are added and removed as jobs
    ''' change.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Number of parameters defined for the job in the lookup data. ComprobarValidezPlantilla
    ''' requires the template to declare the same number.
    ''' </summary>
    Private m_iNumParametrosFromCache As Integer
    ''' <summary>
    ''' Document data from the server: saved job, parameters, fees, technical data and several
    ''' status tables. Edits go into its rows, and the whole set is sent on save.
    ''' </summary>
    Private m_dSet As DataSet
    ''' <summary>
    ''' Template configuration read from columns 1 to 4 of the loaded grid: parameter id, target
    ''' row, target column and cell type, one row per template line.
    ''' </summary>
    Private m_dTableConfig As DataTable
    ''' <summary>
    ''' One less than the number of rows in m_dTableConfig. Example: five configuration rows give 4.
    ''' The parameter loops then visit rows 0 to 3, while DameCeldaGridHonorarios scans rows 0 to 4.
    ''' </summary>
    Private m_iNumParametrosFromPlantilla As Integer
    ''' <summary>
    ''' Grid cell holding the fee formula. DameCeldaGridHonorarios takes it from the configuration
    ''' row that has a negative id and the Honorarios cell type.
    ''' </summary>
    Private m_iFilaCeldaHonorarios As Integer
    Private m_iColumnaCeldaHonorarios As Integer
    ''' <summary>
    ''' True only after CargarPlantilla has finished every step. When a selected job leaves it
    ''' False, an error is shown and save is disabled.
    ''' </summary>
    Private m_bPlantillaCargada As Boolean
    ''' <summary>
    ''' Guard for the combo and grid handlers. It is set False while the code itself changes
    ''' controls, so those changes neither reload the job nor copy fees.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    Private m_bHayTrabajo As Boolean
    ''' <summary>
    ''' True when the document has a technical data row. It decides whether a save updates row 0 or
    ''' adds a new row.
    ''' </summary>
    Private m_bHayDatosTecnicos As Boolean
    Private m_sPathPlantilla As String
    Private m_sExtensionPlantilla As String

    Private m_iCurrentLanguage As LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' True only between ModoEdicion and ModoConsulta. While it is set, redrawing the fee cell
    ''' copies its value into the fee boxes.
    ''' </summary>
    Private m_bEditado As Boolean

    ''' <summary>
    ''' Set per document title by the bCompruebaEsObligatorio functions. They become the edition
    ''' modes of the PEM and dwelling boxes, which the mandatory-field check reads.
    ''' </summary>
    Private m_bObligatorioEspecificarPEM As Boolean
    Private m_bObligatorioEspecificarViviendas As Boolean
    Private m_bObligatorioEspecificarViviendasAfectadas As Boolean

    Private m_bDocumentoVisado As Boolean
    Private m_bDocumentoDatosEconomicos As Boolean

    ''' <summary>
    ''' Names of the lookup tables kept in m_dSetTipos. Row filters on them use the joined column
    ''' names, for example Tipos_Baremacion_OtrosTrabajos.Id_Trabajo.
    ''' </summary>
    Private Const TIPOS_BAREMACION_OTROSTRABAJOS As String = "Tipos_Baremacion_OtrosTrabajos"
    Private Const TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS As String = "Tipos_Documento_Titulo_MetodosBaremacion_OtrosTrabajos"
    Private Const TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS_VIGENTES As String = "Tipos_Documento_Titulo_MetodosBaremacion_OtrosTrabajos_Vigentes"
    Private Const TIPOS_BAREMACION_OTROSTRABAJOS_PARAMETROS As String = "Tipos_Baremacion_OtrosTrabajos_Parametros"
    Private Const TIPOS_BAREMACION_OTROSTRABAJOS_PARAMETROS_INTERVALOS As String = "Tipos_Baremacion_OtrosTrabajos_Parametros_Intervalos"
    Private Const TIPOS_MOTIVOS_HONORARIOS_MANUALES As String = "Tipos_Baremacion_Motivos_Honorarios_Manuales"
    Private Const TIPOS_BAREMACION_OTROSTRABAJOS_PARAMETROS_IDIOMAS As String = "Tipos_Baremacion_OtrosTrabajos_Parametros_Idiomas"
    Private Const TIPOS_PARAMETROS As String = "Tipos_Parametros"
    Private Const TIPOS_PARAMETROS_INTERVALOS As String = "Tipos_Parametros_Intervalos"

    Private Const ID_TRABAJO As String = "Id_Trabajo"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_PARAMETRO As String = "Id_Parametro"
    Private Const VALOR As String = "Valor"
    Private Const ID_MOTIVO As String = "Id_Motivo"
    Private Const PEM As String = "PEM"
    Private Const NUMERO_VIVIENDAS As String = "Numero_Viviendas"
    Private Const NUMERO_VIVIENDAS_AFECTADAS As String = "Numero_Viviendas_Afectadas"

    ''' <summary>
    ''' Marks "no job". It is also compared against m_iIdTituloDocumento, which
    ''' DameDocumentoOtrosTrabajosDatosTecnicos sets to -1 when the document has no title.
    ''' </summary>
    Private Const ID_TRABAJO_EMPTY As Integer = -1
    ''' <summary>
    ''' Motive id written to a new fee row when no motive is selected.
    ''' </summary>
    Private Const ID_MOTIVO_EMPTY As Integer = 0
    Private Const NUMERO_COLUMNAS_CONFIG_PLANTILLA As Integer = 4
    ''' <summary>
    ''' Two decimals with digit grouping; for example 1234.5 shows as 1,234.50 in a culture that
    ''' groups with commas and uses a dot for decimals.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    ''' <summary>
    ''' Configuration keys that hold comma-separated title ids; the three bCompruebaEsObligatorio
    ''' functions read one list each.
    ''' </summary>
    Private Const TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO As String = "TiposDocumentosPemNoObligatorio"
    Private Const TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS As String = "TiposDocumentosViviendasObligatorias"
    Private Const TIPOS_DOCUMENTOS_VIVIENDAS_AFECTADAS_OBLIGATORIAS As String = "TiposDocumentosViviendasAfectadasObligatorias"

#Region "enum"
    ''' <summary>
    ''' Cell kinds as numbered in column 4 of a template: 0 Textbox, 1 ComboBox, 2 Honorarios. Grid
    ''' text and configuration values are compared with these numbers, so a template must use them.
    ''' </summary>
    Private Enum TipoCelda
        Textbox
        ComboBox
        Honorarios
    End Enum

    ''' <summary>
    ''' Column positions in m_dTableConfig. In the template grid each lies one column further right,
    ''' hence the + 1 when the cell type is read from the grid.
    ''' </summary>
    Private Enum ColConfigGridPlantilla
        parametro
        parametro_row
        parametro_col
        parametro_celltype
    End Enum
#End Region

#Region "MY-MESSAGES"
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    Private Const m_MESSAGE_SAVE_CHANGES_ERROR_KEY As String = "TextMessageSaveChangesError"
    Private Const m_MESSAGE_TEMPLATE_ERROR As String = "TextMessageTemplateError"
    Private Const m_MESSAGE_CHANGE_TEMPLATE As String = "TextMessageOtrosTrabajosChangeTemplate"

    Private Const m_MESSAGE_BAREMACION_CONFIRMADA As String = "TextMessageBaremacionConfirmada"
    Private Const m_MESSAGE_BAREMACION_ELIMINAR As String = "TextMessageBaremacionEliminar"
    Private Const m_MESSAGE_BAREMACION_ELIMINADA As String = "TextMessageBaremacionEliminada"
    Private Const m_MESSAGE_CONFIRMAR_BAREMACION As String = "TextMessageConfirmarBaremacionPreguntar"

    Private Const m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO As String = "TextMessageBaremacionDocumentoCobrado"
    Private Const m_MESSAGE_BAREMACION_DOCUMENTO_TRAMITADO As String = "TextMessageBaremacionDocumentoTramitado"

#End Region


#End Region

#Region " Constructor y eventos "

    ''' <summary>
    ''' Asks the host to show another form; every raise in this class passes True as the second
    ''' argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Binds to the form it drives and names it "Bar. Otros." followed by the file code. No data is
    ''' read here; that happens in FormDatosTecnicosOtrosTrabajos_Load.
    ''' </summary>
    Public Sub New(ByRef frmDatosTecnicosOtrosTrabajos As FormDatosTecnicosOtrosTrabajos)
        MyBase.New()
        Try
            m_oFrm = frmDatosTecnicosOtrosTrabajos
            m_oFrm.FormId = "Bar. Otros." & m_oFrm.ExpedienteCodigo
            m_iIdTrabajo = ID_TRABAJO_EMPTY
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
            m_oCache = New CacheBDCliente()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Métodos friend"

    ''' <summary>
    ''' Rereads everything from the server in the same order as the first load. The template path,
    ''' the button layout and the form height set on first load are kept.
    ''' </summary>
    Friend Sub MenuRefrescar()
        Try
            m_bLanzarEvento = False
            ' As in Load, the previous job's rows and grid are cleared before the document is read
            ' again, so its saved parameter values stay.
            OperacionesPreviasCambioTrabajo()
            ' Must come before CargarTipos: it sets the title id and entry date that the
            ' title-specific job query uses.
            DameDocumentoOtrosTrabajosDatosTecnicos()
            CargarTipos()
            ' Reads the confirmation, visado and economic-data flags from the freshly read m_dSet.
            ComprobarConfirmacionBaremacion()
            CargaComboConMetodosBaremacion()
            ' Needs the title-specific job table loaded by CargarTipos, and must run before
            ' RellenarFormControles so that the fee boxes read the price columns or the fee
            ' columns.
            m_bCalculaPrecioyNoBases = bCompruebaCalculaPrecioYNoBases(m_iIdTrabajo)
            RellenarFormControles()
            CargarTrabajo(m_iIdTrabajo)
            ' A saved job whose template failed to load still shows its data but cannot be saved.
            If m_iIdTrabajo <> ID_TRABAJO_EMPTY Then
                If m_bPlantillaCargada = False Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_TEMPLATE_ERROR))
                    CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
                End If
            End If
            ' ModoConsulta re-enables menu items, so the delegation and HabilitacionMenu
            ' restrictions are applied after it and win.
            ModoConsulta()
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Not PermisosUsuario.TienePermisosEdicionDelegacion(m_oFrm.DelegacionTramite) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If
            HabilitacionMenu()
            m_bLanzarEvento = True
            ' DameDocumentoOtrosTrabajosDatosTecnicos sets Tag to -1 for a job-type-1 document,
            ' and the refreshed form then closes itself.
            If CType(m_oFrm, Form).Tag = "-1" Then
                CType(m_oFrm, Form).Close()
                CType(m_oFrm, Form).Dispose()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the next document of the same file. If there is one, it builds that
    ''' document's technical-data form and raises FormShow; with no next document nothing happens.
    ''' </summary>
    Friend Sub NextDocumento()
        Try
            Dim oDoc As Documento = New Documento()
            Dim dtDocumento As DataTable = oDoc.CompruebaDocumentoSiguienteDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)
            Dim frm As Form
            If dtDocumento.Rows.Count > 0 Then
                ' Only the file code's text before its first comma is passed. A null title id is
                ' passed on as -99, and the last argument is always 0.
                frm = Utilidades.IrADatosTecnicos(CDate((dtDocumento.Rows(0)("fecha_entrada"))), m_iIdExpediente, _
                CInt(dtDocumento.Rows(0)("id_documento")), m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")), _
                CInt(dtDocumento.Rows(0)("id_tipo_trabajo")), CInt(dtDocumento.Rows(0)("id_tratamiento_Formato")), _
                CInt(dtDocumento.Rows(0)("enviocompleto")), _
                CInt(IsNull(dtDocumento.Rows(0)("id_tipo_documento_titulo"), CStr(-99))), _
                CInt(dtDocumento.Rows(0)("id_delegacion_tramite")), 0)
                RaiseEvent FormShow(DirectCast(frm, WinForm), True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same as NextDocumento, but for the document before this one.
    ''' </summary>
    Friend Sub PreviousDocumento()
        Try
            Dim oDoc As Documento = New Documento()
            Dim dtDocumento As DataTable = oDoc.CompruebaDocumentoAnteriorDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)
            Dim frm As Form
            If dtDocumento.Rows.Count > 0 Then
                frm = Utilidades.IrADatosTecnicos(CDate((dtDocumento.Rows(0)("fecha_entrada"))), m_iIdExpediente, _
                 CInt(dtDocumento.Rows(0)("id_documento")), m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")), _
                CInt(dtDocumento.Rows(0)("id_tipo_trabajo")), CInt(dtDocumento.Rows(0)("id_tratamiento_Formato")), _
                CInt(dtDocumento.Rows(0)("enviocompleto")), _
                CInt(IsNull(dtDocumento.Rows(0)("id_tipo_documento_titulo"), CStr(-99))), _
                CInt(dtDocumento.Rows(0)("id_delegacion_tramite")), 0)
                RaiseEvent FormShow(DirectCast(frm, WinForm), True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub FormDatosTecnicosOtrosTrabajos_Load()
        Try
            m_bLanzarEvento = False
            ' The template folder comes from a relative path in the configuration and the
            ' extension from app settings; CargarModeloPlantilla joins them with the template
            ' name.
            m_sPathPlantilla = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("PATHOtrosTrabajosPlantillas")
            m_sExtensionPlantilla = System.Configuration.ConfigurationSettings.AppSettings("ExtensionOtrosTrabajos")
            ' Runs while m_bCalculaPrecioyNoBases still has its initial True. CargarTrabajo calls
            ' it again once the job is known.
            MostrarOcultarPrecioBases()
            ' On first load there is no DataSet or grid yet, so this call in effect only clears
            ' the fee boxes and the motive.
            OperacionesPreviasCambioTrabajo()
            DameDocumentoOtrosTrabajosDatosTecnicos()
            CargarTipos()
            ComprobarConfirmacionBaremacion()
            CargaComboConMetodosBaremacion()
            m_bCalculaPrecioyNoBases = bCompruebaCalculaPrecioYNoBases(m_iIdTrabajo)
            RellenarFormControles()
            CargarTrabajo(m_iIdTrabajo)
            If m_iIdTrabajo <> ID_TRABAJO_EMPTY Then
                If m_bPlantillaCargada = False Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_TEMPLATE_ERROR))
                    CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
                End If
            End If
            ModoConsulta()
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Not PermisosUsuario.TienePermisosEdicionDelegacion(m_oFrm.DelegacionTramite) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If
            HabilitacionMenu()

            ' When the host supplied a before-close action, Finalizar takes Cancel's place and
            ' position so that closing runs that action; otherwise Cancel is shown.
            If Not m_oFrm.m_dlgBeforeCloseAction Is Nothing Then
                CType(m_oFrm.buttonCancelar, WinButton).Visible = False
                CType(m_oFrm.buttonFinalizar, WinButton).Top = CType(m_oFrm.buttonCancelar, WinButton).Top
                CType(m_oFrm.buttonFinalizar, WinButton).Left = CType(m_oFrm.buttonCancelar, WinButton).Left
                CType(m_oFrm.buttonFinalizar, WinButton).Visible = True
            Else
                CType(m_oFrm.buttonFinalizar, WinButton).Visible = False
                CType(m_oFrm.buttonCancelar, WinButton).Visible = True
            End If

            m_bLanzarEvento = True
            ' Sizes the form to end 54 pixels below the fee group.
            CType(m_oFrm, System.Windows.Forms.Form).Height = CType(m_oFrm.groupHonorarios, WinGroupBox).Top + CType(m_oFrm.groupHonorarios, WinGroupBox).Height + 54
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Handles a new combo selection. With no saved job, any selection loads its template. With a
    ''' saved job, a different selection loads the new one, and reselecting the current job reloads
    ''' it only if its template is not loaded. Example: saved job 5 whose template failed, user
    ''' picks 5 again: m_iIdTrabajo is 5 and m_bPlantillaCargada is False, so job 5 is loaded again.
    ''' </summary>
    Friend Sub CambioComboTrabajos()
        Try
            If m_bLanzarEvento = True Then
                If Not m_oFrm.comboTrabajo.SelectedValue Is Nothing Then
                    If m_bHayTrabajo Then
                        If m_iIdTrabajo <> m_oFrm.comboTrabajo.SelectedValue Then
                            ' Blocks re-entry while CambioTrabajo rebuilds the controls, since
                            ' rebuilding can change the combo again.
                            m_bLanzarEvento = False
                            CambioTrabajo(CInt(m_oFrm.comboTrabajo.SelectedValue))
                            m_bLanzarEvento = True
                        ElseIf m_iIdTrabajo = m_oFrm.comboTrabajo.SelectedValue Then
                            If m_bPlantillaCargada = False Then
                                CambioTrabajo(CInt(m_oFrm.comboTrabajo.SelectedValue))
                            End If
                        End If
                    Else
                        CambioTrabajo(CInt(m_oFrm.comboTrabajo.SelectedValue))
                    End If
                End If
            End If
        Catch ex As LogSavedException
            ' A failed job change leaves save disabled.
            CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub buttonGuardar_click()
        Dim oDatosTecnicos As DatosTecnicos
        Dim oDoc As New Documento()
        Try
            ' Proceeds when TORNERA is off, or when the connected user is userwebcall (case
            ' ignored). Otherwise, under TORNERA, it proceeds only when
            ' DameDocumentosEnvioCompleto returns 0 for this document, and in the other cases
            ' shows the complete-submission message.
            If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA _
                   AndAlso EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall") _
                   OrElse SolteVan.ComponentesDeServidor.Constantes.TORNERA And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then
                ' Nothing is written to the DataSet unless every mandatory field is filled.
                If ComprobarCamposObligatorios() Then
                    oDatosTecnicos = New DatosTecnicos()
                    ' The job row, grid parameters, fees and technical data are all placed in
                    ' m_dSet before the single server call that saves them.
                    ActualizarDataSetOtrosTrabajos()
                    ActualizarDataSetParametros()
                    ActualizarDataSetHonorarios()
                    ActualizarDataSetDatosTecnicos()
                    oDatosTecnicos.ActualizaBaremacionOtrosTrabajos(m_dSet, EstadoDeUsuario.UsuarioConectado)
                    ' Marks the saved rows unchanged, so the next save sends only new edits and a
                    ' later RejectChanges returns to this state.
                    m_dSet.AcceptChanges()
                    ' From now on, saves update row 0 of each table instead of adding rows.
                    m_bHayTrabajo = True
                    m_bHayDatosTecnicos = True
                    ModoConsulta()
                    ' Outside TORNERA, an unconfirmed baremation can be confirmed right after
                    ' saving; Yes records the Baremado state on the server.
                    If Not (m_bBaremacionConfirmada) And Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            InsertarEstadoBaremacionConfirmada()
                            MostrarConfirmacionBaremacion(True)
                            m_bBaremacionConfirmada = True
                        End If
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
            End If

        Catch ex As LogSavedException
            ' When the save failed, puts the in-memory rows back to their last accepted state.
            m_dSet.RejectChanges()
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDatosTecnicos = Nothing
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Makes the motive mandatory when the final fee differs from the recommended one. Example:
    ''' recommended 1200.00 and final 1000.00 give Mandatory; both 1200.00 give NotMandatory.
    ''' Non-numeric text leaves the mode unchanged.
    ''' </summary>
    Friend Sub TextBaseFinal_LostFocus()
        Try
            If IsNumeric(m_oFrm.textboxHonorariosFinales.Text) Then
                If m_oFrm.textboxHonorariosFinales.DecimalNumber <> m_oFrm.textboxHonorariosRec.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.Mandatory)
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.NotMandatory)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Drops the DataSets and the cache, closes and disposes the form, and forgets it; no further
    ''' calls on this instance can reach the form.
    ''' </summary>
    Friend Sub CerrarForm()
        Try
            m_oCache = Nothing
            m_dSetTipos = Nothing
            m_dSet = Nothing
            CType(m_oFrm, Form).Close()
            CType(m_oFrm, Form).Dispose()
            m_oFrm = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Called as the grid prepares cells for drawing. Only for the fee cell, with a template
    ''' loaded, events allowed and the form in edit mode, it copies the cell's computed value into
    ''' the recommended and final boxes. A final value typed earlier is replaced whenever that cell
    ''' redraws in edit mode.
    ''' </summary>
    Friend Sub grid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            If m_bPlantillaCargada And m_bLanzarEvento Then
                If CType(e, Syncfusion.Windows.Forms.Grid.GridCellCancelEventArgs).RowIndex = m_iFilaCeldaHonorarios And _
                       CType(e, Syncfusion.Windows.Forms.Grid.GridCellCancelEventArgs).ColIndex = m_iColumnaCeldaHonorarios Then
                    If m_bEditado Then
                        m_oFrm.textboxHonorariosRec.DecimalNumber = DameHonorariosFromGridOtrosTrabajos(m_iFilaCeldaHonorarios, m_iColumnaCeldaHonorarios)
                        m_oFrm.textboxHonorariosFinales.DecimalNumber = m_oFrm.textboxHonorariosRec.DecimalNumber
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub buttonCancelar_Click()
        Try
            ' With a saved job, it reloads when the template is missing or a different job is
            ' loaded. It only refills the grid when the saved job is still loaded. Without a saved
            ' job, it removes the grid.
            If m_bHayTrabajo Then
                If m_bPlantillaCargada = False Then
                    OperacionesPreviasCambioTrabajo()
                    DameDocumentoOtrosTrabajosDatosTecnicos()
                    ' Rereading the document drops unsaved edits. Reselecting the combo afterwards
                    ' finds the job and its template already loaded, so the change handler does
                    ' nothing more.
                    CargarTrabajo(CType(m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO), Integer))
                    m_oFrm.comboTrabajo.SelectedValue = m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO)
                ElseIf m_bPlantillaCargada And m_iIdTrabajo <> m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO) Then
                    OperacionesPreviasCambioTrabajo()
                    DameDocumentoOtrosTrabajosDatosTecnicos()
                    CargarTrabajo(CType(m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO), Integer))
                    m_oFrm.comboTrabajo.SelectedValue = m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO)
                ElseIf m_bPlantillaCargada And m_iIdTrabajo = m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO) Then
                    ' Same job still loaded: only cells that have saved parameter rows are written
                    ' back, and other cells keep what was typed.
                    CargarDatosPlantilla()
                End If
            Else
                ' No saved job: removes the grid of a job that was only chosen during this edit.
                DestruyeGrid()
            End If
            ' Refills the fee and technical-data boxes from m_dSet, which after a reread holds the
            ' saved values.
            RellenarHonorarios()
            RellenarDatosTecnicos()
            ModoConsulta()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the host's before-close action, closes the form, runs its finalizing action, then
    ''' disposes the form. Each delegate is cleared after it runs, so it runs once.
    ''' </summary>
    Friend Sub buttonFinalizar_Click()
        Try
            m_oFrm.Cursor = Cursors.WaitCursor
            If Not m_oFrm.m_dlgBeforeCloseAction Is Nothing Then
                m_oFrm.m_dlgBeforeCloseAction.Invoke()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If
            m_oFrm.Refresh()
            CType(m_oFrm, Form).Close()
            If Not m_oFrm.m_dlgFinalizingAction Is Nothing Then
                m_oFrm.m_dlgFinalizingAction.Invoke()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If
            m_oFrm.Cursor = Cursors.Default
            m_oFrm.Refresh()
            CType(m_oFrm, Form).Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarDatosTecnicosOtrosTrabajos()
        Try
            ' Rereads the document first so that the charged flag is current. A charged document
            ' needs an explicit Yes before edit mode starts.
            DameDocumentoOtrosTrabajosDatosTecnicos()
            Dim bEditar As Boolean = True
            If m_bDocumentoCobrado Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                    bEditar = False
                End If
            End If
            If bEditar Then
                ModoEdicion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEliminarDatosTecnicosOtrosTrabajos()
        Dim oDatosTecnicos As DatosTecnicos
        Try
            ' Deletion needs a saved job on a document that is neither processed nor charged, and
            ' the user's Yes.
            If m_bDocumentoTramitado = False And m_bDocumentoCobrado = False AndAlso m_bHayTrabajo Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_ELIMINAR), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    oDatosTecnicos = New DatosTecnicos()
                    ' Deletes on the server, then clears the local rows and accepts the change so
                    ' they are not sent again as deletions, and resets the controls to "no job".
                    oDatosTecnicos.EliminaBaremacionOtrosTrabajos(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                    ResetDataSetDatosTecnicos()
                    ResetForm()
                    ModoConsulta()
                    MostrarConfirmacionBaremacion(False)
                    m_bBaremacionConfirmada = False
                End If
            Else
                ' When deletion is refused, the charged message takes precedence; otherwise the
                ' processed message is shown only if the baremation is confirmed.
                If m_bDocumentoCobrado Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO))
                ElseIf m_bBaremacionConfirmada Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_TRAMITADO))
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuConfirmarBaremacion()
        Dim oDoc As New Documento()
        Try
            ' After Yes, records the Baremado state on the server, shows the confirmation label
            ' and returns to view mode, which disables the confirm item.
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_BAREMACION), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                oDoc = New Documento()
                oDoc.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, New Object() {EstadoDeUsuario.UsuarioConectado})
                MostrarConfirmacionBaremacion(True)
                m_bBaremacionConfirmada = True
                ModoConsulta()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuHonorariosManuales()
        Try
            Dim bContinuar As Boolean = True
            ' Works only in view mode with a saved job. A charged document asks first.
            If m_oFrm.DisplayMode = DisplayModes.View AndAlso m_bHayTrabajo Then
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        bContinuar = False
                    End If
                End If
                If bContinuar Then
                    m_oFrm.SuspendLayout()
                    ' Outside TORNERA, the final fee, real fee and motive become editable. Under
                    ' TORNERA only the real fee does, and only when fees rather than prices are
                    ' computed.
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        m_oFrm.textboxHonorariosFinales.ChangeDisplayMode(DisplayModes.Edit)
                        m_oFrm.textboxHonorariosReales.ChangeDisplayMode(DisplayModes.Edit)
                        m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.Edit)
                    Else
                        If Not m_bCalculaPrecioyNoBases Then
                            m_oFrm.textboxHonorariosReales.ChangeDisplayMode(DisplayModes.Edit)
                        End If
                    End If
                End If
                m_oFrm.buttonCancelar.Enabled = True
                m_oFrm.buttonGuardar.Enabled = True
                m_oFrm.panelBotones.Enabled = True
                m_oFrm.ResumeLayout()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Shows the message, selects all of the box's text and focuses it for correction. It then
    ''' resets the motive's mode by comparing the final and recommended texts as strings; an empty
    ''' final box counts as equal.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
            If m_oFrm.textboxHonorariosFinales.Text <> "" AndAlso m_oFrm.textboxHonorariosFinales.Text <> m_oFrm.textboxHonorariosRec.Text Then
                m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.Mandatory)
            Else
                m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.NotMandatory)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MuestraConceptosEconomicos()
        Dim DatosEconomicos As FormDatosEconomicos
        Try
            ' Opens the economic data form for this document and hands it to the host through
            ' FormShow.
            DatosEconomicos = New FormDatosEconomicos(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, 7, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
            RaiseEvent FormShow(DatosEconomicos, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' La funcionalidad se EXPLICA dado que el entorno de ESTUDIO está relacionado con el No Oficial
    ''' </summary>
    ''' <remarks>
    ''' Acceso restringido para EEBB si ES Estudio
    ''' </remarks>
    Friend Sub HabilitacionMenu()
        ' bEsEstudio is always True, so the inner test reduces to TORNERA being True. Outside
        ' TORNERA, an incomplete submission in NoTramitado format disables confirm, modify,
        ' delete, manual fees and save. Under TORNERA, a complete submission or a confirmed
        ' baremation disables the same items except confirm, unless the user is userwebcall (case
        ' ignored).
        Dim bEsEstudio As Boolean = True

        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If m_oFrm.EnvioCompleto = 0 AndAlso m_oFrm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.NoTramitado Then
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                    m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                    CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
                End If
            Else
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA = bEsEstudio Then
                    If (m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada) _
                    And EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                        m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                        m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                        m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                        CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region " Métodos privados"

    Friend Sub MenuIrAExpediente()
        Dim frm As FormExpediente
        Try
            ' Opens the file's form for the same file id through FormShow.
            frm = New FormExpediente(m_iIdExpediente)
            RaiseEvent FormShow(frm, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuIrADocumento()
        Dim frm As FormDocumentos
        Try
            ' Opens the documents form positioned on this document through FormShow.
            frm = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(frm, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuVisar()
        Dim oVisado As FormVisado
        Dim oEstruDoc As FormEstructuraDocumental
        Dim oDoc As Documento
        Try
            ' Digital format: shows the visado form only when Utilidades.MostrarPantallaVisado
            ' allows it. NoTramitado format: shows the document structure form until the document
            ' is visado, and the visado form after that. Other formats do nothing.
            If m_oFrm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Digital Then
                oDoc = New Documento
                If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.IdTituloDocumento) Then
                    oVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oVisado, True)
                End If
            ElseIf m_oFrm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.NoTramitado Then
                If Not m_bDocumentoVisado Then
                    oEstruDoc = New FormEstructuraDocumental(m_iIdExpediente)
                    RaiseEvent FormShow(oEstruDoc, True)
                Else
                    oVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oVisado, True)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Disables every menu action and, outside TORNERA, the navigation and refresh items while
    ''' editing, so the user must save or cancel first. Save is enabled only when a template is
    ''' loaded.
    ''' </summary>
    Private Sub ControlesModoEdicion()
        Try
            m_oFrm.m_oWCMModificarBaremacion.Enabled = False
            m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
            m_oFrm.textboxHonorariosRec.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GroupDatosTecnicos.enabled = True
            m_oFrm.groupHonorarios.enabled = True
            m_oFrm.panelBotones.Enabled = True
            If m_bPlantillaCargada Then m_oFrm.buttonGuardar.Enabled = True
            m_oFrm.buttonCancelar.Enabled = True
            m_oFrm.m_oWCMDatosEconomicos.Enabled = False
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.m_oWCMVisar.Enabled = False
                m_oFrm.m_oWCMExpediente.Enabled = False
                m_oFrm.m_oWCMDocumento.Enabled = False
                m_oFrm.m_oWCMRefrescar.Enabled = False
            End If
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.labelMotivo.Visible = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Puts the job combo and the technical data group into edit mode: the whole fee group outside
    ''' TORNERA, only the real fee under it. ControlesModoEdicion then puts the recommended fee back
    ''' to view, and m_bEditado lets the grid feed the fee boxes.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            m_oFrm.SuspendLayout()
            m_oFrm.comboTrabajo.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.GroupDatosTecnicos.ChangeDisplayMode(DisplayModes.Edit)

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.groupHonorarios.ChangeDisplayMode(DisplayModes.Edit)
            Else
                m_oFrm.textboxHonorariosReales.ChangeDisplayMode(DisplayModes.Edit)
            End If
            ControlesModoEdicion()
            m_bEditado = True
            m_oFrm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns every control to view mode with events blocked, so combo changes fired by the mode
    ''' switch are ignored. It then restores the menus and the price or fee labels, and clears
    ''' m_bEditado so the grid stops feeding the fee boxes.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            m_oFrm.SuspendLayout()
            m_bLanzarEvento = False
            m_oFrm.ChangeDisplayMode(DisplayModes.View)
            ControlesModoConsulta()
            MostrarOcultarPrecioBases()
            m_bLanzarEvento = True
            m_bEditado = False
            m_oFrm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Used when the user lacks edit permission for the processing delegation; it leaves only the
    ''' viewing actions enabled.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
            End If
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            m_oFrm.m_oWCMModificarBaremacion.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Modify is always enabled. Manual fees and delete need a saved job, and confirm needs an
    ''' unconfirmed baremation. Visar is disabled in this mode outside TORNERA. Save and cancel are
    ''' disabled and the technical data group is locked.
    ''' </summary>
    Private Sub ControlesModoConsulta()
        Try
            If m_bHayTrabajo Then
                m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                m_oFrm.m_oWCMHonorariosManuales.Enabled = True
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
            Else
                m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            End If
            m_oFrm.m_oWCMDatosEconomicos.Enabled = True
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.m_oWCMVisar.Enabled = False
                m_oFrm.m_oWCMExpediente.Enabled = True
                m_oFrm.m_oWCMDocumento.Enabled = True
                m_oFrm.m_oWCMRefrescar.Enabled = True
            End If
            If m_bBaremacionConfirmada Then
                If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                End If
            Else
                If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = True
                End If
            End If
            m_oFrm.buttonFinalizar.Enabled = True
            m_oFrm.buttonGuardar.Enabled = False
            m_oFrm.buttonCancelar.Enabled = False
            m_oFrm.GroupDatosTecnicos.enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Outside TORNERA, shows the picture marker on the economic data and visado menu items when
    ''' those flags are set; under TORNERA nothing changes.
    ''' </summary>
    Private Sub ComprobarMenuDatosEconomicosVisado()
        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoDatosEconomicos = True Then
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                Else
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                End If
                If m_bDocumentoVisado = True Then
                    m_oFrm.m_oWCMVisar.PictureVisible = True
                    m_oFrm.m_oWCMVisar.Refresh()
                Else
                    m_oFrm.m_oWCMVisar.PictureVisible = False
                    m_oFrm.m_oWCMVisar.Refresh()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Existing row: only non-blank boxes are written, and only when the value changed, so clearing
    ''' a box keeps the stored value. Example: stored PEM 50000 and an empty box leave 50000. New
    ''' row: blank boxes become DBNull.
    ''' </summary>
    Private Function ActualizarDataSetDatosTecnicos()
        Dim oDatosTecnicos As DatosTecnicos
        Try
            oDatosTecnicos = New DatosTecnicos()
            Dim dtDocDatosTec As DataTable = m_dSet.Tables("Documentos_Datos_Tecnicos")
            Dim nRowDoc As DataRow
            If m_bHayDatosTecnicos Then
                If CType(m_oFrm.TextBoxPem.Text.Trim, String) <> "" Then
                    ' DBNull is tested first with OrElse, so the comparison never meets a null.
                    If dtDocDatosTec.Rows(0)(PEM) Is System.DBNull.Value OrElse dtDocDatosTec.Rows(0)(PEM) <> m_oFrm.TextBoxPem.DecimalNumber Then
                        dtDocDatosTec.Rows(0)(PEM) = m_oFrm.TextBoxPem.DecimalNumber
                    End If
                End If
                If CType(m_oFrm.textboxNumeroViviendas.Text.Trim, String) <> "" Then
                    If dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS) Is System.DBNull.Value OrElse dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS) <> m_oFrm.textboxNumeroViviendas.Text Then
                        dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS) = m_oFrm.textboxNumeroViviendas.Text
                    End If
                End If
                If CType(m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim, String) <> "" Then
                    If dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS_AFECTADAS) Is System.DBNull.Value OrElse dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS_AFECTADAS) <> m_oFrm.textboxNumeroViviendasAfectadas.Text Then
                        dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS_AFECTADAS) = m_oFrm.textboxNumeroViviendasAfectadas.Text
                    End If
                End If
            Else
                nRowDoc = dtDocDatosTec.NewRow()
                nRowDoc.Item("Id_Expediente") = m_iIdExpediente
                nRowDoc.Item("Id_Documento") = m_iIdDocumento
                If CType(m_oFrm.TextBoxPem.Text.Trim, String) <> "" Then
                    nRowDoc(PEM) = m_oFrm.TextBoxPem.DecimalNumber
                Else
                    nRowDoc(PEM) = System.DBNull.Value
                End If
                If CType(m_oFrm.textboxNumeroViviendas.Text.Trim, String) <> "" Then
                    nRowDoc(NUMERO_VIVIENDAS) = m_oFrm.textboxNumeroViviendas.Text
                Else
                    nRowDoc(NUMERO_VIVIENDAS) = System.DBNull.Value
                End If
                If CType(m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim, String) <> "" Then
                    nRowDoc(NUMERO_VIVIENDAS_AFECTADAS) = m_oFrm.textboxNumeroViviendasAfectadas.Text
                Else
                    nRowDoc(NUMERO_VIVIENDAS_AFECTADAS) = System.DBNull.Value
                End If
                dtDocDatosTec.Rows.Add(nRowDoc)
            End If
            dtDocDatosTec = Nothing
        Catch ex As LogSavedException
            m_dSet.Tables("Documentos_Datos_Tecnicos").RejectChanges()
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDatosTecnicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks dwellings, then PEM, then affected dwellings, using the edition modes set from the
    ''' title rules. It returns False at the first mandatory box that is blank or holds only spaces.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosPEMNumeroViviendas() As Boolean
        Try
            Dim bCorrecto As Boolean = True
            If m_oFrm.textboxNumeroViviendas.CurrentEditionMode = EditionModes.Mandatory And CType(m_oFrm.textboxNumeroViviendas.Text.Trim, String) = "" Then
                bCorrecto = False
            ElseIf m_oFrm.TextBoxPem.CurrentEditionMode = EditionModes.Mandatory And CType(m_oFrm.TextBoxPem.Text.Trim, String) = "" Then
                bCorrecto = False
            ElseIf m_oFrm.textboxNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.Mandatory And CType(m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim, String) = "" Then
                bCorrecto = False
            End If
            Return bCorrecto

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub InsertarEstadoBaremacionConfirmada()
        Dim oDoc As Documento
        Try
            oDoc = New Documento()
            ' Records the Baremado state for this document on the server, with the connected user
            ' as its argument.
            oDoc.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each status table holds one value in column 0: zero means no and anything else means yes. An
    ''' empty table leaves the flag as it was.
    ''' </summary>
    Private Sub ComprobarConfirmacionBaremacion()
        Try
            If m_dSet.Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                If m_dSet.Tables("Baremacion_Confirmacion").Rows(0).Item(0) = 0 Then
                    MostrarConfirmacionBaremacion(False)
                    m_bBaremacionConfirmada = False
                Else
                    MostrarConfirmacionBaremacion(True)
                    m_bBaremacionConfirmada = True
                End If
            End If
            If m_dSet.Tables("Documento_Visado").Rows.Count > 0 Then
                If m_dSet.Tables("Documento_Visado").Rows(0).Item(0) = 0 Then
                    m_bDocumentoVisado = False
                Else
                    m_bDocumentoVisado = True
                End If
            End If

            If m_dSet.Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                If m_dSet.Tables("Documento_DatosEconomicos_Introducidos").Rows(0).Item(0) = 0 Then
                    m_bDocumentoDatosEconomicos = False
                Else
                    m_bDocumentoDatosEconomicos = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ActualizarDataSetHonorarios()
        Try
            Dim oRowDoc As DataRow
            ' The table is fetched before the Nothing check; when it is absent, both branches are
            ' skipped.
            Dim dtHonOtrTrab As DataTable = m_dSet.Tables("Honorarios_OtrosTrabajos")
            If Not m_dSet.Tables("Honorarios_OtrosTrabajos") Is Nothing Then
                If dtHonOtrTrab.Rows.Count > 0 Then
                    ' Existing row: only the fee amount changes, and the job id stays as first
                    ' saved.
                    dtHonOtrTrab.Rows(0).Item("Honorarios") = m_oFrm.textboxHonorariosRec.DecimalNumber
                Else
                    oRowDoc = dtHonOtrTrab.NewRow()
                    oRowDoc.Item("Id_Expediente") = m_iIdExpediente
                    oRowDoc.Item("Id_Documento") = m_iIdDocumento
                    oRowDoc.Item(ID_TRABAJO) = m_iIdTrabajo
                    oRowDoc.Item("Honorarios") = m_oFrm.textboxHonorariosRec.DecimalNumber
                    dtHonOtrTrab.Rows.Add(oRowDoc)
                End If
            End If
            dtHonOtrTrab = Nothing

            Dim dtHon As DataTable = m_dSet.Tables("Honorarios")
            If Not m_dSet.Tables("Honorarios") Is Nothing Then
                If dtHon.Rows.Count > 0 Then
                    ' Example with prices on and boxes 300.00 / 280.00: Precio 300 and
                    ' Precio_Final 280, with Honorarios_Referencia and Honorarios_Finales set to
                    ' DBNull. With prices off the two pairs swap.
                    dtHon.Rows(0).Item("Honorarios_Referencia") = IIf(m_bCalculaPrecioyNoBases, System.DBNull.Value, m_oFrm.textboxHonorariosRec.DecimalNumber)
                    dtHon.Rows(0).Item("Honorarios_Finales") = IIf(m_bCalculaPrecioyNoBases, System.DBNull.Value, m_oFrm.textboxHonorariosFinales.DecimalNumber)
                    dtHon.Rows(0)("Precio") = IIf(m_bCalculaPrecioyNoBases, m_oFrm.textboxHonorariosRec.DecimalNumber, System.DBNull.Value)
                    dtHon.Rows(0)("Precio_Final") = IIf(m_bCalculaPrecioyNoBases, m_oFrm.textboxHonorariosFinales.DecimalNumber, System.DBNull.Value)
                    If CType(m_oFrm.textboxHonorariosReales.Text.Trim, String) <> "" Then
                        dtHon.Rows(0).Item("Honorarios_Reales") = m_oFrm.textboxHonorariosReales.DecimalNumber
                    Else
                        dtHon.Rows(0).Item("Honorarios_Reales") = System.DBNull.Value
                    End If
                    If Not IsNothing(m_oFrm.comboMotivo.SelectedValue) Then
                        dtHon.Rows(0).Item(ID_MOTIVO) = m_oFrm.comboMotivo.SelectedValue
                    Else
                        dtHon.Rows(0).Item(ID_MOTIVO) = System.DBNull.Value
                    End If
                Else
                    oRowDoc = dtHon.NewRow()
                    oRowDoc.Item("Id_Expediente") = m_iIdExpediente
                    oRowDoc.Item("Id_Documento") = m_iIdDocumento
                    oRowDoc.Item("Honorarios_Referencia") = IIf(m_bCalculaPrecioyNoBases, System.DBNull.Value, m_oFrm.textboxHonorariosRec.DecimalNumber)
                    oRowDoc.Item("Honorarios_Finales") = IIf(m_bCalculaPrecioyNoBases, System.DBNull.Value, m_oFrm.textboxHonorariosFinales.DecimalNumber)
                    ' A new row takes the real fee box's number directly, while an update stores
                    ' DBNull for a blank box.
                    oRowDoc.Item("Honorarios_Reales") = m_oFrm.textboxHonorariosReales.DecimalNumber
                    oRowDoc.Item("Precio") = IIf(m_bCalculaPrecioyNoBases, m_oFrm.textboxHonorariosRec.DecimalNumber, System.DBNull.Value)
                    oRowDoc.Item("Precio_Final") = IIf(m_bCalculaPrecioyNoBases, m_oFrm.textboxHonorariosFinales.DecimalNumber, System.DBNull.Value)
                    If Not IsNothing(m_oFrm.comboMotivo.SelectedValue) Then
                        oRowDoc.Item(ID_MOTIVO) = m_oFrm.comboMotivo.SelectedValue
                    Else
                        ' A new row with no motive stores ID_MOTIVO_EMPTY (0); an existing row
                        ' gets DBNull instead.
                        oRowDoc.Item(ID_MOTIVO) = ID_MOTIVO_EMPTY
                    End If
                    dtHon.Rows.Add(oRowDoc)
                End If
            End If
            dtHon = Nothing
        Catch ex As LogSavedException
            ' On a logged failure, both fee tables go back to their last accepted rows.
            m_dSet.Tables("Honorarios").RejectChanges()
            m_dSet.Tables("Honorarios_OtrosTrabajos").RejectChanges()
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Private Sub ActualizarDataSetParametros()
        Dim iCont As Integer
        Dim dValor As String
        Dim rowsParam As DataRowCollection
        Try
            rowsParam = m_dTableConfig.Rows
            ' Walks the first m_iNumParametrosFromPlantilla configuration rows. Rows whose id is 0
            ' or less mark special cells and are skipped. For each remaining row, the target
            ' cell's text is stored as that parameter's value.
            For iCont = 0 To m_iNumParametrosFromPlantilla - 1
                If m_dTableConfig.Rows(iCont)(0) > 0 Then
                    ' Configuration row iCont is grid row iCont + 1, and the cell type sits in
                    ' grid column 4; the text is compared with the TipoCelda numbers.
                    Select Case CType(m_oFrm.Grid((iCont + 1), ColConfigGridPlantilla.parametro_celltype + 1).Text(), String)
                        Case TipoCelda.Textbox
                            dValor = GetValorTextbox(rowsParam(iCont)(ColConfigGridPlantilla.parametro_row), rowsParam(iCont)(ColConfigGridPlantilla.parametro_col))
                        Case TipoCelda.ComboBox
                            dValor = GetValorComboBox(rowsParam(iCont)(ColConfigGridPlantilla.parametro_row), rowsParam(iCont)(ColConfigGridPlantilla.parametro_col))
                    End Select
                    ValorParametroGridToDataSetParametros(rowsParam(iCont)(ColConfigGridPlantilla.parametro), dValor)
                End If
            Next
            rowsParam = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ActualizarDataSetOtrosTrabajos()
        Try
            If Not m_dSet.Tables("Baremacion_OtrosTrabajos") Is Nothing Then
                If m_dSet.Tables("Baremacion_OtrosTrabajos").Rows.Count > 0 Then
                    ' The document keeps one job row: an existing row gets the current job id,
                    ' otherwise a new row is added.
                    m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO) = m_iIdTrabajo
                Else
                    Dim nRowPadre As DataRow = m_dSet.Tables("Baremacion_OtrosTrabajos").NewRow
                    nRowPadre.Item("Id_Expediente") = m_iIdExpediente
                    nRowPadre.Item("Id_Documento") = m_iIdDocumento
                    nRowPadre.Item(ID_TRABAJO) = m_iIdTrabajo
                    m_dSet.Tables("Baremacion_OtrosTrabajos").Rows.Add(nRowPadre)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            m_dSet.Tables("Baremacion_OtrosTrabajos").RejectChanges()
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills three lookup tables in the current language: all current jobs, the jobs linked to this
    ''' document's title and valid at its entry date, and the manual-fee motives.
    ''' m_iIdTituloDocumento and m_dtFechaEntrada must already be read.
    ''' </summary>
    Private Function CargarTablasTiposIdioma()
        Try
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_BAREMACION_OTROSTRABAJOS, _
                                     sQuerySelectTrabajos(CInt(ResourcesPool.ActualLanguage)))
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS, _
                                     sQuerySelectDocumentoTituloMetodosBaremacionOtrosTrabajos(m_iIdTituloDocumento, _
                                     CInt(ResourcesPool.ActualLanguage), m_dtFechaEntrada))
            m_oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, ID_MOTIVO, CInt(ResourcesPool.ActualLanguage))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub DameDocumentoOtrosTrabajosDatosTecnicos()
        Dim oDatosTecnicos As DatosTecnicos
        Try
            oDatosTecnicos = New DatosTecnicos()
            ' Replaces m_dSet with fresh server data, so any rows edited and not saved are
            ' dropped.
            m_dSet = oDatosTecnicos.dSetGetDatosTecnicosOtrosTrabajos(m_iIdExpediente, m_iIdDocumento)
            ' m_bHayTrabajo and m_bDocumentoCobrado are only raised here, never lowered; after a
            ' deletion, ResetForm clears m_bHayTrabajo.
            If m_dSet.Tables("Baremacion_OtrosTrabajos").Rows.Count > 0 Then
                m_iIdTrabajo = CType(m_dSet.Tables("Baremacion_OtrosTrabajos").Rows(0).Item(ID_TRABAJO), Integer)
                m_bHayTrabajo = True
            End If
            ' The table is expected to have a row; its first column is read as a Boolean.
            If CType(m_dSet.Tables("Baremacion_Conceptos_Cobrados").Rows(0).Item(0), Boolean) = True Then
                m_bDocumentoCobrado = True
            End If
            If m_dSet.Tables("Documento_Tramitado").Rows.Count > 0 Then
                If m_dSet.Tables("Documento_Tramitado").Rows(0).Item(0) = 0 Then
                    m_bDocumentoTramitado = False
                Else
                    m_bDocumentoTramitado = True
                End If
            End If
            If m_dSet.Tables("Documentos").Rows.Count > 0 Then
                m_iIdEnvioCompleto = CType(m_dSet.Tables("Documentos").Rows(0).Item("enviocompleto"), Integer)
                m_iIdTipoTrabajoDocumento = CInt(m_dSet.Tables("Documentos").Rows(0)("id_tipo_trabajo"))
                m_dtFechaEntrada = CDate(m_dSet.Tables("Documentos").Rows(0)("fecha_entrada"))
                If Not m_dSet.Tables("Documentos").Rows(0)("id_tipo_documento_titulo") Is System.DBNull.Value Then
                    m_iIdTituloDocumento = CInt(m_dSet.Tables("Documentos").Rows(0)("id_tipo_documento_titulo"))
                Else
                    ' -1 means no title; CargaComboConMetodosBaremacion then offers the full job
                    ' list.
                    m_iIdTituloDocumento = -1
                End If
                m_iIdTipoFormato = CType(m_dSet.Tables("Documentos").Rows(0).Item("id_tratamiento_Formato"), SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)
                ' For job type 1, shows a message, deletes this document's other-works baremation
                ' on the server, and tags the form -1 so that MenuRefrescar closes it.
                If m_iIdTipoTrabajoDocumento = 1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoDatosTecnicosEdificacion"))
                    m_oFrm.Refresh()
                    oDatosTecnicos.EliminaBaremacionOtrosTrabajos(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                    DirectCast(m_oFrm, Form).Tag = "-1"
                End If
            End If

            If m_dSet.Tables("Documentos_Datos_Tecnicos").Rows.Count > 0 Then
                m_bHayDatosTecnicos = True
            End If

            ' PEM is mandatory unless the title is listed in its setting; dwellings and affected
            ' dwellings are mandatory only if the title is listed in theirs.
            m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_iIdTituloDocumento)
            m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioViviendasSegunTitulo(m_iIdTituloDocumento)
            m_bObligatorioEspecificarViviendasAfectadas = bCompruebaEsObligatorioViviendasAfectadasSegunTitulo(m_iIdTituloDocumento)

            If m_bObligatorioEspecificarPEM Then
                m_oFrm.TextBoxPem.CurrentEditionMode = EditionModes.Mandatory
            Else
                m_oFrm.TextBoxPem.CurrentEditionMode = EditionModes.NotMandatory
            End If

            If m_bObligatorioEspecificarViviendas Then
                m_oFrm.textboxNumeroViviendas.CurrentEditionMode = EditionModes.Mandatory
            Else
                m_oFrm.textboxNumeroViviendas.CurrentEditionMode = EditionModes.NotMandatory
            End If

            If m_bObligatorioEspecificarViviendasAfectadas Then
                m_oFrm.textboxNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.Mandatory
            Else
                m_oFrm.textboxNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.NotMandatory
            End If

            ' Under TORNERA, the motive label shows only when a saved fee row has a motive.
            ' Outside TORNERA it always shows.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If m_dSet.Tables("Honorarios").Rows.Count > 0 AndAlso Not m_dSet.Tables("Honorarios").Rows(0).Item(ID_MOTIVO) Is System.DBNull.Value Then
                    m_oFrm.comboMotivo.SelectedValue = m_dSet.Tables("Honorarios").Rows(0).Item(ID_MOTIVO)
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = False
                End If
            Else
                m_oFrm.labelMotivo.Visible = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDatosTecnicos = Nothing
        End Try
    End Sub

    Private Sub CargarTiposParametrosTrabajoActual(ByVal idtrabajo As Integer)
        Try
            ' Loads the job's current parameters in the current language.
            ' OperacionesPreviasCambioTrabajo removes this table beforehand, so each job gets its
            ' own list.
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_PARAMETROS, _
                               sQuerySelectOtroTrabajoParametros(idtrabajo, CInt(ResourcesPool.ActualLanguage)))
            m_iNumParametrosFromCache = m_dSetTipos.Tables(TIPOS_PARAMETROS).Rows.Count
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Looks the job up in the title-specific table. It returns True only when calcula_precio is 1;
    ''' DBNull, any other value, or no row for the job give False.
    ''' </summary>
    Private Function bCompruebaCalculaPrecioYNoBases(ByVal iIdTrabajo As Integer) As Boolean
        Dim rowTrabajo() As DataRow

        Try
            rowTrabajo = m_dSetTipos.Tables(TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS).Select("TIPOS_Baremacion_OtrosTrabajos.Id_Trabajo=" & iIdTrabajo.ToString)
            If rowTrabajo.GetLength(0) > 0 Then
                bCompruebaCalculaPrecioYNoBases = IIf(rowTrabajo(0)("calcula_precio") IsNot System.DBNull.Value AndAlso rowTrabajo(0)("calcula_precio") = 1, True, False)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub MostrarOcultarPrecioBases()
        Try
            ' With prices on, the price labels show and the fee labels and the real fee box hide;
            ' with prices off, the reverse.
            m_oFrm.labelHonorariosFinales.Visible = Not m_bCalculaPrecioyNoBases
            m_oFrm.labelHonorariosReales.Visible = Not m_bCalculaPrecioyNoBases
            m_oFrm.LabelHonorariosRec.Visible = Not m_bCalculaPrecioyNoBases
            m_oFrm.textboxHonorariosReales.Visible = Not m_bCalculaPrecioyNoBases

            m_oFrm.labelPrecioFinal.Visible = m_bCalculaPrecioyNoBases
            m_oFrm.labelPrecio.Visible = m_bCalculaPrecioyNoBases

            m_oFrm.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ResetDataSetDatosTecnicos()
        Try
            If Not IsNothing(m_dSet) Then
                ' Rows.Clear removes the rows outright instead of marking them deleted.
                ' AcceptChanges then leaves the whole set unchanged, so nothing is sent for them.
                m_dSet.Tables("Baremacion_OtrosTrabajos").Rows.Clear()
                m_dSet.Tables("Honorarios_OtrosTrabajos").Rows.Clear()
                m_dSet.Tables("Honorarios").Rows.Clear()
                m_dSet.Tables("Documentos_Datos_Tecnicos").Rows.Clear()
                m_dSet.Tables("Baremacion_Parametros").Rows.Clear()
                m_dSet.AcceptChanges()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Updates or adds by parameter id: it sets Valor on the existing row, or adds a row with file,
    ''' document, id and value. The filter is built as text, for example Id_Parametro=12.
    ''' </summary>
    Private Sub ValorParametroGridToDataSetParametros(ByVal IdParametro As Integer, ByVal dValor As String)
        Dim oRow As DataRow
        Dim Row() As DataRow
        Dim dtTable As DataTable

        Try
            dtTable = m_dSet.Tables("Baremacion_Parametros")
            Row = dtTable.Select(ID_PARAMETRO & "=" & CStr(IdParametro))
            If Row.GetLength(0) > 0 Then
                Row(0).Item(VALOR) = dValor
            Else
                oRow = dtTable.NewRow()
                oRow.Item("Id_Expediente") = m_oFrm.IdExpediente
                oRow.Item("Id_Documento") = m_oFrm.IdDocumento
                oRow.Item(ID_PARAMETRO) = IdParametro
                oRow.Item(VALOR) = dValor
                dtTable.Rows.Add(oRow)
            End If
            dtTable = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            m_dSet.Tables("Baremacion_Parametros").RejectChanges()
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Starts True. If the TiposDocumentosPemNoObligatorio setting lists ids and the title is among
    ''' them, returns False. Example: setting "3,7" and title 7 give False; title 9 gives True; an
    ''' empty or missing setting gives True.
    ''' </summary>
    Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim sIdTipos As String
        Dim dsetTipos As DataSet
        Dim cachTiposDoc As CacheBDCliente
        Dim bEsObligatorio As Boolean = True
        Try
            dsetTipos = New DataSet()
            cachTiposDoc = New CacheBDCliente()
            sIdTipos = System.Configuration.ConfigurationSettings.AppSettings(TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO)
            If sIdTipos <> "" Then
                cachTiposDoc.DameTablaSelect(dsetTipos, "TIPOS_Documentos_Titulos_Pem_Obligatorio", sQueryEstaIdTipoDocumentoTituloEnTipos(idTipoDocumentoTitulo, sIdTipos))
                If Not dsetTipos Is Nothing Then
                    If dsetTipos.Tables(0).Rows.Count > 0 Then bEsObligatorio = False
                End If
            End If
            Return bEsObligatorio
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            cachTiposDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Default is False, the opposite of the PEM rule. It becomes True only when the
    ''' TiposDocumentosViviendasObligatorias setting lists the title. Example: setting "4, 5" and
    ''' title 5 give True.
    ''' </summary>
    Private Function bCompruebaEsObligatorioViviendasSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim sIdTipos As String
        Dim dsetTipos As DataSet
        Dim cachTiposDoc As CacheBDCliente

        Try
            dsetTipos = New DataSet()
            cachTiposDoc = New CacheBDCliente()
            sIdTipos = System.Configuration.ConfigurationSettings.AppSettings(TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS)
            If sIdTipos <> "" Then
                cachTiposDoc.DameTablaSelect(dsetTipos, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnTipos(idTipoDocumentoTitulo, sIdTipos))
                If Not dsetTipos Is Nothing Then
                    If dsetTipos.Tables(0).Rows.Count > 0 Then bCompruebaEsObligatorioViviendasSegunTitulo = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            cachTiposDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rule as for dwellings, but read from the TiposDocumentosViviendasAfectadasObligatorias
    ''' setting.
    ''' </summary>
    Private Function bCompruebaEsObligatorioViviendasAfectadasSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim sIdTipos As String
        Dim dsetTipos As DataSet
        Dim cachTiposDoc As CacheBDCliente

        Try
            dsetTipos = New DataSet()
            cachTiposDoc = New CacheBDCliente()
            sIdTipos = System.Configuration.ConfigurationSettings.AppSettings(TIPOS_DOCUMENTOS_VIVIENDAS_AFECTADAS_OBLIGATORIAS)
            If sIdTipos <> "" Then
                cachTiposDoc.DameTablaSelect(dsetTipos, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnTipos(idTipoDocumentoTitulo, sIdTipos))
                If Not dsetTipos Is Nothing Then
                    If dsetTipos.Tables(0).Rows.Count > 0 Then bCompruebaEsObligatorioViviendasAfectadasSegunTitulo = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            cachTiposDoc = Nothing
        End Try
    End Function

    Private Sub PresentacionPlantilla()
        Dim CantCol As Integer
        Try
            'Set col widths
            For CantCol = 0 To 4
                ' Columns 0 to 4 are the header and the four configuration columns; a width of 4
                ' leaves them almost hidden.
                m_oFrm.Grid.SetColWidth(CantCol, CantCol, 4)
            Next CantCol
            'Format honorarios cell
            m_oFrm.Grid(m_iFilaCeldaHonorarios, m_iColumnaCeldaHonorarios).Format = FORMATO_GRID_CELDA_MONETARIA
            ' The grid was created hidden in CreaGrid and becomes visible only here, once values
            ' and formats are set.
            m_oFrm.Grid.Visible = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function CargarPlantilla(ByVal idTrabajo As Integer) As Boolean
        Try
            ' Cleared first, so a failure at any later step leaves the job marked as not loaded.
            m_bPlantillaCargada = False
            CargarModeloPlantilla(idTrabajo)
            CargarConfigPlantilla()
            ' An invalid template is neither filled nor shown, and the function returns False.
            If ComprobarValidezPlantilla() Then
                CargarControlesPlantilla()
                CargarDatosPlantilla()
                PresentacionPlantilla()
                ' Activating the fee cell and confirming it makes the grid evaluate and redraw it,
                ' so the fee shows at once.
                m_oFrm.Grid.CurrentCell.Activate(m_iFilaCeldaHonorarios, m_iColumnaCeldaHonorarios)
                m_oFrm.Grid.CurrentCell.ConfirmChanges()
                m_oFrm.Grid.CurrentCell.Refresh()
                m_bPlantillaCargada = True
                CargarPlantilla = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub CargarTrabajo(ByVal idTrabajo As Integer)
        Try
            ' Does nothing for ID_TRABAJO_EMPTY. Otherwise it loads the parameter list and price
            ' mode before the template, because the template check needs the list.
            If idTrabajo <> ID_TRABAJO_EMPTY Then
                CargarTiposParametrosTrabajoActual(idTrabajo)
                m_bCalculaPrecioyNoBases = bCompruebaCalculaPrecioYNoBases(idTrabajo)
                MostrarOcultarPrecioBases()
                If CargarPlantilla(idTrabajo) Then m_iIdTrabajo = idTrabajo
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Private Function CargarModeloPlantilla(ByVal idtrabajo As Integer) As Boolean
        Dim sPath As String
        Dim Row() As DataRow
        Try
            ' Always starts from a new grid, even when the job has no template row; in that case
            ' the empty grid stays and the function returns False.
            CreaGrid()
            Row = m_dSetTipos.Tables(TIPOS_BAREMACION_OTROSTRABAJOS).Select("Tipos_Baremacion_OtrosTrabajos.Id_Trabajo=" & CStr(idtrabajo))
            If Row.GetLength(0) > 0 Then
                'Actualizar modelo grid
                m_oFrm.Grid.Model.BeginUpdate()
                ' Folder, a backslash, the template name and the extension are joined as given.
                ' Example: folder F, name N and extension E give "F\NE", so the extension must
                ' carry its own dot.
                sPath = m_sPathPlantilla & "\" & Row(0).Item("plantilla") & m_sExtensionPlantilla
                m_oFrm.Grid.Model = Syncfusion.Windows.Forms.Grid.GridModel.LoadSoap(sPath)
                ' The loaded model brings its own style, so the culture is set again; it must
                ' match the culture that CDbl uses when reading the fee's formatted text.
                m_oFrm.Grid.TableStyle.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
                m_oFrm.Grid.Model.EndUpdate()
                CargarModeloPlantilla = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Closes the update opened before the failure and removes the half-built grid.
            m_oFrm.Grid.Model.EndUpdate()
            DestruyeGrid()
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub CargarConfigPlantilla()
        Dim iCont As Integer
        Dim rowPadre As DataRow

        Try
            'Crear tabla
            m_dTableConfig = New DataTable()
            m_dTableConfig.Columns.Add(ID_PARAMETRO, Type.GetType("System.Int16"))
            m_dTableConfig.Columns.Add("Id_Fila_Destino", Type.GetType("System.Int16"))
            m_dTableConfig.Columns.Add("Id_Columna_Destino", Type.GetType("System.Int16"))
            m_dTableConfig.Columns.Add("Id_Tipo_Celda_Destino", Type.GetType("System.Int16"))
            'Llenar tabla
            If m_oFrm.Grid(1, 1).Text() <> "" Then
                iCont = 0
                While m_oFrm.Grid(iCont + 1, 1).Text() <> ""
                    rowPadre = m_dTableConfig.NewRow()
                    rowPadre(ID_PARAMETRO) = m_oFrm.Grid(iCont + 1, 1).Text()
                    rowPadre("Id_Fila_Destino") = m_oFrm.Grid(iCont + 1, 2).Text()
                    rowPadre("Id_Columna_Destino") = m_oFrm.Grid(iCont + 1, 3).Text()
                    rowPadre("Id_Tipo_Celda_Destino") = m_oFrm.Grid(iCont + 1, 4).Text()
                    m_dTableConfig.Rows.Add(rowPadre)
                    iCont = iCont + 1
                End While
            End If
            ' The count leaves out one row of the configuration; DameCeldaGridHonorarios then
            ' finds the fee cell among all rows.
            m_iNumParametrosFromPlantilla = m_dTableConfig.Rows.Count - 1
            ' The fee cell must be known before CargarPlantilla activates it and
            ' PresentacionPlantilla formats it.
            DameCeldaGridHonorarios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            m_dTableConfig = Nothing
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub CargarDatosPlantilla()
        Dim iCont As Integer
        Dim RowsTableConfig() As DataRow
        Dim TipoCeldaGrid As Object
        Try
            If Not m_dSet.Tables("Baremacion_Parametros") Is Nothing AndAlso Not m_dTableConfig Is Nothing Then
                With m_dSet.Tables("Baremacion_Parametros")
                    For iCont = 0 To .Rows.Count - 1
                        ' Each saved parameter is matched to its configuration row by id, and its
                        ' value goes into that row's target cell.
                        RowsTableConfig = m_dTableConfig.Select(ID_PARAMETRO & "=" & .Rows(iCont)(ID_PARAMETRO))
                        TipoCeldaGrid = RowsTableConfig(0)(ColConfigGridPlantilla.parametro_celltype)
                        Select Case TipoCeldaGrid
                            Case TipoCelda.Textbox
                                ' A null Valor becomes "0" through IsNull, then 0 when passed as a
                                ' Double.
                                SetValorTextbox(RowsTableConfig(0)(ColConfigGridPlantilla.parametro_row), RowsTableConfig(0)(ColConfigGridPlantilla.parametro_col), IsNull(.Rows(iCont)(VALOR), 0))
                            Case TipoCelda.ComboBox
                                SetValorComboBox(RowsTableConfig(0)(ColConfigGridPlantilla.parametro_row), RowsTableConfig(0)(ColConfigGridPlantilla.parametro_col), IsNull(.Rows(iCont)(VALOR), 0))
                        End Select
                    Next
                End With
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Formats the cell as money and writes the value. SetValorComboBox below does the same, so a
    ''' combo cell shows the stored value, not a display text.
    ''' </summary>
    Private Sub SetValorTextbox(ByVal Fila As Integer, ByVal Columna As Integer, ByVal Valor As Double)
        Try
            m_oFrm.Grid(Fila, Columna).Format = FORMATO_GRID_CELDA_MONETARIA
            m_oFrm.Grid(Fila, Columna).Text = Valor
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub SetValorComboBox(ByVal Fila As Integer, ByVal Columna As Integer, ByVal Valor As Double)
        Try
            m_oFrm.Grid(Fila, Columna).Format = FORMATO_GRID_CELDA_MONETARIA
            m_oFrm.Grid(Fila, Columna).Text = Valor
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function GetValorTextbox(ByVal idFila As Integer, ByVal IdColumna As Integer) As String
        Try
            ' Returns the raw cell text; ActualizarDataSetParametros stores it as the parameter's
            ' value.
            Return CType(m_oFrm.Grid(idFila, IdColumna).Text, String)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' FormattedText is the text as displayed, so for a formula cell it is the computed result in
    ''' the cell's format, not the formula itself.
    ''' </summary>
    Private Function GetValorFormula(ByVal idFila As Integer, ByVal IdColumna As Integer) As String
        Try
            Return CType(m_oFrm.Grid(idFila, IdColumna).FormattedText, String)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Function GetValorComboBox(ByVal idFila As Integer, ByVal IdColumna As Integer) As String
        Try
            Return CType(m_oFrm.Grid(idFila, IdColumna).Text, String)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Function DameHonorariosFromGridOtrosTrabajos(ByVal idfila As Integer, ByVal idcolumna As Integer) As Double
        Try
            ' Any result that cannot be read as a number becomes 0. Example: "1,234.50" in a
            ' comma-grouping culture gives 1234.5.
            If IsNumeric(GetValorFormula(idfila, idcolumna)) Then
                Return CDbl(GetValorFormula(idfila, idcolumna))
            Else
                Return 0.0
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    Private Sub DameCeldaGridHonorarios()
        Dim iCont As Integer

        Try
            With m_dTableConfig.Rows
                ' Looks only at rows with a negative id, reads each one's cell type from grid
                ' column 4, and keeps the first row typed Honorarios.
                For iCont = 0 To m_iNumParametrosFromPlantilla
                    If m_dTableConfig.Rows(iCont)(0) < 0 Then
                        Select Case CType(m_oFrm.Grid((iCont + 1), ColConfigGridPlantilla.parametro_celltype + 1).Text(), String)
                            Case TipoCelda.Honorarios
                                m_iFilaCeldaHonorarios = .Item(iCont)(ColConfigGridPlantilla.parametro_row)
                                m_iColumnaCeldaHonorarios = .Item(iCont)(ColConfigGridPlantilla.parametro_col)
                                Exit For
                        End Select
                    End If
                Next
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub CargarControlesPlantilla()
        Dim iCont As Integer
        Try
            If Not m_dTableConfig Is Nothing Then
                ' Text cells need no setup; combo cells are bound to their parameter's value list.
                For iCont = 0 To m_dTableConfig.Rows.Count - 1
                    Select Case m_dTableConfig.Rows(iCont)(ColConfigGridPlantilla.parametro_celltype)
                        Case TipoCelda.Textbox
                        Case TipoCelda.ComboBox
                            CargarComboPlantilla(m_dTableConfig.Rows(iCont)(ColConfigGridPlantilla.parametro), _
                                                             m_dTableConfig.Rows(iCont)(ColConfigGridPlantilla.parametro_row), _
                                                             m_dTableConfig.Rows(iCont)(ColConfigGridPlantilla.parametro_col))
                    End Select
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the parameter's value list into a table named Tipos_Parametros_Intervalos plus the id,
    ''' for example Tipos_Parametros_Intervalos12. The cell is bound to that table, with valor as
    ''' the value and concepto as the text.
    ''' </summary>
    Private Sub CargarComboPlantilla(ByVal IdParametro As Integer, ByVal IdFila As Integer, ByVal IdColumna As Integer)
        Dim sTabla As String
        Dim sSelect As String
        Try
            sTabla = TIPOS_PARAMETROS_INTERVALOS & CStr(IdParametro)
            sSelect = sQuerySelectOtroTrabajoParametrosIntervalos(IdParametro)
            m_oCache.DameTablaSelect(m_dSetTipos, sTabla, sSelect)
            m_oFrm.Grid(IdFila, IdColumna).DataSource = m_dSetTipos.Tables(sTabla)
            m_oFrm.Grid(IdFila, IdColumna).ValueMember = m_dSetTipos.Tables(sTabla).Columns(VALOR).ColumnName
            m_oFrm.Grid(IdFila, IdColumna).DisplayMember = m_dSetTipos.Tables(sTabla).Columns("concepto").ColumnName
            ' The cell keeps its reference to the table, and removing it from m_dSetTipos frees
            ' the name for the next load.
            m_dSetTipos.Tables.Remove(sTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function ComprobarValidezPlantilla() As Boolean
        Dim iCont As Integer
        Dim iId As String
        Dim rows() As DataRow

        Try
            ComprobarValidezPlantilla = True
            ' Valid only when the template declares as many parameters as the lookup data, and
            ' each declared id is found there. Example: template ids 3, 4, 9 against lookup ids 3,
            ' 4, 8 give False at id 9.
            If Not m_dTableConfig Is Nothing AndAlso m_iNumParametrosFromPlantilla <> m_iNumParametrosFromCache Then
                ComprobarValidezPlantilla = False
            Else
                For iCont = 0 To m_iNumParametrosFromPlantilla - 1
                    iId = m_dTableConfig.Rows(iCont)(0)
                    rows = m_dSetTipos.Tables(TIPOS_PARAMETROS).Select(ID_PARAMETRO & "=" & iId)
                    If rows.GetLength(0) = 0 Then
                        ComprobarValidezPlantilla = False
                        Exit For
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)
        Try
            ' The label and the picture always show or hide together.
            m_oFrm.labelConfirmacion.Visible = bMostrar
            m_oFrm.pictureConfirmacion.Visible = bMostrar
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Private Sub SeleccionarTrabajoDefecto()
        Try
            ' With no job chosen and exactly one job on offer, selects it and runs the change
            ' handler as if the user had picked it.
            If m_iIdTrabajo = ID_TRABAJO_EMPTY _
           And m_oFrm.comboTrabajo.DataSource.rows.Count() = 1 Then
                m_oFrm.comboTrabajo.SelectedIndex = 0
                CambioComboTrabajos()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub RellenarFormControles()
        Try
            ' Selects the saved job (or -1), then fills the fee and technical-data boxes from
            ' m_dSet.
            m_oFrm.comboTrabajo.SelectedValue = m_iIdTrabajo
            RellenarHonorarios()
            RellenarDatosTecnicos()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' Métodos de carga inicial de los controles comunes.

    Private Sub CargaComboConMetodosBaremacion()
        Dim Tabla As String

        Try

            ' The title id is compared with ID_TRABAJO_EMPTY because -1 also marks "no title". A
            ' title whose table has no rows, or lacks the saved job, falls back to the full job
            ' list, so a saved job can always be shown.
            If m_iIdTituloDocumento <> ID_TRABAJO_EMPTY Then
                Tabla = TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS
                'Se tratan el caso de que devuelve casos vacíos 
                'ya que se hace una query del tipo outer join
                If m_dSetTipos.Tables(TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS).Rows.Count = 0 _
                   Or (m_iIdTrabajo <> ID_TRABAJO_EMPTY _
                   And m_dSetTipos.Tables(TIPOS_DOCUMENTO_TITULO_METODOS_BAREMACION_OTROSTRABAJOS).Select("Tipos_Baremacion_OtrosTrabajos.Id_Trabajo=" & m_iIdTrabajo.ToString).GetLength(0) = 0) Then
                    Tabla = TIPOS_BAREMACION_OTROSTRABAJOS
                End If
            Else
                Tabla = TIPOS_BAREMACION_OTROSTRABAJOS
            End If
            CargarCombo(Tabla, NOMBRE, "Tipos_Baremacion_OtrosTrabajos.Id_Trabajo", m_oFrm.comboTrabajo, m_dSetTipos, Nothing)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the old job, loads the new one, and enables save only when its template loaded.
    ''' </summary>
    Private Sub CambioTrabajo(ByVal idTrabajo As Integer)
        Try
            OperacionesPreviasCambioTrabajo()
            CargarTrabajo(idTrabajo)
            If m_bPlantillaCargada = False Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_TEMPLATE_ERROR))
                CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
            Else
                CType(m_oFrm.buttonGuardar, WinButton).Enabled = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub OperacionesPreviasCambioTrabajo()
        Try
            ' Saved parameter rows are cleared and accepted, so values of the old job are neither
            ' shown in nor saved with the new one.
            If Not m_dSet Is Nothing AndAlso Not m_dSet.Tables("Baremacion_Parametros") Is Nothing Then
                m_dSet.Tables("Baremacion_Parametros").Rows.Clear()
                m_dSet.Tables("Baremacion_Parametros").AcceptChanges()
            End If

            ' Removed so that CargarTiposParametrosTrabajoActual loads the next job's list afresh.
            If Not m_dSetTipos Is Nothing AndAlso Not m_dSetTipos.Tables(TIPOS_PARAMETROS) Is Nothing Then
                m_dSetTipos.Tables.Remove(TIPOS_PARAMETROS)
            End If

            m_dTableConfig = Nothing

            DestruyeGrid()

            m_oFrm.textboxHonorariosRec.Text = ""
            m_oFrm.textboxHonorariosFinales.Text = ""
            m_oFrm.textboxHonorariosReales.Text = ""
            ' The motive goes back to optional and empty, and the fee boxes are cleared, until the
            ' new job's fee is computed.
            m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
            m_oFrm.comboMotivo.SelectedValue = Nothing
            m_iIdMotivo = ID_MOTIVO_EMPTY
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub RellenarHonorarios()
        Try
            Dim dtHonorarios As DataTable = m_dSet.Tables("Honorarios")
            ' Reads price or fee columns according to m_bCalculaPrecioyNoBases, with nulls shown
            ' as 0. Example: prices on and Precio DBNull give 0 in the recommended box. With no
            ' fee row, the boxes are cleared and no motive is selected.
            If dtHonorarios.Rows.Count > 0 Then
                m_oFrm.textboxHonorariosRec.DecimalNumber = IIf(m_bCalculaPrecioyNoBases, _
                                                         IsNull(dtHonorarios.Rows(0)("Precio"), 0), _
                                                         IsNull(dtHonorarios.Rows(0)("Honorarios_Referencia"), 0))
                m_oFrm.textboxHonorariosFinales.DecimalNumber = IIf(m_bCalculaPrecioyNoBases, _
                                                         IsNull(dtHonorarios.Rows(0)("Precio_Final"), 0), _
                                                         IsNull(dtHonorarios.Rows(0)("Honorarios_Finales"), 0))
                m_oFrm.textboxHonorariosReales.DecimalNumber = IsNull(dtHonorarios.Rows(0)("Honorarios_Reales"), 0)
                m_oFrm.comboMotivo.SelectedValue() = IsNull(dtHonorarios.Rows(0).Item(ID_MOTIVO), 0)
            Else
                m_oFrm.textboxHonorariosRec.Text = ""
                m_oFrm.textboxHonorariosReales.Text = ""
                m_oFrm.textboxHonorariosFinales.Text = ""
                m_oFrm.comboMotivo.SelectedIndex = -1
            End If
            dtHonorarios = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub RellenarDatosTecnicos()
        Try
            If m_bHayDatosTecnicos Then
                Dim dtDocDatosTec As DataTable = m_dSet.Tables("Documentos_Datos_Tecnicos")
                ' A null PEM is shown as an empty box rather than 0.
                If dtDocDatosTec.Rows(0)(PEM) Is System.DBNull.Value Then
                    m_oFrm.TextBoxPem.Text = ""
                Else
                    m_oFrm.TextBoxPem.DecimalNumber = IsNull(dtDocDatosTec.Rows(0)(PEM), "")
                End If
                m_oFrm.textboxNumeroViviendas.Text = IsNull(dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS), "")
                m_oFrm.textboxNumeroViviendasAfectadas.Text = IsNull(dtDocDatosTec.Rows(0)(NUMERO_VIVIENDAS_AFECTADAS), "")
                dtDocDatosTec = Nothing
            Else
                m_oFrm.TextBoxPem.Text = ""
                m_oFrm.textboxNumeroViviendas.Text = ""
                m_oFrm.textboxNumeroViviendasAfectadas.Text = ""
            End If
            ' Also refreshes the economic data and visado markers, since these flags were read
            ' with the document.
            ComprobarMenuDatosEconomicosVisado()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ResetForm()
        Try
            ' Brings the controls to the "no job" state after a deletion: price mode on, no
            ' technical data, no job selected, grid removed, boxes empty and save disabled.
            m_iIdTrabajo = ID_TRABAJO_EMPTY
            m_bHayTrabajo = False

            m_bCalculaPrecioyNoBases = True
            MostrarOcultarPrecioBases()

            m_bHayDatosTecnicos = False

            CType(m_oFrm.comboTrabajo, WinComboBox).SelectedIndex = -1

            DestruyeGrid()
            m_oFrm.textboxHonorariosRec.Text = ""
            m_oFrm.textboxHonorariosFinales.Text = ""
            m_oFrm.textboxHonorariosReales.Text = ""
            m_oFrm.textboxNumeroViviendas.Text = ""
            m_oFrm.textboxNumeroViviendasAfectadas.Text = ""
            m_oFrm.TextBoxPem.Text = ""
            m_iIdMotivo = ID_MOTIVO_EMPTY
            CType(m_oFrm.buttonGuardar, WinButton).Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub CreaGrid()
        Try
            ' Builds a hidden grid of 16 rows and 100 columns inside the technical data group. The
            ' template model loaded afterwards replaces its contents.
            m_oFrm.Grid = New Syncfusion.Windows.Forms.Grid.GridControl()
            CType(m_oFrm.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
            m_oFrm.Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            m_oFrm.Grid.ColCount = 100
            m_oFrm.Grid.HScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
            m_oFrm.Grid.Location = New System.Drawing.Point(16, 24)
            m_oFrm.Grid.Name = "Grid"
            m_oFrm.Grid.NumberedColHeaders = False
            m_oFrm.Grid.NumberedRowHeaders = False
            m_oFrm.Grid.RowCount = 16
            m_oFrm.Grid.Size = New System.Drawing.Size(696, 312)
            m_oFrm.Grid.TabIndex = 199
            m_oFrm.Grid.Visible = False
            m_oFrm.Grid.VScrollBehavior = CType(8, Syncfusion.Windows.Forms.Grid.GridScrollbarMode)
            m_oFrm.GroupDatosTecnicos.Controls.AddRange(New System.Windows.Forms.Control() {m_oFrm.Grid})
            CType(m_oFrm.Grid, System.ComponentModel.ISupportInitialize).EndInit()
            m_oFrm.Grid.TableStyle.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub DestruyeGrid()
        Try
            ' Safe to call with no grid; after it runs, m_oFrm.Grid is Nothing until CreaGrid runs
            ' again.
            If Not m_oFrm.Grid Is Nothing Then
                m_oFrm.SuspendLayout()
                m_oFrm.Grid.Dispose()
                m_oFrm.Grid = Nothing
                m_oFrm.ResumeLayout()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bCorrecto As Boolean = True

        Try
            ' Runs every check instead of stopping at the first failure: technical data, a final
            ' fee, a selected job, and a motive when the motive is mandatory.
            bCorrecto = ComprobarCamposObligatoriosPEMNumeroViviendas()
            If m_oFrm.textboxHonorariosFinales.Text.Trim = "" Then
                bCorrecto = False
            End If
            If m_oFrm.comboTrabajo.SelectedIndex = -1 Then
                bCorrecto = False
            End If
            If m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.Mandatory AndAlso m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                bCorrecto = False
            End If
            Return bCorrecto
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Reloads the lookups the first time and whenever the language differs from the one
            ' stored at construction. The title is reset on every call.
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                CargarTipos()
                m_bLenguajeCargado = True
            End If
            'Títulos de formularios
            m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & Replace(Me.m_oFrm.ExpedienteCodigo, " ", "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub CargarTipos()
        Try
            ' Starts from an empty set, so the job-specific tables are rebuilt later by
            ' CargarTrabajo.
            m_dSetTipos = New DataSet()
            CargarTablasTiposIdioma()
            CargaComboConMetodosBaremacion()
            CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, NOMBRE, "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Métodos protected"

    Friend Sub CargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, ByVal NameColumnValueMember As String, ByRef Combo As WinComboBox, ByRef dSet As DataSet, ByVal SelectedValue As String)

        Try
            ' Binds the combo to the named table; a selected value is applied only when one is
            ' given, and callers here pass Nothing.
            Combo.DataSource = dSet.Tables(NameTable)
            Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName
            If Not SelectedValue Is Nothing Then Combo.SelectedValue = SelectedValue

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the object as a string, or the fallback for DBNull. Callers pass 0 as the fallback,
    ''' which arrives as "0" and is converted back to a number where assigned.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As String
        'si el objeto obtenido es null, devuelve el valor del segundo parámetro
        If Not IsDBNull(objeto) Then
            Return CStr(objeto)
        Else
            Return ValorSiEsNulo
        End If
    End Function

#End Region

#Region "Métodos de creación de los DataSets Estáticos"

    Public Function sQuerySelectOtroTrabajoParametros(ByVal iIdTrabajo As Integer, ByVal iIdiomaActual As Integer) As String
        Dim sql As System.Text.StringBuilder
        Try
            sql = New System.Text.StringBuilder(264)
            ' Lists the job's current parameters (no end date) with their names in the given
            ' language, ordered by parameter id so the list order is stable.
            sql.Append("SELECT p.id_trabajo, p.id_parametro,i.nombre ")
            sql.Append(" FROM Tipos_Baremacion_OtrosTrabajos_Parametros P, Tipos_Baremacion_OtrosTrabajos_Parametros_Idiomas I ")
            sql.Append(" WHERE I.Id_parametro = P.Id_parametro ")
            ' Numbers go through the DBCache database's literal formatter instead of plain
            ' concatenation.
            sql.Append(" AND Id_Trabajo = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdTrabajo))
            sql.Append(" AND Id_Idioma = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            sql.Append(" AND Fecha_Final Is Null ")
            sql.Append(" ORDER BY P.id_parametro ")
            Return sql.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            sql = Nothing
        End Try
    End Function


    Public Function sQuerySelectOtroTrabajoParametrosIntervalos(ByVal iIdParametro As Integer) As String
        Dim sql As System.Text.StringBuilder
        Try
            sql = New System.Text.StringBuilder(264)
            ' Value list of one parameter, in interval order; concepto is the shown text and valor
            ' the stored value.
            sql.Append("SELECT p.id_parametro,  p.concepto,p.valor ")
            sql.Append(" FROM Tipos_Baremacion_OtrosTrabajos_Parametros_Intervalos P ")
            sql.Append(" WHERE ")
            sql.Append(" p.Id_Parametro = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdParametro))
            sql.Append(" ORDER BY P.id_intervalo ")
            Return sql.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            sql = Nothing
        End Try
    End Function

    Private Function sQueryEstaIdTipoDocumentoTituloEnTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            Dim sql As New System.Text.StringBuilder(168)
            Dim sIdTiposValidos As New System.Text.StringBuilder()
            ' Keeps non-blank entries and passes each through Integer.Parse, so a non-numeric
            ' entry throws and is logged. Example: " 3, 7,,12" becomes "3,7,12".
            For Each sId As String In sIdTipos.Trim.Split(","c)
                If sId.Trim <> "" Then
                    If sIdTiposValidos.Length > 0 Then sIdTiposValidos.Append(",")
                    sIdTiposValidos.Append(Integer.Parse(sId.Trim).ToString)
                End If
            Next
            sql.Append("SELECT *  ")
            sql.Append(" FROM  TIPOS_documentos_titulos ")
            sql.Append(" WHERE ")
            ' The query returns a row only when the given title id is both in the list and equal
            ' to the title checked, which makes the row count a membership test.
            sql.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTiposValidos.ToString & ")")
            sql.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)

            Return sql.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Public Function sQuerySelectTrabajos(ByVal iIdioma As Integer) As String
        Dim sql As System.Text.StringBuilder

        Try
            sql = New System.Text.StringBuilder(614)
            sql.Append("SELECT  *, ")
            ' Nombre is the section code, a space and the language name; the ordering joins the
            ' same two parts with a hyphen.
            sql.Append(" tipos_baremacion_otrostrabajos.apartado_baremo + ' ' + tipos_baremacion_otrostrabajos_idiomas.nombre AS Nombre ")
            sql.Append("FROM tipos_baremacion_otrostrabajos, tipos_baremacion_otrostrabajos_idiomas ")
            sql.Append(" WHERE ")
            sql.Append(" tipos_baremacion_otrostrabajos.id_trabajo = ")
            sql.Append(" tipos_baremacion_otrostrabajos_idiomas.id_trabajo ")
            sql.Append(" AND tipos_baremacion_otrostrabajos_idiomas.id_idioma= " & iIdioma.ToString & " ")
            sql.Append(" AND tipos_baremacion_otrostrabajos.Fecha_Final is null")
            sql.Append(" ORDER BY tipos_baremacion_otrostrabajos.apartado_baremo + '-' + tipos_baremacion_otrostrabajos_idiomas.nombre ")

            Return sql.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            sql = Nothing
        End Try
    End Function

    Public Function sQuerySelectDocumentoTituloMetodosBaremacionOtrosTrabajos(ByVal iIdTituloDocumento As Integer, ByVal iIdioma As Integer, ByVal dtFechaEntrada As DateTime) As String
        Dim sql As System.Text.StringBuilder

        Try
            sql = New System.Text.StringBuilder(614)
            sql.Append("SELECT TIPOS_Baremacion_OtrosTrabajos.*, TIPOS_Baremacion_OtrosTrabajos_Idiomas.*, ")
            sql.Append("TIPOS_Baremacion_OtrosTrabajos.Apartado_baremo + ' ' + TIPOS_Baremacion_OtrosTrabajos_Idiomas.Nombre AS Nombre, ")
            sql.Append("Tipos_Documentos_Titulos_Baremacion.Id_Tipo_Documento_Titulo , ")
            sql.Append("Tipos_Documentos_Titulos_Baremacion.Id_Metodo_Baremacion, Tipos_Documentos_Titulos_Baremacion.Calcula_Precio ")
            sql.Append(" FROM TIPOS_Baremacion_OtrosTrabajos_idiomas, TIPOS_Baremacion_OtrosTrabajos, Tipos_Documentos_Titulos_Baremacion")
            sql.Append(" WHERE TIPOS_Baremacion_OtrosTrabajos.Id_Trabajo = TIPOS_Baremacion_OtrosTrabajos_Idiomas.Id_Trabajo")
            ' Links titles to jobs through Id_Metodo_Baremacion equal to the job id, and adds the
            ' title's calcula_precio for bCompruebaCalculaPrecioYNoBases.
            sql.Append(" AND Tipos_Documentos_Titulos_Baremacion.Id_Metodo_Baremacion = TIPOS_Baremacion_OtrosTrabajos_Idiomas.Id_Trabajo ")
            sql.Append(" AND tipos_baremacion_otrostrabajos_idiomas.id_idioma= " & iIdioma.ToString & " ")
            sql.Append(" AND tipos_baremacion_otrostrabajos.Fecha_Final is null")
            sql.Append(" AND Tipos_Documentos_Titulos_Baremacion.Id_Tipo_Documento_Titulo= " & iIdTituloDocumento.ToString & "")
            sql.Append(" AND (Tipos_Documentos_Titulos_Baremacion.Fecha_Final is NULL ")
            ' Keeps title links with no end date or with an end date after the document's entry
            ' date. Example: a link ended after the document arrived is still offered for it.
            sql.Append(" OR Tipos_Documentos_Titulos_Baremacion.Fecha_Final > " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            sql.Append(" order by TIPOS_Baremacion_OtrosTrabajos.Apartado_baremo,TIPOS_Baremacion_OtrosTrabajos_Idiomas.Nombre")
            Return sql.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            sql = Nothing
        End Try
    End Function

#End Region

End Class
