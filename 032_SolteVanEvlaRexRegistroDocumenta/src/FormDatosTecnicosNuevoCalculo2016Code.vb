Imports System.Text
Imports Syncfusion.Windows.Forms.Grid
Imports Generic
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Databases
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades.Errores
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex
Imports System.Reflection

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code


#Region "Declaración de variables generales y constantes de usuario"

    Private m_iTipoCalculo As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos
    Friend m_oFrm As FormDatosTecnicosNuevoCalculo2016
    Public Event FormShow As FormShowEventHandler
    Private m_dSetTipos As DataSet
    Friend m_dSetDatosTecnicos As DataSet
    Private m_dtDatosTecnicosAdaptado As DataTable
    Private m_dtComplejidad As DataTable

    Private m_UsosActivos As ArrayList
    Friend m_UsosVivienda As ArrayList
    Private m_iCurrentLanguage As Resources.LanguagesClass.Languages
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
    ''' This starts at 0 until a transformation row is recorded.
    ''' </summary>
    Private m_iIdFilaTransformacionUltimo As Integer = 0
    Private m_iIdSuperficie As Integer

    Private m_bBaremacionConfirmada As Boolean
    Private m_bDocumentoVisado As Boolean
    Private m_bDocumentoTramitado As Boolean
    Private m_bDocumentoCobrado As Boolean
    Private m_bDocumentoDatosEconomicos As Boolean
    Private m_bDocumentoEnTramite As Boolean
    Private m_bHayBaremacion As Boolean
    Private m_bPrecioFijo As Boolean
    Private m_bDificultadFija As Boolean

    'Si este es runtime en los cambios de Seleccion actives de GridSuperficiesEdificaciones no lanza los controles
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
    ''' <summary>
    ''' The structure and works factors start at 0 until a calculation assigns them.
    ''' </summary>
    Private m_dFactorEstructura As Double = 0
    Private m_dFactorEstructuraObraNueva As Double = 0
    Private m_dFactorEstructuraReforma As Double = 0
    Private m_dFactorObra As Double = 0
    Private m_dFactorObraObraNueva As Double = 0
    Private m_dFactorObraReforma As Double = 0
    Private m_dFactorEstructuraDemolicionParcial As Double = 0

    Private m_bEditandoCalculo As Boolean
    ''' <summary>
    ''' Declared As Object so it can hold either the 2016 or the 2021 calculator, and calls on
    ''' it are late-bound. Only the constructor that takes the entry date assigns it.
    ''' </summary>
    Private m_oCalculoComplejidad As Object

    Private Const TABLA_SUPERFICIES As String = "TrabajosSuperficies"
    Private Const TABLA_DATOS_TECNICOS As String = "DocumentoDatosTecnicos"
    Private Const TABLA_DOCUMENTO_TIPOS_MODIFICACIONES As String = "TiposModificaciones"
    Private Const TABLA_DOCUMENTO_HONORARIOS As String = "Honorarios"
    Private Const TABLA_TIPOS_DOCUMENTOS_TITULOS As String = "DocumentosTitulos"
    Private Const TABLA_TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS As String = "Tipos_Wizard_Documentos_Grupos_Tematicos"
    Private Const TABLA_TIPOS_PLANTAS As String = "TIPOS_Baremacion_Plantas"
    Private Const TABLA_TIPOS_FORMATOS As String = "TIPOS_Formatos"
    Private Const TABLA_TIPOS_USO As String = "Tipos_Trabajos_Usos"
    Private Const TABLA_TIPOS_COEFICIENTES As String = "Tipos_Coeficientes_Calculo_Complejidad"
    Private Const TABLA_DOCUMENTO As String = "Documento"
    Private Const TIPOS_MOTIVOS_HONORARIOS_MANUALES As String = "Tipos_Baremacion_Motivos_Honorarios_Manuales"
    Private Const ID_DOC_PARCIAL_ESS As String = "2"
    Private Const ID_DOC_PARCIAL_EBSS As String = "3"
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

    Private m_bSoloEnvolventeTipo1 As Boolean
    Private m_bSoloEnvolventeTipo2 As Boolean

    Private m_sTablaDeTiposUsos As String = TABLA_TIPOS_USO
    Private m_sNombreColumnaSuperficieEnvolvente As String
#End Region

#Region "Variables de instancia y creadoras para diferentes variables enum"

    'Constructor de instancia del form
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicosNuevoCalculo2016)
        Try
            ' This constructor sets no ids or entry date and creates no complexity calculator,
            ' so m_oCalculoComplejidad stays Nothing when it is used.
            m_oFrm = ofrmDatosTecnicos
            m_oFrm.FormId = "Dat. Sup." & m_oFrm.ExpedienteCodigo

            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch ex As Log.LogSavedException
            ' An exception that has already been logged is rethrown unchanged, so it is logged
            ' only once. Any other exception is logged remotely and replaced by a
            ' LogSavedException for the caller.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    'Constructor de instancia del form con parametros
    Public Sub New(ByRef ofrmDatosTecnicos As FormDatosTecnicosNuevoCalculo2016, _
                   ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal iIdTipoDocumentoTitulo As Integer, _
                   ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, _
                   ByVal iEnvioCompleto As Integer, _
                   ByVal iIdDelegacionTramite As Integer, _
                   ByVal iIdTipoTrabajoDocumento As Integer, _
                   ByVal dtFechaEntrada As DateTime)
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

            ' The entry year picks the complexity rules. An entry dated 31/12/2020 uses the
            ' 2016 calculator, and one dated 01/01/2021 uses the 2021 calculator.
            If dtFechaEntrada.Year >= 2021 Then
                m_oCalculoComplejidad = New SolteVan.ComponentesDeServidor.RegistroDocumental.NuevoCalculoComplejidad_2021(Resources.ResourcesPool.ActualLanguage, "DBCache", "DBCache")
            Else
                m_oCalculoComplejidad = New SolteVan.ComponentesDeServidor.RegistroDocumental.NuevoCalculoComplejidad_2016(Resources.ResourcesPool.ActualLanguage, "DBCache", "DBCache")
            End If

            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

#End Region

#Region "Métodos de acceso al Form:Form_Load,Comprobar uso, Click botones y Leave cajas de texto Echos a mano"

    'Carga del form con todos sus controles y colecciones
    Friend Sub FormDatosTecnicos_Load()
        Try

            ' The list is created before the loading steps so that they can fill it.
            m_UsosVivienda = New ArrayList
            'Metemos las plantas en el collection
            InicializarEmplazamientos()
            'Carga de los DS con los tipos y los DT con la info
            CargaDataSetTipos()
            'Se llama a la configuracion del toolTip
            ConfigurarToolTip()
            'Se refrescan todos los controles
            Refrescar()

            'Desactivar todos los controles
            ModoConsulta()

            'Carga los literales
            Mensajes()

            ' Both branches hide the finish panel and button. The difference is that a
            ' document with no fee rows opens straight into edit mode. A missing dataset takes
            ' the Else branch.
            If Not m_dSetDatosTecnicos Is Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count = 0 Then
                m_oFrm.PanelFinalizar.Visible = False
                m_oFrm.buttonFinalizar.Visible = False
                MenuEditar()
            Else
                m_oFrm.PanelFinalizar.Visible = False
                m_oFrm.buttonFinalizar.Visible = False
            End If
            HabilitacionForm()

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' This runs after HabilitacionForm, so a delegation without edit permission
                ' ends up query-only whatever was enabled before.
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_iIdDelegacionTramite) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

            'intentando quitar el scroll de la ventana
            m_oFrm.Height = m_oFrm.GroupBoxComplejidad.Top + m_oFrm.GroupBoxComplejidad.Height + 54 '50 de btnPanel + 4 de separación

            'si acaba de crear el documento, "Añadir usos" y "Eliminar Linea" aparecen visibles
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' The add-uses link shows only for an editable grid in a modal window. The
                ' delete-line link also needs at least one record.
                If m_oFrm.GridSuperficies.EnableEdit Then
                    If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        m_oFrm.WinLinkLabelUsos.Visible = True
                        If m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                            m_oFrm.WinLinkLabelEliminarLinea.Visible = True
                        End If
                    End If
                End If
            End If

            If m_oFrm.GridSuperficies.EnableEdit Then
                ' The envelope link appears only when the grid is editable and the
                ' envelope-only box is ticked.
                If m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked Then
                    m_oFrm.LinkLabelSoloEnvolvente.Visible = True
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'Click en el botón guardar
    Friend Sub btnGuardar_Click()
        Dim oDocumento As Documento
        Try

            oDocumento = New Documento

            'Si es estudio y el usuario conectado no es el usuario de llamadas web
            If ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                'Si el expediente es de envio telemático completo, los datos tecnicos los da online el usuario, no el aparejador (solo estudio)
                If Not (ComponentesDeServidor.Constantes.TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                    Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                    Return
                End If
            End If

            Try ' SI NO ESTABA EN ESTADO EDICION EN GRID SE PRODUCE UNA EXCEPCIÓN NO ES IMPORTANTE
                ' Moving the current cell one row down commits any pending cell edit to the
                ' data before validation reads it. When no cell is being edited the move can
                ' throw, and that is ignored.
                m_oFrm.GridSuperficies.CurrentCell.MoveTo(Me.m_oFrm.GridSuperficies.CurrentCell.RowIndex + 1, Me.m_oFrm.GridSuperficies.CurrentCell.ColIndex)
            Catch ex As Exception
                'PARA QUE CONFIRME LA EDICION EN EL VALOR DEL GRID
            End Try


            ' When only the calculation is being edited, only its mandatory fields are
            ' checked. The save neither asks to confirm the fee assessment nor closes a modal
            ' window.
            If m_bEditandoCalculo Then
                If ComprobarCamposObligatoriosCalculoComplejidad() Then

                    m_oFrm.Cursor = Cursors.WaitCursor

                    'Metemos los datos de la cabecera de datos técnicos en el datatable de la tabla "Tipos_Cabecera" y el detalle en la tabla "DocumentoDatosTecnicos"
                    GuardarDatosTecnicosComplejidad()

                    'Se refrescan todos los controles
                    Refrescar()

                    'Desactivar todos los controles
                    ModoConsulta()

                End If
            Else

                ' AndAlso stops at the first failing check, so at most one check reports a
                ' problem. The calculation and housing checks run only after the
                ' mandatory-field checks pass.
                If ControlReglasValidacion() AndAlso ComprobarDatos() AndAlso ComprobarCamposObligatoriosDatosTecnicos() AndAlso ComprobarCamposObligatoriosCalculoComplejidad() AndAlso CompruebaCalculoConValoresControles() AndAlso ControlHeuristicoViviendas() Then

                    m_oFrm.Cursor = Cursors.WaitCursor

                    'Calculo de la complejidad y metemos los datos de la cabecera de datos técnicos en el datatable de la tabla "Tipos_Cabecera" y el detalle en la tabla "DocumentoDatosTecnicos"
                    GuardarCalculoDatosTecnicosComplejidad()

                    'LA CONFIRMACION DE LA BAREMACION NO ES NECESARIA EN ESTUDIOS
                    If Not m_bBaremacionConfirmada And Not ComponentesDeServidor.Constantes.TORNERA Then
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then

                            'Guardamos en base de datos el documento como baremacion confirmada
                            InsertarEstadoBaremacionConfirmada()

                            'Mostramos la cinta de baremacion confirmada
                            MostrarConfirmacionBaremacion(True)

                            ' Setting the flag stops later saves in this same form from asking
                            ' again.
                            m_bBaremacionConfirmada = True
                        End If
                    End If

                    'Se refrescan todos los controles
                    Refrescar()

                    'Desactivar todos los controles
                    ModoConsulta()

                    'Si esta en la ventana modal al guardar los datos se cierra
                    If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        ' A modal caller gets DialogResult.OK only after a save that passed
                        ' every check.
                        m_oFrm.DialogResult = DialogResult.OK
                        m_oFrm.Close()
                    End If
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            m_oFrm.Cursor = Cursors.Default
            oDocumento = Nothing
        End Try
    End Sub

    Private Function ComprobarSuperficies() As Boolean
        Dim iRowCount As Integer
        Dim bRetorno As Boolean = True
        Try
            ' And evaluates both operands, so bTrabajoRequiereSuperficies always runs even
            ' when the group box is hidden.
            If bTrabajoRequiereSuperficies() And m_oFrm.groupboxsuperficies.Visible Then
                'Si el grid solo tiene una linea y en esta linea que haya un alcance envolvente  y existan superficies en usos
                'luego vamos a comprobar que si estuviera marcado SOLOENVOLVENTE en gridsablonesybaremos(que no es el visible en el formulario pero es el que lleva cargado la BBDD)
                iRowCount = Me.m_oFrm.GridSuperficies.Binder.RecordCount

                ' Grid rows run from 1. With no records the loop does nothing and the function
                ' returns True. The first failing row shows one message and stops the loop.
                For i = 1 To iRowCount
                    ' The envelope-only checks apply only to documents entered before 2018.
                    ' Row 0 of the Documento table must exist whenever the grid has rows, and
                    ' Fecha_Entrada must hold a date because .year is read late-bound.
                    If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada").year < 2018 Then

                        If ComprobarEnFilaGridSuperficiesSiHaySoloAlcanceEnvolventeConSuperficiesEnOtrosUsos(i) Then
                            'Lanzamos el mensaje de error
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeLineaAlcanceSoloEnvolventeYSuperficiesEnOtrosUsos"))
                            bRetorno = False
                            Exit For
                        ElseIf ComprobarEnFilaGridSuperficiesSiHayOtrosAlcancesConSuperficiesSoloEnvolvente(i) Then
                            'Lanzamos el mensaje de error
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeLineaAlcancesVariosYSuperficiesSoloEnvolvente"))

                            bRetorno = False
                            Exit For
                        End If

                    End If
                    'Si existe algun alcance marcado en un uso pero las superficies están vacias
                    If ComprobarEnFilaGridSuperficiesSiNohayAlcance(i) Then

                        'Lanzamos el mensaje de error
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeLineaSuperficiesSinAlcances"))

                        bRetorno = False
                        Exit For
                    End If
                Next

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The cursor is reset even when a check fails or an exception is thrown.
            m_oFrm.Cursor = Cursors.Default
        End Try
        Return bRetorno

    End Function
    'Click en el botón cancelar
    Friend Sub btnCancelar_Click()
        Dim bSalir As Boolean = True

        Try
            If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then

                m_oFrm.Close()
                ' In a modal window cancel just closes. The rest of this method is skipped so
                ' the closing form is not reloaded.
                bSalir = False 'Si la ventana está en modal y cancela sale
            End If

            If bSalir Then
                ' Outside a modal window cancel re-enables the edit menu item and reloads the
                ' controls, which discards unsaved entries.
                m_oFrm.m_oWCMEditarSuperficies.Enabled = True
                ' Layout is suspended while reloading so the controls are laid out once, at
                ' ResumeLayout.
                m_oFrm.SuspendLayout()
                'Se refrescan todos los controles
                Refrescar()

                'Se desactivan todos los controles
                ModoConsulta()
                m_oFrm.ResumeLayout()

            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            m_oFrm.Cursor = Cursors.Default
        End Try
    End Sub

    'Saltar cuando se de valor no numerico a un WinTextbox con funcion numerica
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            ' The whole text is selected so the next keystroke replaces the invalid value.
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'evento finalizar. Se ejecuta antes que el Private Sub FormDatosTecnicos_FormClosed
    Friend Sub FormDatosTecnicos_Finalizar()
        Try
            m_oFrm.Cursor = Cursors.WaitCursor

            If Not m_oFrm.m_dlgBeforeCloseAction Is Nothing Then
                ' The before-close action runs before Close, and the finalizing action runs
                ' after Close but before Dispose. Each delegate is cleared after it runs so it
                ' cannot run twice.
                m_oFrm.m_dlgBeforeCloseAction.Invoke()
                m_oFrm.m_dlgBeforeCloseAction = Nothing
            End If

            m_oFrm.Refresh()
            m_oFrm.Close()

            If Not m_oFrm.m_dlgFinalizingAction Is Nothing Then
                m_oFrm.m_dlgFinalizingAction.Invoke()
                m_oFrm.m_dlgFinalizingAction = Nothing
            End If

            'Ponemos el cursor del ratón en modo por defecto
            m_oFrm.Cursor = Cursors.Default

            'Cerramos el formulario
            m_oFrm.Refresh()
            m_oFrm.Dispose()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Métodos de acceso al GridSuperficies"
    'Tratamos la edición del grid, KeyDown
    Friend Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim oCurrentCell As GridCurrentCell

        Try

            oCurrentCell = m_oFrm.GridSuperficies.CurrentCell

            ' A bound grid keeps column 0 for row headers, so ColIndex equal to the column
            ' count means the last data column.
            If oCurrentCell.ColIndex = m_oFrm.GridSuperficies.Binder.InternalColumns.Count Then
                If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Tab Then
                    ' The flag is true only while this recalculation runs, so the
                    ' safety-margin checks fire on Enter or Tab in the last column and not on
                    ' other selection changes.
                    m_bComprobarMargenSeguridad = True

                    'Tenemos que recalcular la complejidad
                    ActualizarDatosComplejidad()

                    m_bComprobarMargenSeguridad = False

                    'Situamos el grid en la siguiente linea
                    m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex + 1, 5)

                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Surface cells (the data columns from 18 on, grid column 19 on) take digits and one decimal
    ''' comma: a typed '.' becomes the comma, a second separator and any other character are
    ''' swallowed. Other cells take every key.
    ''' </summary>
    Friend Sub GridSuperficies_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim oCurrentCell As GridCurrentCell
        Dim oRenderer As Object
        Dim sTexto As String
        Dim iPosicion As Integer

        Try
            oCurrentCell = m_oFrm.GridSuperficies.CurrentCell
            If oCurrentCell.ColIndex <= 18 OrElse Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return

            e.Handled = True
            If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
                ' The renderer is used late-bound: only the text box renderers have TextBox.
                oRenderer = oCurrentCell.Renderer
                sTexto = oRenderer.ControlText
                If sTexto.IndexOf(",") = -1 Then
                    iPosicion = oRenderer.TextBox.SelectionStart
                    oRenderer.ControlText = sTexto.Substring(0, iPosicion) & "," & sTexto.Substring(iPosicion)
                    oRenderer.TextBox.SelectionStart = iPosicion + 1
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim oCurrentCell As GridCurrentCell

        Try

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'Click del raton en el grid superficies
    Friend Sub GridSuperficies_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Dim oCurrentCell As GridCurrentCell

        Try

            If e.ColIndex >= 12 And e.ColIndex <= 17 Then
                If e.RowIndex > 0 Then

                End If

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'Cambia la celda que está en edición del Grid de Superficies. 
    Friend Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim oCurrentCell As GridCurrentCell = m_oFrm.GridSuperficies.CurrentCell

            If oCurrentCell.ColIndex > 17 Then
            End If

            If oCurrentCell.ColIndex < 12 Then ' REGLAS VALIDACION
            Else
                ' Columns 12 to 17 get the row check before the recalculation. Columns below
                ' 12 go straight to the recalculation at the end.
                If oCurrentCell.ColIndex >= 12 And oCurrentCell.ColIndex <= 17 Then
                    'comprobamos que en el documento y unidad de obra haya cambios que nos pueda afectar en el calculo
                    ComprobarFilaGridSuperficiesEdificacion(oCurrentCell.RowIndex, oCurrentCell.ColIndex)
                End If

                ActualizarDatosComplejidad()
            End If


            'Tenemos que recalcular la complejidad
            ActualizarDatosComplejidad()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
