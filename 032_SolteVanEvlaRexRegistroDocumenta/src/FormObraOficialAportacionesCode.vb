' Code-behind controller for the FormObraOficialAportaciones form, which it reaches through a form
' reference passed to its constructor. Form_Load reads the scale settings from the application
' configuration, fills the lookup data and the reason combo, refreshes the document data, chooses
' edit modes, applies delegation rights and picks which closing button to show. Closing runs
' optional delegates held on the form, one before Close and one after it. The previous and next
' menus move the shared document identifiers onto a neighbouring document. Other forms are opened
' by raising FormShow for a subscriber to display.
Imports Generic
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports System.Data.Common
Imports Generic.Log.Client
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion
Imports System.Configuration

Partial Public Class FormObraOficialAportacionesCode

#Region "Constante PMB Obra Oficial"
    ''' <summary>
    ''' The form this controller drives; every control read or written here goes through it, so it
    ''' must be set by the constructor before any other member runs.
    ''' </summary>
    Private m_oFrm As FormObraOficialAportaciones
    Private m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    Private m_oCache As CacheBDCliente
    Private m_WXPContextMenuGroup As Gui.Forms.WinPanel
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Set to True only as the last step of Form_Load, after every control has been filled and its
    ''' mode chosen.
    ''' </summary>
    Private m_bLanzarEventos As Boolean
    Private m_bLenguajeCargado As Boolean
    Private m_iCurrentLanguage As Integer
    Public Event FormShow As FormShowEventHandler
    Private m_iTipo As Integer
    Private m_bHayPresupuestos As Boolean
    Private m_bHayBaremacion As Boolean
    Private m_bHayFases As Boolean
    Private m_bHayHonorarios As Boolean
    Private m_bHayCambioMc As Boolean
    Private m_bHayDocumentos As Boolean
    Private m_bHayDatosTecnicos As Boolean
    Private m_bHayDatosTecnicosObraOficial As Boolean
    ''' <summary>
    ''' Identify the document being shown. MenuSiguiente and MenuAnterior overwrite them with a
    ''' neighbouring document, and put the saved values back when that document opens in another
    ''' form.
    ''' </summary>
    Friend m_iIdExpediente, m_iIdDocumento, m_iIdEnvioCompleto, m_iIdDelegacionTramite As Integer
    Friend m_iIdTipoFormato As TiposFormatos ' Tipo del formato del documento TFVisar ó EstructaDocumental 
    Friend m_iIdTituloDocumento As Integer ' Identificador del titulo del documento
    Friend m_iIdTipoTrabajoDocumento As Integer
    Private m_dSetDatosTecnicos As DataSet
    ''' <summary>
    ''' Read from the FechaInicialNuevoBaremo application setting in Form_Load.
    ''' </summary>
    Private m_dtFechaInicialNuevoBaremo As Date
    Private m_dFactorNuevoBaremo As Double
    ''' <summary>
    ''' Read from the FactorBaremoObraOficialPcHc application setting in Form_Load.
    ''' </summary>
    Private m_dFactorBaremoObraOficialPcHc As Double
    Private m_bBaremacionConfirmada As Boolean
    Private m_bDocumentoTramitado As Boolean
    Private m_bDocumentoCobrado As Boolean
    Private m_bExpedienteVPO As Boolean
    Private m_bEditandoHonorarios As Boolean
    Private m_iTipoBaremacion As Integer
    Private m_dCa As Double
    Private m_dCaAnual As Double
    Private m_dCaAnualEntrada As Double
    Private m_dPMbActual As Double
    Private m_dPMbAplicacion As Double
    Private m_dPMbEntrada As Double
    Private m_dPEM As Double
    Private m_dPMb As Double
    Private m_dHr As Double
    Private m_dHonorariosReferencia As Double
    Private m_dTableResultadoFases As DataTable
    Private m_bDatosCalculoIniciales As Boolean

    Private m_bDocumentoVisado As Boolean
    Private m_bDocumentoDatosEconomicos As Boolean

    ''' <summary>
    ''' Table and column names looked up in the loaded datasets. TIPOS_MOTIVOS_HONORARIOS_MANUALES
    ''' is used both alone and as the prefix of the qualified Id_Motivo column in Form_Load.
    ''' </summary>
    Private Const DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL As String = "Documentos_Datos_Tecnicos_ObraOficial"
    Private Const TIPOS_EXPEDIENTES_TIPOLOGIAS As String = "Tipos_Expedientes_Tipologias"
    Private Const KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS As String = "TipologiasObligatorioNumViviendas"
    Private Const KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO As String = "TiposDocumentosPemNoObligatorio"
    Private m_bObligatorioEspecificarPEM As Boolean
    Private m_bObligatorioEspecificarViviendas As Boolean
    ''' <summary>
    ''' Holds the same string as TIPOS_MODULOS, so both constants name the same table.
    ''' </summary>
    Private Const TIPOS_BAREMACION_MODULOS As String = "Tipos_Baremacion_Modulos"
    Private Const TIPOS_BAREMACION As String = "Tipos_Baremacion"
    Private Const TIPOS_FASES As String = "Tipos_Fases_Edificacion"
    Private Const TIPOS_MODULOS As String = "Tipos_Baremacion_Modulos"
    Private Const TIPOS_MOTIVOS_HONORARIOS_MANUALES As String = "Tipos_Baremacion_Motivos_Honorarios_Manuales"
    Private Const TIPOS_SUPERFICIES As String = "Tipos_Expedientes_Superficies"
    Private Const ID_TIPO_BAREMACION As String = "Id_Tipo_Baremacion"
    Private Const ID_MODULO As String = "Id_Modulo"
    Private Const MODULO As String = "Modulo"
    Private Const MODULOANO As String = "ModuloAno"
    Private Const NOMBRE As String = "Nombre"
    Private Const NOMBRE_CORTO As String = "Nombre_Corto"
    Private Const ID_FASE As String = "Id_Fase"
    Private Const ORDEN As String = "Orden"
    Private Const ID_MOTIVO_EMPTY As Integer = 0
    ''' <summary>
    ''' Grid display patterns: the first always shows two decimals with group separators, so 1234.5
    ''' shows as 1,234.50 under a culture that uses comma grouping. The second adds a third decimal
    ''' only when it is not zero, so 1.5 shows as 1.50 and 1.125 as 1.125.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    Private Const FORMATO_GRID_CELDA_CoeficienteC As String = "#,##0.00#"
    Private Const PORCEN_EXPEDIENTE_ADMIN As Double = 22
    Private Const PORCEN_EXPEDIENTE_NO_ADMIN As Double = 19
    Private Const PORCEN_VIVIENDA_SOCIAL_4 As Double = 4
    Private Const PORCEN_VIVIENDA_SOCIAL_7 As Double = 7
    Private Const PORCEN_IVA As Double = 16

    ''' <summary>
    ''' These are resource keys, in the same form as the keys passed to ResourcesPool.GetString
    ''' elsewhere in this class, not the message text itself.
    ''' </summary>
    Private Const m_MESSAGE_MODULO_MUNICIPIO_EMPTY As String = "TextMessageModuloMunicipioEmpty"
    Private Const m_MESSAGE_CONFIRMAR_BAREMACION As String = "TextMessageConfirmarBaremacionPreguntar"
    Private Const m_MESSAGE_BAREMACION_INFO_INCOMPLETA As String = "TextMessageBaremacionInfoIncompleta"
    Private Const m_MESSAGE_BAREMACION_CAMBIO_MC As String = "TextMessageBaremacionCambioMc"
    Private Const m_MESSAGE_BAREMACION_CAMBIO_MC_ENVIO_COMPLETO As String = "TextMessageBaremacionCambioMcEnvioCompleto"
    Private Const m_MESSAGE_BAREMACION_CONFIRMADA As String = "TextMessageBaremacionConfirmada"
    Private Const m_MESSAGE_BAREMACION_DOCUMENTO_TRAMITADO As String = "TextMessageBaremacionDocumentoTramitado"
    Private Const m_MESSAGE_BAREMACION_ELIMINAR As String = "TextMessageBaremacionEliminar"
    Private Const m_MESSAGE_BAREMACION_ELIMINADA As String = "TextMessageBaremacionEliminada"
    Private Const m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO As String = "TextMessageBaremacionDocumentoCobrado"
#End Region


    ''' <summary>
    ''' Stores the form reference and creates the context menu group. The parameter is never
    ''' reassigned, so ByRef has no effect here.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormObraOficialAportaciones)
        MyBase.New()
        Try
            m_oFrm = frmForm
            m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters: configuration, then lookup data, then Refrescar, then edit
    ''' modes, then the security check, then button layout. The load flags are set last, so handlers
    ''' that check them stay inactive while loading runs.
    ''' </summary>
    Friend Sub Form_Load()
        Dim oEx As System.Exception

        Try

#Region "Cargamos el ConfiguraciÓn"
            ' The setting string is converted implicitly to Double here and to Date below. If the
            ' conversion fails, the original exception is dropped and a BusinessException with a
            ' fixed message is thrown in its place.
            Try
                m_dFactorBaremoObraOficialPcHc = ConfigurationSettings.AppSettings("FactorBaremoObraOficialPcHc")
            Catch ex As Exception
                oEx = ex
                Throw New BusinessException("New scale configuration not found")
            End Try

            Try
                m_dtFechaInicialNuevoBaremo = ConfigurationSettings.AppSettings("FechaInicialNuevoBaremo")
            Catch ex As Exception
                oEx = ex
                Throw New BusinessException("New scale configuration not found")
            End Try
#End Region

            'Cargar Cache DataSets
            CargarTiposSinIdioma()
            ' Runs after CargarTiposSinIdioma and takes its rows from m_dSetTipos.
            CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, NOMBRE, TIPOS_MOTIVOS_HONORARIOS_MANUALES & ".Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, Nothing)

            ' Zero decimal digits makes both dwelling counts whole numbers.
            m_oFrm.textboxNumeroViviendas.NumberOfDecimalDigits = 0
            m_oFrm.textboxNumeroViviendasAfectadas.NumberOfDecimalDigits = 0

            ' The checks below read m_bHayDatosTecnicosObraOficial and m_dSetDatosTecnicos, so
            ' those must be current by this point.
            Refrescar()

            ' When the document has no official-works technical data yet, the technical data,
            ' states, coefficients and scale sections open in edit mode so the data can be
            ' entered.
            If Not m_bHayDatosTecnicosObraOficial Then
                ModoEdicionDatosTecnicosObraOficial()
                ModoEdicionDatosTecnicosEstados()
                VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion()
                m_oFrm.groupCoeficientes.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ModoEdicionBaremacion()
            End If

            ' Runs after the modes above, so it sees which sections are being edited.
            CompruebaObligatoriedadDatosTecnicos()
            HabilitacionForm()

            ' The second argument is a resource key for the tooltip text, not the text itself.
            m_oFrm.WinToolTipDocumento.AddControl(m_oFrm.checkboxRecalculo, "TextToolTipRevisionObraOficialRecalculo")
            m_oFrm.WinToolTipDocumento.AddControl(m_oFrm.CheckBoxCobrado, "TextToolTipRevisionObraOficialCobrado")
            m_oFrm.WinToolTipDocumento.AddControl(m_oFrm.checkboxAnulado, "TextToolTipRevisionObraOficialAnulado")
            m_oFrm.WinToolTipDocumento.AddControl(m_oFrm.checkBoxConfirmar, "TextToolTipRevisionObraOficialConfirmar")
            m_oFrm.WinToolTipDocumento.AddControl(m_oFrm.checkBoxError, "TextToolTipRevisionObraOficialErrorObjetivo")

#Region "Seguridad"
            ' While TORNERA is set, delegation edit rights are not checked and the
            ' controls keep the modes chosen above.
            If Not TORNERA Then
                ' Reads the first row of the DelegacionTramite table. An empty table raises an
                ' exception, which the outer handler logs. When the user lacks edit rights,
                ' consultation mode replaces whatever modes were set above.
                If Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(Me.m_dSetDatosTecnicos.Tables("DelegacionTramite").Rows(0)("id_delegacion_tramite")) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If
#End Region

            ' When a before-close action is registered, Finalizar takes Cancelar's place and
            ' position, so closing runs the delegates through buttonFinalizar_Click.
            If m_oFrm.m_dlgBeforeCloseAction IsNot Nothing Then
                m_oFrm.buttonCancelar.Visible = False
                m_oFrm.buttonFinalizar.Top = m_oFrm.buttonCancelar.Top
                m_oFrm.buttonFinalizar.Left = m_oFrm.buttonCancelar.Left
                m_oFrm.buttonFinalizar.Visible = True
            Else
                m_oFrm.buttonFinalizar.Visible = False
                m_oFrm.buttonCancelar.Visible = True
            End If

            ' buttonCalcPmb_Click checks m_bFormLoad, so it does nothing until this point.
            m_oFrm.m_bFormLoad = True
            m_bLanzarEventos = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the before-close delegate before Close and the finalizing delegate after it. Each
    ''' delegate is cleared right after it is called, so it runs at most once. The form is disposed
    ''' last, after the cursor is restored.
    ''' </summary>
    Friend Sub buttonFinalizar_Click()
        Try

            m_oFrm.Cursor = Cursors.WaitCursor
            If m_oFrm.m_dlgBeforeCloseAction IsNot Nothing Then
                m_oFrm.m_dlgBeforeCloseAction()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If
            m_oFrm.Refresh()
            m_oFrm.Close()
            If m_oFrm.m_dlgFinalizingAction IsNot Nothing Then
                m_oFrm.m_dlgFinalizingAction()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If
            m_oFrm.Cursor = Cursors.Default
            m_oFrm.Refresh()
            m_oFrm.Dispose()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' No clean-up is done on close; the handler only keeps the class's exception pattern.
    ''' </summary>
    Friend Sub FormDatosTecnicosBaremacion_Closed()
        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same delegate sequence as buttonFinalizar_Click, without the cursor changes and refreshes.
    ''' </summary>
    Friend Sub FormDatosTecnicosBaremacion_Finalizar()
        Try
            If m_oFrm.m_dlgBeforeCloseAction IsNot Nothing Then
                m_oFrm.m_dlgBeforeCloseAction()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If
            m_oFrm.Close()
            If m_oFrm.m_dlgFinalizingAction IsNot Nothing Then
                m_oFrm.m_dlgFinalizingAction()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If
            m_oFrm.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the phases dialog modally for the current file and document, then disposes it once it
    ''' returns.
    ''' </summary>
    Friend Sub MuestraFases()
        Dim oFrmFases As FormDocumentosFases

        Try

            oFrmFases = New FormDocumentosFases(m_iIdExpediente, m_iIdDocumento)
            oFrmFases.ChangeLanguage(ResourcesPool.Manager)
            oFrmFases.ShowDialog()
            oFrmFases.Dispose()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a form by document format. For a processed document, the signing form opens only
    ''' once the server confirms the signed state; otherwise an error is shown. For a digital
    ''' document, the document-structure form opens until m_bDocumentoVisado is set, and the signing
    ''' form after that. Any other format does nothing.
    ''' </summary>
    Friend Sub MenuVisar()
        Dim oFrmVisar As FormVisado
        Dim oFrmEstructuraDoc As FormEstructuraDocumental
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If m_oFrm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Tramitado Then
                oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                If oDocumento.ComprobarEstados(Me.m_iIdExpediente, Me.m_iIdDocumento, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Visado) Then
                    oFrmVisar = New FormVisado(Me.m_iIdExpediente, Me.m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oFrmVisar, True)
                Else
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
                End If
            ElseIf m_oFrm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Digital Then
                If Not m_bDocumentoVisado Then
                    oFrmEstructuraDoc = New FormEstructuraDocumental(Me.m_iIdExpediente)
                    RaiseEvent FormShow(oFrmEstructuraDoc, True)
                Else
                    ' Visado
                    oFrmVisar = New FormVisado(Me.m_iIdExpediente, Me.m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oFrmVisar, True)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on failure, so the reference is dropped either way.
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next document of the same file. The current identifiers are saved first so they
    ''' can be restored, and nothing changes if the server returns no rows. Only the first returned
    ''' row is used.
    ''' </summary>
    Friend Sub MenuSiguiente(sender As Object, e As EventArgs)
        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dtbSigDoc As DataTable
        Dim iIdDocumento As Integer
        Dim iIdEnvioCompleto, iIdTipoTrabajoDocumento, iIdTituloDocumento, iIdDelegacionTramite As Integer
        Dim iIdTipoFormato As TiposFormatos
        Dim oFrmDocumento As FormDatosTecnicosOtrosTrabajos

        Try
            oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            iIdDocumento = Me.m_iIdDocumento
            iIdEnvioCompleto = Me.m_iIdEnvioCompleto
            iIdTipoTrabajoDocumento = Me.m_iIdTipoTrabajoDocumento
            iIdTituloDocumento = Me.m_iIdTituloDocumento
            iIdTipoFormato = Me.m_iIdTipoFormato
            iIdDelegacionTramite = Me.m_iIdDelegacionTramite
            dtbSigDoc = oDoc.CompruebaDocumentoSiguienteDatos(Me.m_oFrm.IdExpediente, Me.m_oFrm.IdDocumento)

            If dtbSigDoc.Rows.Count > 0 Then
                '' Asignamos el identificador del documento siguente al formulario de RevisionDocumentacion
                Me.m_iIdDocumento = CInt(dtbSigDoc.Rows(0).Item("id_documento"))
                Me.m_iIdEnvioCompleto = CInt(dtbSigDoc.Rows(0).Item("enviocompleto"))
                Me.m_iIdTipoTrabajoDocumento = CInt(dtbSigDoc.Rows(0).Item("id_tipo_trabajo"))
                ' A null title id is stored as -1.
                If Not dtbSigDoc.Rows(0).Item("id_tipo_documento_titulo") Is DBNull.Value Then

                    Me.m_iIdTituloDocumento = CInt(dtbSigDoc.Rows(0).Item("id_tipo_documento_titulo"))
                Else
                    Me.m_iIdTituloDocumento = -1
                End If
                Me.m_iIdTipoFormato = CInt(dtbSigDoc.Rows(0).Item("id_tratamiento_Formato"))
                Me.m_iIdDelegacionTramite = CInt(dtbSigDoc.Rows(0).Item("id_delegacion_Tramite"))
                '' Cambiamos el codigo del expediente-documento
                m_oFrm.ExpedienteCodigo = m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")) & ", " & m_oFrm.IdDocumento.ToString()

                '' Abrimos el formulario correspondiente al tipo de trabajo del documento.
                If dtbSigDoc.Rows(0).Item("id_tipo_trabajo") = SolteVan.ComponentesDeServidor.Constantes.TiposTrabajos.CERTIFICADOS_FINALES_OBRA Then

                    ' A document of the same work type stays in this form: the form id and title
                    ' are rebuilt and the data is reloaded.
                    m_oFrm.FormId = "ObraOficialAportaciones " & m_oFrm.IdExpediente.ToString() & "," & m_oFrm.IdDocumento.ToString()
                    m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " (" & m_oFrm.ExpedienteCodigo & ")"
                    Me.Refrescar()

                Else

                    ' Any other work type opens in FormDatosTecnicosOtrosTrabajos. Once FormShow
                    ' returns, the saved identifiers and the code are put back, so this form still
                    ' refers to its own document.
                    oFrmDocumento = New FormDatosTecnicosOtrosTrabajos(m_oFrm.IdExpediente, m_oFrm.IdDocumento, m_oFrm.ExpedienteCodigo, m_oFrm.IdTipoTrabajo, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oFrmDocumento, True)

                    '' Al finalizar depues de crear el carta-exposicion, recuperamos las propiedades de la instancia
                    Me.m_iIdDocumento = iIdDocumento
                    Me.m_iIdEnvioCompleto = iIdEnvioCompleto
                    Me.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
                    Me.m_iIdTituloDocumento = iIdTituloDocumento
                    Me.m_iIdTipoFormato = iIdTipoFormato
                    Me.m_iIdDelegacionTramite = iIdDelegacionTramite
                    '' Volvemos a coger el codigo del documento que hemos modificado anteriormente
                    '' para poder mostrar en pantalla el código del expediente-documento correspondiente a este formulario.
                    m_oFrm.ExpedienteCodigo = m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")) & ", " & m_oFrm.IdDocumento.ToString()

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
    ''' Mirror of MenuSiguiente using the previous document. It follows the same save, overwrite and
    ''' restore steps, the same -1 for a null title, and needs the same comma in the code.
    ''' </summary>
    Friend Sub MenuAnterior(sender As Object, e As EventArgs)
        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dtbAntDoc As DataTable
        Dim iIdDocumento As Integer
        Dim iIdEnvioCompleto, iIdTipoTrabajoDocumento, iIdTituloDocumento, iIdDelegacionTramite As Integer
        Dim iIdTipoFormato As TiposFormatos
        Dim oFrmDocumento As FormDatosTecnicosOtrosTrabajos

        Try
            oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            iIdDocumento = Me.m_iIdDocumento
            iIdEnvioCompleto = Me.m_iIdEnvioCompleto
            iIdTipoTrabajoDocumento = Me.m_iIdTipoTrabajoDocumento
            iIdTituloDocumento = Me.m_iIdTituloDocumento
            iIdTipoFormato = Me.m_iIdTipoFormato
            iIdDelegacionTramite = Me.m_iIdDelegacionTramite
            dtbAntDoc = oDoc.CompruebaDocumentoAnteriorDatos(Me.m_oFrm.IdExpediente, Me.m_oFrm.IdDocumento)

            If dtbAntDoc.Rows.Count > 0 Then
                '' Asignamos el identificador del documento anterior al formulario de RevisionDocumentacion
                Me.m_iIdDocumento = CInt(dtbAntDoc.Rows(0).Item("id_documento"))
                Me.m_iIdEnvioCompleto = CInt(dtbAntDoc.Rows(0).Item("enviocompleto"))
                Me.m_iIdTipoTrabajoDocumento = CInt(dtbAntDoc.Rows(0).Item("id_tipo_trabajo"))
                ' A null title id is stored as -1.
                If Not dtbAntDoc.Rows(0).Item("id_tipo_documento_titulo") Is DBNull.Value Then
                    Me.m_iIdTituloDocumento = CInt(dtbAntDoc.Rows(0).Item("id_tipo_documento_titulo"))
                Else
                    Me.m_iIdTituloDocumento = -1
                End If
                Me.m_iIdTipoFormato = CInt(dtbAntDoc.Rows(0).Item("id_tratamiento_Formato"))
                Me.m_iIdDelegacionTramite = CInt(dtbAntDoc.Rows(0).Item("id_delegacion_Tramite"))
                '' Cambiamos el codigo del expediente-documento
                m_oFrm.ExpedienteCodigo = m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")) & ", " & m_oFrm.IdDocumento.ToString()

                '' Abrimos el formulario correspondiente al tipo de trabajo del documento.
                If dtbAntDoc.Rows(0).Item("id_tipo_trabajo") = SolteVan.ComponentesDeServidor.Constantes.TiposTrabajos.CERTIFICADOS_FINALES_OBRA Then

                    ' Same work type: the form stays open and reloads with the previous document.
                    m_oFrm.FormId = "ObraOficialAportaciones " & m_oFrm.IdExpediente.ToString() & "," & m_oFrm.IdDocumento.ToString()
                    m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " (" & m_oFrm.ExpedienteCodigo & ")"
                    Me.Refrescar()

                Else

                    ' Other work types open in their own form, after which the saved identifiers
                    ' are restored.
                    oFrmDocumento = New FormDatosTecnicosOtrosTrabajos(m_oFrm.IdExpediente, m_oFrm.IdDocumento, m_oFrm.ExpedienteCodigo, m_oFrm.IdTipoTrabajo, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
                    RaiseEvent FormShow(oFrmDocumento, True)

                    '' Al finalizar depues de crear el carta-exposicion, recuperamos las propiedades de la instancia
                    Me.m_iIdDocumento = iIdDocumento
                    Me.m_iIdEnvioCompleto = iIdEnvioCompleto
                    Me.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
                    Me.m_iIdTituloDocumento = iIdTituloDocumento
                    Me.m_iIdTipoFormato = iIdTipoFormato
                    Me.m_iIdDelegacionTramite = iIdDelegacionTramite
                    '' Volvemos a coger el codigo del documento que hemos modificado anteriormente
                    '' para poder mostrar en pantalla el código del expediente-documento correspondiente a este formulario.
                    m_oFrm.ExpedienteCodigo = m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")) & ", " & m_oFrm.IdDocumento.ToString()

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
    ''' Ignored until Form_Load has finished. MuestraPmb runs before RecalcularEnPantalla, so the
    ''' recalculation sees the value it shows.
    ''' </summary>
    Friend Sub buttonCalcPmb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            If m_oFrm.m_bFormLoad Then
                MuestraPmb()
                RecalcularEnPantalla()
            End If

        Catch ex As LogSavedException
            ' As an event handler, it shows errors to the user instead of rethrowing them. An
            ' already logged exception is shown with its message; any other is logged first and
            ' shown with the default error text.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Enter does the same work as the calculate button, but without the m_bFormLoad check.
    ''' </summary>
    Friend Sub textboxpc_KeyDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
                MuestraPmb()
                RecalcularEnPantalla()
            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
