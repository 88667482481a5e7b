' Code-behind for the technical data and surfaces form: it keeps a reference to the
' FormDatosTecnicos window and does the work of its load, save, cancel and close handlers and its
' surfaces-grid events. The second constructor stores the record, document and delegation ids.
' FormDatosTecnicos_Load builds the lists, refreshes the form and leaves it in view mode.
' btnGuardar_Click runs the validation checks and then one of two save paths, and it ends with the
' same Refrescar then ModoConsulta sequence that cancelling uses. Grid edits, row inserts and
' deletes, and cell moves all feed ActualizarDatosComplejidad, which keeps the complexity figures
' in step with the surfaces being typed.
Imports Generic
Imports Generic.DataManager
Imports Generic.DataManager.DataAccess
Imports Generic.DataManager.DataAccess.RegistroDocumental
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Data.SqlClient
Imports VIBlend.Utilities
Imports System.Drawing
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex

Public Class FormDatosTecnicosCode

    ''' <summary>
    ''' Every handler below reads and writes controls through this reference, so it must be set
    ''' before any of them runs. Both constructors set it.
    ''' </summary>
    Friend m_oFrm As FormDatosTecnicos

    Public Event FormShow As FormShowEventHandler

#Region " Declaraciones "
    ''' --- Dataset que contiene las tablas de Memoria y Superficies que cuelgan de Documentos que guarda la info de Superficies ---------------------------------
    Private m_dSetTipos As DataSet

    Friend m_dSetDatosTecnicos As DataSet
    Private m_dtDatosTecnicosAdaptado As DataTable
    Private m_dtComplejidad As DataTable

    Private m_UsosActivos As ArrayList
    Friend m_UsosVivienda As ArrayList

    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages

    Private m_bLenguajeCargado As Boolean

    Friend m_bFormLoad As Boolean
    Private m_bRefrescando As Boolean

    Private m_bCambiandoAModoConsulta As Boolean

    ''' -- Varaiables --------------------------------------------------------------------------------------------------------------------------
    Friend m_iIdExpediente As Integer
    ''' <summary>
    ''' These ids are filled only by the second constructor. The expediente and documento ids are
    ''' passed to the full-submission check when saving and are written into every row inserted in
    ''' the surfaces grid.
    ''' </summary>
    Friend m_iIdDocumento As Integer
    Friend m_iIdTipoDocumentoTitulo As Integer
    Friend m_iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos
    Friend m_iEnvioCompleto As Integer
    Friend m_iIdDelegacionTramite As Integer

    Friend m_iIdTipoTrabajoDocumento As Integer


    Private m_iUsosDistintos As Integer
    ''' <summary>
    ''' Each inserted grid row increments this and writes the new value into column 4. Starting from
    ''' 0, the first inserted row gets 1, the next gets 2, and so on.
    ''' </summary>
    Private m_iIdFilaTransformacionUltimo As Integer = 0
    ''' <summary>
    ''' This is incremented on each row insert the same way, and the result is written as text into
    ''' column 1 of the new row.
    ''' </summary>
    Private m_iIdSuperficie As Integer

    ''' <summary>
    ''' A save asks the user to confirm the fee calculation only while this is False. It becomes
    ''' True only after the user answers Yes and the confirmed state has been inserted.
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
    ''' The key-down handler sets this to True only for the duration of its
    ''' ActualizarDatosComplejidad call and then clears it again.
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
    Private m_dFactorEstructura As Double = 0
    Private m_dFactorEstructuraObraNueva As Double = 0
    Private m_dFactorEstructuraReforma As Double = 0
    Private m_dFactorObra As Double = 0
    Private m_dFactorObraObraNueva As Double = 0
    Private m_dFactorObraReforma As Double = 0
    Private m_dFactorEstructuraDemolicionParcial As Double = 0

    ''' <summary>
    ''' Chooses the save path. When True, only the complexity fields are checked and saved. When
    ''' False, the full surfaces and technical-data validation chain runs.
    ''' </summary>
    Private m_bEditandoCalculo As Boolean
    ''' <summary>
    ''' Created only by the second constructor, from the document title type and the current
    ''' language. An instance built with the first constructor leaves it Nothing.
    ''' </summary>
    Private m_oCalculoComplejidad As CalculoComplejidad
#End Region

#Region " Constantes "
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
    Private Const ID_DOC_PARCIAL_ESS As String = "2"
    Private Const ID_DOC_PARCIAL_EBSS As String = "3"

    ''' <summary>
    ''' .NET custom numeric format with at least one integer digit and exactly two decimals, so 12.5
    ''' displays as 12.50 and 0.456 as 0.46.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_SUPERFICIE As String = "#0.00"

    Private Const KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS As String = "TipologiasObligatorioNumViviendas"
    Private Const KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO As String = "TiposDocumentosPemNoObligatorio"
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

#Region " Propiedades "

#End Region

#Region " Constructores "
    ''' <summary>
    ''' Minimal constructor: it only links the form and records the language. All ids stay at 0 and
    ''' no complexity calculator is created.
    ''' </summary>
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicos)
        MyBase.New()

        Try
            'Asignación del formulario principal
            m_oFrm = ofrmDatosTecnicos
            m_oFrm.FormId = "Dat. Sup." & m_oFrm.ExpedienteCodigo

            'Guardar el idioma actual
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

        Catch ex As Generic.Log.LogSavedException
            ' An exception of this type is already in the remote log, so it is passed up as it is
            ' and not logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the remote log and replaced by LogSavedException.
            ' Every handler in this class follows this same pattern.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Full constructor: it stores every id the handlers need and builds the complexity calculator
    ''' for this document title type.
    ''' </summary>
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicos, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdDelegacionTramite As Integer, ByVal iIdTipoTrabajoDocumento As Integer)
        MyBase.New()

        Try
            'Asignación del formulario principal
            m_oFrm = ofrmDatosTecnicos
            m_oFrm.FormId = "Dat. Sup." & m_oFrm.ExpedienteCodigo

            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_iFormatoDocumento = iFormatoDocumento
            m_iEnvioCompleto = iEnvioCompleto
            m_iIdDelegacionTramite = iIdDelegacionTramite
            m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            m_oCalculoComplejidad = New CalculoComplejidad(m_iIdTipoDocumentoTitulo, Generic.Resources.ResourcesPool.ActualLanguage)

            'Guardar el idioma actual
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    '''     Handles the Load event of the FormDatosTecnicos control.
    ''' </summary>
    Friend Sub FormDatosTecnicos_Load()

        Try

            ' Created before the refresh so the later loading steps have an empty list to fill on
            ' every load.
            m_UsosVivienda = New ArrayList
            'Inicializar emplazamientos
            InicializarEmplazamientos()

            'Cargar combos y valor por defecto de los onebox
            CargaDataSetTipos()

            'Configurar tooltip de grid de superficies y controles
            ConfigurarToolTip()

            'Recargar el formulario
            Refrescar()

            ' Se ponen los controles en modo no edicion del formulario
            ModoConsulta()

            Mensajes()

            ' A before-close action exists only when the form was opened to edit a document. Only
            ' in that case are the Finalizar panel, its button and the edit menu shown.
            If Not m_oFrm.m_dlgBeforeCloseAction Is Nothing Then
                'Si se esta editando el documento
                'Mostramos los botones de cerrar y finalizar y si el documento no esta en modo consulta mostramos el menu de edicion 
                '(para poder cancelar la edicion del documento)
                m_oFrm.PanelFinalizar.Visible = True
                m_oFrm.buttonFinalizar.Visible = True
                MenuEditar()
            Else
                'Si no se esta editando ocultamos el boton de cerrar y finalizar
                m_oFrm.PanelFinalizar.Visible = False
                m_oFrm.buttonFinalizar.Visible = False
            End If

            HabilitacionForm()

            ' The delegation permission check is skipped entirely when TORNERA is set. Otherwise,
            ' a user without edit permission on the processing delegation gets the delegation
            ' read-only controls.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_iIdDelegacionTramite) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

            ' The window height follows the complexity box's bottom edge plus 54. For example, Top
            ' 400 and Height 200 give a form height of 654.
            m_oFrm.Height = m_oFrm.GroupBoxComplejidad.Top + m_oFrm.GroupBoxComplejidad.Height + 54

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub btnGuardar_Click()

        'Obtenemos las superficies y datos técnicos del documento y lo guardamos
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento

            ' And binds tighter than OrElse here. The save proceeds when TORNERA is off, or when
            ' the user is userwebcall in any letter case, or when DameDocumentosEnvioCompleto
            ' returns 0. The server call is made only when TORNERA is on and the user is someone
            ' else.
            If Not (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall") OrElse ComponentesDeServidor.Constantes.TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then

                Try
                    'Comprobamos que estemos en la última fila del grid de superficies ya que se estará insertando la fila en el dataset cuando se 
                    'desplaza de fila y si no se ha ido a otra fila y se pulsa a guardar no se guardará en el dataset el último valor introducido
                    m_oFrm.GridSuperficies.CurrentCell.MoveTo(m_oFrm.GridSuperficies.CurrentCell.RowIndex + 1, m_oFrm.GridSuperficies.CurrentCell.ColIndex)
                Catch ex As Exception
                    'No controlamos ninguna excepción aquí ya que solo la estamos utilizando para mover al siguiente registro de la tabla
                End Try

                ' Editing only the calculation skips the surfaces, technical-data, control-value
                ' and dwelling checks and saves the technical data and complexity alone.
                If Me.m_bEditandoCalculo Then
                    If ComprobarCamposObligatoriosCalculoComplejidad() Then
                        'Mostramos el cursor de Control
                        m_oFrm.Cursor = Cursors.WaitCursor

                        'Guardamos los datos técnicos y complejidad
                        GuardarDatosTecnicosComplejidad()

                        'Refrescar el formulario
                        Refrescar()

                        'Se ponen los controles de la tramitacion en modo no edicion del formulario
                        ModoConsulta()

                    End If
                Else
                    ' AndAlso stops at the first check that fails. For example,
                    ' ControlHeuristicoViviendas runs only after the surfaces, mandatory-field and
                    ' calculation checks have all passed, and nothing is saved unless every check
                    ' returns True.
                    If ComprobarDatos() AndAlso ComprobarCamposObligatoriosDatosTecnicos() AndAlso ComprobarCamposObligatoriosCalculoComplejidad() AndAlso CompruebaCalculoConValoresControles() AndAlso ControlHeuristicoViviendas() Then
                        'Mostramos el cursor de Control
                        m_oFrm.Cursor = Cursors.WaitCursor

                        'Guardamos los datos técnicos y complejidad
                        GuardarCalculoDatosTecnicosComplejidad()

                        ' The prompt appears only while the fee calculation is unconfirmed and
                        ' TORNERA is off. Answering No leaves the flag False, so the question
                        ' comes back on the next save.
                        If Not m_bBaremacionConfirmada And Not ComponentesDeServidor.Constantes.TORNERA Then
                            If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                ' Actualizar el estado
                                InsertarEstadoBaremacionConfirmada()
                                MostrarConfirmacionBaremacion(True)

                                ' The flag is set only after the state row is inserted and the
                                ' confirmation is displayed, so a failure in either step leaves it
                                ' unconfirmed.
                                m_bBaremacionConfirmada = True
                            End If
                        End If

                        'Refrescar el formulario
                        Refrescar()

                        'Se ponen los controles de la tramitacion en modo no edicion del formulario
                        ModoConsulta()

                    End If
                End If

            Else

                'El documento está dado como envio completo, no es posible añadir ninguna modificación
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every exit, including a failed check or an exception, so the wait cursor set
            ' before saving never stays on.
            m_oFrm.Cursor = Cursors.Default
            oDocumento = Nothing
        End Try

    End Sub

    Friend Sub btnCancelar_Click()

        Try
            ' Turns the edit-surfaces menu item back on, then uses the same Refrescar followed by
            ' ModoConsulta sequence as a successful save to return the form to view mode.
            m_oFrm.m_oWCMEditarSuperficies.Enabled = True

            'Refrescar el formulario
            Refrescar()

            ' Se ponen los controles en modo no edicion del formulario
            ModoConsulta()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' After the error message, the whole text is selected and the box gets focus, so the user's
    ''' next keystrokes replace the invalid value.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As Gui.Forms.WinTextBox, ByVal sMessage As String)
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order matters here. The before-close action runs while the form is still open, the
    ''' finalizing action runs after Close, and Dispose comes last. Each delegate is set to Nothing
    ''' after it runs, so it can run only once.
    ''' </summary>
    Friend Sub FormDatosTecnicos_Finalizar()
        Try
            m_oFrm.Cursor = Cursors.WaitCursor

            'Si hay una accion para ejecutar antes de cerrar
            If Not m_oFrm.m_dlgBeforeCloseAction Is Nothing Then
                'Se ejecuta la accion y se inhabiita la accion y el menu de edicion
                m_oFrm.m_dlgBeforeCloseAction.Invoke()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If

            m_oFrm.Refresh()

            'Cerramos el formulario
            m_oFrm.Close()

            'Si hay una accion para ejecutar despues de haber cerrado
            If Not m_oFrm.m_dlgFinalizingAction Is Nothing Then
                'Ejecutamos la accion
                m_oFrm.m_dlgFinalizingAction.Invoke()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If

            m_oFrm.Cursor = Cursors.Default
            m_oFrm.Refresh()
            m_oFrm.Dispose()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            'WORKAROUND PARA COMPROBAR VALORES VACIOS EN NUMERO DE VIVIENDAS Y NUMERO DE PLANTAS CUANDO NAVEGAN POR EL GRID CON EL TABULADOR
            oCurrentCell = m_oFrm.GridSuperficies.CurrentCell
            ' Only the last bound column counts: its index equals the internal column count. With
            ' 20 columns, pressing Tab or Enter in column 20 of row 3 recalculates the complexity
            ' and jumps to column 5 of row 4.
            If oCurrentCell.ColIndex = CType(Me.m_oFrm.GridSuperficies, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.InternalColumns.Count Then
                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
                    ' The flag is raised only around this recalculation so that
                    ' ActualizarDatosComplejidad can tell that a row is being finished from the
                    ' keyboard.
                    m_bComprobarMargenSeguridad = True
                    ActualizarDatosComplejidad()
                    m_bComprobarMargenSeguridad = False
                    m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex + 1, 5)
                End If
            End If
            'WORKAROUND PARA COMPROBAR VALORES VACIOS EN NUMERO DE VIVIENDAS Y NUMERO DE PLANTAS CUANDO NAVEGAN POR EL GRID CON EL TABULADOR

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            ' Only clicks on columns 12 and 13 trigger a recalculation. RowIndex 0 is excluded, so
            ' only rows after it count.
            If (e.ColIndex = 12 Or e.ColIndex = 13) AndAlso e.RowIndex > 0 Then
                ActualizarDatosComplejidad() ' ajustado para el reset de los datos introducidos por el usuario
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            ' ActualizarDatosComplejidad runs on every change of the current cell, whichever
            ' column it lands in.
            oCurrentCell = m_oFrm.GridSuperficies.CurrentCell
            If oCurrentCell.ColIndex = 12 Or oCurrentCell.ColIndex = 13 Then
                ActualizarDatosComplejidad()
            End If
            ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'WORKAROUND Recogerla creación de nuevas filas (en el grid ya que al insertar una fila se produce un 'blur error'--
    Friend Sub GridSuperficies_RowInserting(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Dim iRow As Integer

        Try
            m_iIdFilaTransformacionUltimo += 1
            m_iIdSuperficie += 1
            With m_oFrm.GridSuperficies
                .Item(e.RowIndex, 4).CellValue = m_iIdFilaTransformacionUltimo
                .Item(e.RowIndex, 2).Text = CStr(m_iIdExpediente)
                .Item(e.RowIndex, 3).Text = CStr(m_iIdDocumento)
                .Item(e.RowIndex, 5).CellValue = DBNull.Value
                .Item(e.RowIndex, 1).Text = CStr(m_iIdSuperficie)
                .Item(e.RowIndex, 7).CellValue = 0
                .Item(e.RowIndex, 8).CellValue = ""
                .Item(e.RowIndex, 9).CellValue = ""

                ' Empty columns 12 and 13 become 0 so later sums never meet DBNull. Values the
                ' user has already entered are kept.
                If .Item(e.RowIndex, 12).CellValue Is DBNull.Value Then
                    .Item(e.RowIndex, 12).CellValue = 0
                End If
                If .Item(e.RowIndex, 13).CellValue Is DBNull.Value Then
                    .Item(e.RowIndex, 13).CellValue = 0
                End If

                ' When Obra Nueva is unchecked and either reform option is checked, column 12 is
                ' forced to 1, replacing the 0 or any earlier value.
                If m_oFrm.chkObraNueva.Checked = False Then
                    If m_oFrm.chkReformaCompleta.Checked = True OrElse m_oFrm.chkReformaParcial.Checked = True Then
                        .Item(e.RowIndex, 12).CellValue = 1
                    End If
                End If
                .Item(e.RowIndex, 14).CellValue = 0
                If .Item(e.RowIndex, 10).Text = "" Then
                    .Item(e.RowIndex, 10).Text = "1"
                End If
                ' The loop bound includes the last internal column, so every column from 15
                ' through the end that is still blank gets 0.
                For iRow = 15 To .Binder.InternalColumns.Count
                    If .Item(e.RowIndex, iRow).Text = "" Then
                        .Item(e.RowIndex, iRow).CellValue = 0
                    End If
                Next iRow

                ' FID.CAT-REDES-SEGURIDAD.1877. Facil edición grid superficies pasando por los campos. 
                If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.View Then
                    ActualizarDatosComplejidad()
                End If
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    'WORKAROUND--

    Friend Sub GridSuperficies_RowsDeleted(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try

            ' FID.CAT-REDES-SEGURIDAD.1877. Facil edición grid superficies pasando por los campos. 
            If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.View Then
                ActualizarDatosComplejidad()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub txtCdvFinal_LostFocus()
        Try
            ' Non-numeric text changes nothing. For numeric text, a value that differs from the
            ' calculated txtCdv makes the reason combo editable and cleared and shows its label.
            ' An equal value returns the combo to no-edit mode.
            If IsNumeric(m_oFrm.txtCdvFinal.Text) Then
                If m_oFrm.txtCdvFinal.DecimalNumber <> m_oFrm.txtCdv.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.NotMandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.None)
                End If
                ' The final price is always recomputed from the final value through CalculaCoste,
                ' whether or not that value differs from the calculated one.
                m_oFrm.txtPrecioFinal.DecimalNumber = CalculaCoste(m_oFrm.txtCdvFinal.DecimalNumber)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region
End Class
