' Drives the technical-data form for a new complexity calculation. It holds the form's state,
' fills default values into new rows of the surfaces grid, and sends grid edits and the save,
' cancel and finish actions into recalculation and persistence helpers. Load runs a fixed sequence
' before enabling controls, and a successful save or a cancel ends with Refrescar followed by
' ModoConsulta, so the form goes back to consult mode and shows reloaded data. The grid handlers
' share m_bComprobarMargenSeguridad and the row-id counters. Every member handles errors the same
' way: a LogSavedException passes through, and any other exception is logged remotely once and
' replaced by a new LogSavedException.
Option Explicit On
Option Strict On
Imports Generic
Imports Generic.Log
Imports System.Data.OleDb
Imports Generic.Resources
Imports Generic.DataManager
Imports System.Windows.Forms
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Comun
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.EvlaRex.RegistroDocumental.Comun
Imports System.Linq

Partial Public Class FormDatosTecnicosNuevoCalculoCode
    ''' <summary>
    ''' The form this code drives. Every handler reads and writes the form's controls through this
    ''' reference, so it must be set before any other member runs, and both constructors set it
    ''' first.
    ''' </summary>
    Friend m_oFrm As FormDatosTecnicosNuevoCalculo

#Region "Events"
    Public Event FormShow As FormShowEventHandler

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Binds only the form and the current language. With this overload the ids, the document
    ''' format and the complexity calculator keep their default values. FormId is joined without a
    ''' space, so an expediente code of E12 gives "Dat. Sup.E12".
    ''' </summary>
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicosNuevoCalculo)
        Try
            m_oFrm = ofrmDatosTecnicos
            m_oFrm.FormId = "Dat. Sup." & m_oFrm.ExpedienteCodigo
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged further down, so it is passed on
            ' unchanged. Only other exceptions are logged here and wrapped, which keeps each error
            ' in the remote log once.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Full overload. It stores the ids, the format and the complete-submission flag, and it
    ''' creates the complexity calculator for the document title type.
    ''' </summary>
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicosNuevoCalculo, _
                   ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, _
                   ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, _
                   ByVal iIdDelegacionTramite As Integer, ByVal iIdTipoTrabajoDocumento As Integer)
        Try
            m_oFrm = ofrmDatosTecnicos
            m_oFrm.FormId = "Dat. Sup." & m_oFrm.ExpedienteCodigo
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_iFormatoDocumento = iFormatoDocumento
            m_iEnvioCompleto = iEnvioCompleto
            m_iIdDelegacionTramite = iIdDelegacionTramite
            m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            ' The language value is converted by its number into the calculator's own Idioma enum,
            ' so both enums must keep matching numeric values.
            m_oCalculoComplejidad = New NuevoCalculoComplejidad(m_iIdTipoDocumentoTitulo, CType(ResourcesPool.ActualLanguage, NuevoCalculoComplejidad.Idioma), "DBCache", "DBCache")
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Atributes privates"

    Private m_dSetTipos As DataSet

    Friend m_dSetDatosTecnicos As DataSet
    Private m_dtDatosTecnicosAdaptado As DataTable

    Private m_dtComplejidad As DataTable

    Private m_UsosActivos As ArrayList

    Friend m_UsosVivienda As ArrayList

    Private m_iCurrentLanguage As LanguagesClass.Languages

    Private m_bLenguajeCargado As Boolean

    Friend m_bFormLoad As Boolean

    Private m_bRefrescando As Boolean

    Private m_bCambiandoAModoConsulta As Boolean

    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_iIdTipoDocumentoTitulo As Integer
    Friend m_iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos
    Friend m_iEnvioCompleto As Integer
    Friend m_iIdDelegacionTramite As Integer
    Friend m_iIdTipoTrabajoDocumento As Integer
    Private m_iUsosDistintos As Integer

    ''' <summary>
    ''' Last transformation id given to a new grid row. RowInserting increments it before writing it
    ''' to column 4, so starting from 0 the first inserted row gets 1.
    ''' </summary>
    Private m_iIdFilaTransformacionUltimo As Integer = 0
    ''' <summary>
    ''' Last surface id. RowInserting increments it and writes it as text to column 1, so a value of
    ''' 7 becomes 8 for the new row.
    ''' </summary>
    Private m_iIdSuperficie As Integer

    ''' <summary>
    ''' Records whether the baremación has been confirmed. btnGuardar asks for confirmation only
    ''' while this is False, and sets it to True after the user answers Yes.
    ''' </summary>
    Private m_bBaremacionConfirmada As Boolean
    Private m_bDocumentoVisado As Boolean
    Private m_bDocumentoTramitado As Boolean
    Private m_bDocumentoCobrado As Boolean
    Private m_bDocumentoDatosEconomicos As Boolean
    Private m_bDocumentoEnTramite As Boolean
    Private m_bHayBaremacion As Boolean
    Private m_bPrecioFijo As Boolean
    Private m_bDificultadFija As Boolean
    ''' <summary>
    ''' Raised to True only around the recalculation that GridSuperficies_CurrentCellKeyDown
    ''' triggers from the last column, so only that recalculation sees it set.
    ''' </summary>
    Friend m_bComprobarMargenSeguridad As Boolean

    Private m_GroupBoxTiposModificacionesLocationYOriginal As Integer
    Private m_GroupBoxDocumentacionParcialLocationYOriginal As Integer
    Private m_GroupBoxTipoObraLocationYOriginal As Integer
    Private m_GroupBoxSuperficiesLocationYOriginal As Integer
    Private m_GroupBoxDatosTecnicosLocationYOriginal As Integer
    Private m_GroupBoxComplejidadLocationYOriginal As Integer
    Private m_PanelBotonesLocationYOriginal As Integer
    Private m_PanelFinalizarLocationYOriginal As Integer
    Private m_CheckDirObraLocationYOriginal As Integer

    Private m_bObligatorioEspecificarViviendas As Boolean
    Private m_bObligatorioEspecificarPEM As Boolean

    Private m_lUsos As Collection

    Private m_dCdv As Double
    Private m_dSuperficieTotal As Double
    Private m_dSuperficieTotalNP As Double
    Private m_dSuperficieTotalRE As Double
    Private m_dSuperficieTotalNP_A As Double
    Private m_dSuperficieTotalRE_A As Double
    Private m_dSuperficieTotalVivienda As Double

    Private m_dFactorEstructura As Double = 0.0
    Private m_dFactorEstructuraObraNueva As Double = 0.0
    Private m_dFactorEstructuraReforma As Double = 0.0
    Private m_dFactorObra As Double = 0.0
    Private m_dFactorObraObraNueva As Double = 0.0
    Private m_dFactorObraReforma As Double = 0.0
    Private m_dFactorEstructuraDemolicionParcial As Double = 0.0

    ''' <summary>
    ''' Chooses the save path in btnGuardar. True saves only the complexity data after its own
    ''' mandatory-field check. False runs the full validation chain and saves the whole calculation.
    ''' </summary>
    Private m_bEditandoCalculo As Boolean

    Private m_oCalculoComplejidad As NuevoCalculoComplejidad
#End Region

#Region "Atributes constants"
    Private Const TABLA_SUPERFICIES As String = "DocumentoSuperficies"
    Private Const TABLA_DATOS_TECNICOS As String = "DocumentoDatosTecnicos"
    Private Const TABLA_DOCUMENTO_TIPOS_MODIFICACIONES As String = "TiposModificaciones"
    Private Const TABLA_DOCUMENTO_TIPO_OBRA As String = "TipoObra"
    Private Const TABLA_DOCUMENTO_ELEMENTOS_SINGULARES As String = "ElementosSingulares"
    Private Const TABLA_DOCUMENTO_DOC_PARCIAL_VISADA As String = "DocumentacionParcialVisada"
    Private Const TABLA_DOCUMENTO_REFORMAS_PARCIALES As String = "ReformasParciales"
    Private Const TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES As String = "ReformasParcialesInstalaciones"
    Private Const TABLA_DOCUMENTO_HONORARIOS As String = "Honorarios"

    Private Const TABLA_TIPOS_DOCUMENTOS_TITULOS As String = "DocumentosTitulos"
    Private Const TABLA_TIPOS_PLANTAS As String = "TIPOS_Baremacion_Plantas"
    Private Const TABLA_TIPOS_FORMATOS As String = "TIPOS_Formatos"
    Private Const TABLA_TIPOS_USO As String = "Tipos_Usos_Supervision_Tecnica"
    Private Const TABLA_TIPOS_ELEMENTOS_SINGULARES As String = "Tipos_Elementos_Singulares"
    Private Const TABLA_TIPOS_DOCUMENTACION_PARCIAL As String = "Tipos_Documentacion_Parcial"
    Private Const TABLA_TIPOS_REFORMAS_PARCIALES As String = "Tipos_Reformas_Parciales"
    Private Const TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES As String = "Tipos_Reformas_Parciales_Instalaciones"
    Private Const TABLA_TIPOS_COEFICIENTES As String = "Tipos_Coeficientes_Calculo_Complejidad"

    Private Const TABLA_DOCUMENTO As String = "Documento"

    Private Const TIPOS_MOTIVOS_HONORARIOS_MANUALES As String = "Tipos_Baremacion_Motivos_Honorarios_Manuales"

    ''' <summary>
    ''' These ids are kept as strings, so they are compared as text and not as numbers.
    ''' </summary>
    Private Const ID_DOC_PARCIAL_ESS As String = "2"
    Private Const ID_DOC_PARCIAL_EBSS As String = "3"

    ''' <summary>
    ''' A .NET custom numeric format with at least one integer digit and exactly two decimals, so
    ''' 3.456 is shown as 3.46 and 0.5 as 0.50.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_SUPERFICIE As String = "#0.00"

    ''' <summary>
    ''' Clave que nos indica si la tipología del expediente obliga a introducir un número de viviendas
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS As String = "TipologiasObligatorioNumViviendas"

    ''' <summary>
    ''' Clave que indica cuales no son obligatorios como tipo de documento percibido de
    ''' materiales y ejecución material
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO As String = "TiposDocumentosPemNoObligatorio"
    ''' <summary>
    ''' Clave que obtiene qué tipos de documentos son obligatorios indicar el número de viviendas.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS As String = "TiposDocumentosViviendasObligatorias"

    Private Const TIPOS_EXPEDIENTES_TIPOLOGIAS As String = "Tipos_Expedientes_Tipologias"

    Private Const KEY_VIVIENDAS_INTERVALOS As String = "ViviendasIntervalosNuevoCalculo"
    Private Const KEY_MARGENES_SUPERIORES As String = "MargenesSuperioresNuevoCalculo"
    Private Const KEY_MARGENES_INFERIORES As String = "MargenesInferioresNuevoCalculo"

    Private Const KEY_USO_VIVIENDA As String = "UsoViviendaNuevoCalculo"

    Private Const KEY_VIVIENDAS_MINIMAS_AVISO_ADICIONAL As String = "ViviendasMinimasAvisoAdicional"
    Private Const KEY_VIVIENDASAFECTADAS_MINIMAS_AVISO_ADICIONAL As String = "ViviendasAfectadasMinimasAvisoAdicional"
    Private Const KEY_DOCUMENTOS_PERMITEN_ELEMENTOS_SINGULARES As String = "DocumentosQuePermitenElementosSingulares"
    Private Const KEY_REFORMAS_PARCIALES_NO_PERMITIDAS_EN_MEMORIAS_OBRA_MENORES As String = "TiposReformasParcialesNoPermitidasParaMemoriaObraMenores"
#End Region

#Region "Methods friend"

#Region "Events Forms"
    ''' <summary>
    ''' The steps run in a fixed order. m_UsosVivienda is created before Refrescar runs, the types
    ''' dataset is loaded before the refresh, and ModoConsulta puts the form into consult mode
    ''' before Mensajes and the finish-panel setup.
    ''' </summary>
    Friend Sub FormDatosTecnicos_Load()
        Try
            m_UsosVivienda = New ArrayList()
            InicializarEmplazamientos()
            CargaDataSetTipos()
            ConfigurarToolTip()
            Refrescar()
            ModoConsulta()
            Mensajes()

            ' A before-close action means the form was opened as a step the user has to finish. In
            ' that case the Finalizar panel and button are shown and MenuEditar is called; without
            ' the action, both stay hidden.
            If Not (m_oFrm.m_dlgBeforeCloseAction Is Nothing) Then
                m_oFrm.PanelFinalizar.Visible = True
                m_oFrm.buttonFinalizar.Visible = True

                MenuEditar()
            Else
                m_oFrm.PanelFinalizar.Visible = False
                m_oFrm.buttonFinalizar.Visible = False
            End If

            ' Runs after the mode switch and the panel setup, so its enabling is applied on top of
            ' them.
            HabilitacionForm()

            'Petición Cambio PSAT-2113  27/03/2018
            If (ComponentesDeServidor.Constantes.TORNERA = False) Then

                ' Outside TORNERA, a user without edit permission on the processing delegation
                ' gets the delegation consult-only controls. This is the last step of the load, so
                ' nothing later in this method changes it.
                If (Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_iIdDelegacionTramite) = False) Then
                    ControlesModoConsultaDelegacion()
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#Region "Botones acciones"

    ''' <summary>
    ''' Saving is allowed outside TORNERA. Inside TORNERA it is allowed when the connected user is
    ''' userwebcall (compared in lower case) or when DameDocumentosEnvioCompleto returns 0 for this
    ''' expediente and document. In every other case only a message is shown.
    ''' </summary>
    Friend Sub btnGuardar_Click()
        Dim oDocumento As Documento
        Dim oFilaSuperficie As DataRow

        Try
            oDocumento = New Documento
            If Not (ComponentesDeServidor.Constantes.TORNERA = True _
            AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") _
            OrElse _
            ((ComponentesDeServidor.Constantes.TORNERA = True) And (oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0)) Then

                'Funcionalidad de guardado en caliente
                Try
                    ' Moves the current cell one row down so that a value still being typed
                    ' reaches the grid before the checks read it. Any exception from the move is
                    ' ignored and saving continues.
                    Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(Me.m_oFrm.GridSuperficies.CurrentCell.RowIndex + 1, Me.m_oFrm.GridSuperficies.CurrentCell.ColIndex)
                Catch ex As Exception
                End Try

                ' In both branches, Refrescar and ModoConsulta run only after the checks pass. A
                ' failed check leaves the form in edit mode with the user's values.
                If Me.m_bEditandoCalculo Then
                    If Me.ComprobarCamposObligatoriosCalculoComplejidad() Then
                        Me.m_oFrm.Cursor = Cursors.WaitCursor
                        Me.GuardarDatosTecnicosComplejidad()

                        Me.Refrescar()
                        Me.ModoConsulta()
                    End If
                Else
                    ' AndAlso stops at the first check that fails, so later checks and their
                    ' messages run only when every earlier check has passed.
                    If Me.ComprobarDatos() AndAlso _
                        Me.ComprobarCamposObligatoriosDatosTecnicos() AndAlso _
                        Me.ComprobarCamposObligatoriosCalculoComplejidad AndAlso _
                        Me.CompruebaCalculoConValoresControles AndAlso _
                        Me.ControlHeuristicoViviendas Then

                        Me.m_oFrm.Cursor = Cursors.WaitCursor

                        Me.GuardarCalculoDatosTecnicosComplejidad()

                        ' Confirmation is asked only outside TORNERA. If the user answers No,
                        ' m_bBaremacionConfirmada stays False and the question is asked again on
                        ' the next save.
                        If (Not Me.m_bBaremacionConfirmada And ComponentesDeServidor.Constantes.TORNERA = False) Then
                            If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes) Then
                                Me.InsertarEstadoBaremacionConfirmada()
                                Me.MostrarConfirmacionBaremacion(True)
                                Me.m_bBaremacionConfirmada = True
                            End If
                        End If

                        Me.Refrescar()
                        Me.ModoConsulta()
                    End If
                End If
            Else ''ESTUDIO y documento con envio completo
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on every exit path, so the wait cursor is reset even when validation fails or
            ' an exception is wrapped.
            Me.m_oFrm.Cursor = Cursors.Default
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Discards edits by reloading through Refrescar and returning to consult mode. The surfaces
    ''' edit command is re-enabled first, and layout is suspended so the controls are laid out once.
    ''' </summary>
    Friend Sub btnCancelar_Click()
        Try
            Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = True

            Me.m_oFrm.SuspendLayout()
            Me.Refrescar()
            Me.ModoConsulta()

            Me.m_oFrm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the message, then selects all of the box's text and gives it focus so the user can
    ''' type the value again straight away.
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
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' The before-close action runs while the form is still open, then the form is closed, and the
    ''' finalizing action runs after closing. Each delegate is cleared after it is invoked, so it
    ''' runs at most once, and the form is disposed last.
    ''' </summary>
    Friend Sub FormDatosTecnicos_Finalizar()
        Try
            Me.m_oFrm.Cursor = Cursors.WaitCursor
            If Not (m_oFrm.m_dlgBeforeCloseAction Is Nothing) Then
                m_oFrm.m_dlgBeforeCloseAction.Invoke()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If
            m_oFrm.Refresh()
            m_oFrm.Close()

            If Not (m_oFrm.m_dlgFinalizingAction Is Nothing) Then
                m_oFrm.m_dlgFinalizingAction.Invoke()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If

            Me.m_oFrm.Cursor = Cursors.Default
            Me.m_oFrm.Refresh()
            Me.m_oFrm.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

#End Region

#Region "Grid"
    Friend Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            Dim oCeldaActual As Syncfusion.Windows.Forms.Grid.GridCurrentCell = Me.m_oFrm.GridSuperficies.CurrentCell

            ' The column index equal to the binder's column count is the last bound column. Only
            ' Enter or Tab pressed there triggers the recalculation with the margin check.
            If oCeldaActual.ColIndex = Me.m_oFrm.GridSuperficies.Binder.InternalColumns.Count Then
                If (e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Tab) Then
                    ' The flag is lowered right after the call, so other calls to
                    ' ActualizarDatosComplejidad run without the margin check.
                    Me.m_bComprobarMargenSeguridad = True
                    Me.ActualizarDatosComplejidad()
                    Me.m_bComprobarMargenSeguridad = False

                    ' Jumps to column 5 of the next row, which is the column that RowInserting
                    ' leaves empty for the next entry.
                    Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCeldaActual.RowIndex + 1, 5)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub GridSuperficies_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            'Cuando clicamos en la columna de reformas parciales (axonometrica), se actualizan los datos de complejidad
            'Dado que desde el form de reformas se recuperan los datos necesarios para la complejidad
            If (e.ColIndex = 12 _
            Or e.ColIndex = 13) AndAlso e.RowIndex > 0 Then

                Me.ActualizarDatosComplejidad()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            'Guardado en caliente, le da más responsabilidad al evento
            oCurrentCell = Me.m_oFrm.GridSuperficies.CurrentCell
            ' Every change of current cell recalculates. In columns 12 and 13 the recalculation
            ' runs twice, once from this test and once from the call below it.
            If oCurrentCell.ColIndex = 12 _
            Or oCurrentCell.ColIndex = 13 Then
                Me.ActualizarDatosComplejidad()
            End If

            'This makes sure to refresh necessary combobox information if there is a change on the row
            Me.ActualizarDatosComplejidad()
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new surfaces row with defaults: new transformation and surface ids, the owning
    ''' expediente and document, an empty column 5, zero in column 7, empty text in columns 8 and 9,
    ''' and numeric defaults from column 12 onward.
    ''' </summary>
    Friend Sub GridSuperficies_RowInserting(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Dim i As Integer

        Try
            Me.m_iIdFilaTransformacionUltimo += 1
            Me.m_iIdSuperficie += 1

            Dim gridSuperficies As WinDataGrid = Me.m_oFrm.GridSuperficies

            gridSuperficies.Item(e.RowIndex, 4).CellValue = Me.m_iIdFilaTransformacionUltimo
            gridSuperficies.Item(e.RowIndex, 2).Text = CStr(Me.m_iIdExpediente)
            gridSuperficies.Item(e.RowIndex, 3).Text = CStr(Me.m_iIdDocumento)
            gridSuperficies.Item(e.RowIndex, 5).CellValue = System.DBNull.Value
            gridSuperficies.Item(e.RowIndex, 1).Text = CStr(Me.m_iIdSuperficie)
            gridSuperficies.Item(e.RowIndex, 7).CellValue = 0
            gridSuperficies.Item(e.RowIndex, 8).CellValue = ""
            gridSuperficies.Item(e.RowIndex, 9).CellValue = ""


            ' Columns 12 and 13 get 0 only when they are still null, so a value already present is
            ' kept.
            If gridSuperficies.Item(e.RowIndex, 12).CellValue Is DBNull.Value Then gridSuperficies.Item(e.RowIndex, 12).CellValue = 0
            If gridSuperficies.Item(e.RowIndex, 13).CellValue Is DBNull.Value Then gridSuperficies.Item(e.RowIndex, 13).CellValue = 0

            ' A row added for reform work without new construction starts with column 12 set to 1.
            ' For example, Reforma parcial checked and Obra nueva unchecked gives 1; with Obra
            ' nueva checked, the column keeps the value set above.
            If Not Me.m_oFrm.chkObraNueva.Checked _
           AndAlso (Me.m_oFrm.chkReformaCompleta.Checked OrElse Me.m_oFrm.chkReformaParcial.Checked) Then
                gridSuperficies.Item(e.RowIndex, 12).CellValue = 1
            End If

            gridSuperficies.Item(e.RowIndex, 14).CellValue = 0

            ' Column 10 defaults to "1" only when it is empty.
            If gridSuperficies.Item(e.RowIndex, 10).Text = "" Then
                gridSuperficies.Item(e.RowIndex, 10).Text = "1"
            End If

            ' Every column from 15 to the last bound column gets 0 when empty, so none of them
            ' stays blank. With 20 bound columns, that covers columns 15 to 20.
            For i = 15 To gridSuperficies.Binder.InternalColumns.Count
                If gridSuperficies.Item(e.RowIndex, i).Text = "" Then
                    gridSuperficies.Item(e.RowIndex, i).CellValue = 0
                End If
            Next

            gridSuperficies = Nothing

            'Para que refresque los datos de complejidad la primera vez que se inserta una fila en el grid
            'Lo llamo desde rowinserting porque si no al meter la superfície pierde valores manuales introducidos
            'Cambia el evento desde el que se le llama
            If Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = False And Me.m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then
                ActualizarDatosComplejidad()
            End If
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' After rows are removed, the complexity data is recalculated under the same editing condition
    ''' as insertion. Outside that condition, nothing is recomputed.
    ''' </summary>
    Friend Sub GridSuperficies_RowsDeleted(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try
            If Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = False And Me.m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then
                'Mantiene el resto de datos
                ActualizarDatosComplejidad()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#End Region


End Class
