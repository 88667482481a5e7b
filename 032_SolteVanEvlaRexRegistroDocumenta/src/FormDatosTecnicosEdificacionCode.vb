' Code-behind for the building technical data form: it holds the state for a document's scale of
' fees, its surfaces and its fees, and runs the form's loading, closing and menu actions.
' FormDatosTecnicosBaremacion_Load reads the scale settings and the document data, then fills the
' combos and controls, sets the enabled state, and may transform the surfaces, in a fixed order
' where later steps use what earlier ones loaded. The menu methods build related forms and pass
' them out through the FormShow event, except the phases dialog, which is shown modally here. Each
' public step logs unexpected exceptions once and rethrows them as LogSavedException, so callers
' get errors that are already logged.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Web.Services
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.DataManager.Client
Imports Generic.ServiceComponents
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.RegistroDocumental.InformesEImpresion
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.InterfazFirma
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.Avisos

Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormDatosTecnicosEdificacionCode
#Region " Events "

    ''' <summary>
    ''' Raised with a newly built form and True by MuestraConceptosEconomicos, MenuVisar and
    ''' MenuSiguiente; displaying that form is left to whoever handles the event.
    ''' </summary>
    Public Event FormShow As FormShowEventHandler

#End Region

#Region " Members "

    ''' <summary>
    ''' Identifiers of the expedient and document being edited; the phases, economic data and visado
    ''' forms opened below are built from m_iIdExpediente and m_iIdDocumento, and MenuSiguiente
    ''' passes m_iIdExpediente on to the next document's form.
    ''' </summary>
    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_iIdEnvioCompleto As Integer
    Friend m_iIdTipoFormato As TiposFormatos
    Friend m_iIdTituloDocumento As Integer
    Friend m_iIdTipoTrabajoDocumento As Integer
    Friend m_iIdDelegacionTramite As Integer

    ''' <summary>
    ''' Set once in the constructor; every control, setting and delegate used by this code is
    ''' reached through this form reference.
    ''' </summary>
    Friend m_oFrm As FormDatosTecnicosEdificacion

    Private m_WXPContextMenuGroup As Gui.Forms.WinXPContextMenuGroup

    ' FormWizard Baremacion
    Private WithEvents m_oFormWizardBaremacion As Generic.UtilityForms.FormWizard

#End Region

#Region " Constant "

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
    ''' <summary>
    ''' Motive id that stands for no manual fees motive selected.
    ''' </summary>
    Private Const ID_MOTIVO_EMPTY As Integer = 0

    ' VALORES DE CONFIGURACION
    Private Const KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS As String = "TipologiasObligatorioNumViviendas"
    Private Const KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO As String = "TiposDocumentosPemNoObligatorio"
    Private Const KEY_TIPOS_DOCUMENTOS_MODIFICADOS As String = "TiposDocumentosModificados"
    Private Const KEY_VIVIENDAS_INTERVALOS As String = "ViviendasIntervalos"
    Private Const KEY_MARGENES_SUPERIORES As String = "MargenesSuperiores"
    Private Const KEY_MARGENES_INFERIORES As String = "MargenesInferiores"
    Private Const KEY_USO_VIVIENDA As String = "UsoVivienda"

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
    ''' <summary>
    ''' Monetary grid format with thousands grouping and two decimals, e.g. 1234.5 shows as
    ''' 1,234.50.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    ''' <summary>
    ''' Like the monetary format but allowing a third optional decimal, e.g. 0.125 shows as 0.125
    ''' while 0.1 shows as 0.10.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_CoeficienteC As String = "#,##0.00#"
#End Region

#Region " Member "
    Private m_dSetTipos As DataSet
    Private m_dSetDatosTecnicos As DataSet

    Private m_iCurrentLanguage As LanguagesClass.Languages

    Private m_bLenguajeCargado As Boolean


    ''' <summary>
    ''' Read from the FechaInicialNuevoBaremo setting during load; documents entered on or after it
    ''' use the configured new scale factor.
    ''' </summary>
    Private m_dtFechaInicialNuevoBaremo As Date
    ''' <summary>
    ''' Either the FactorNuevoBaremo setting or 1, depending on the document's entry date compared
    ''' with m_dtFechaInicialNuevoBaremo.
    ''' </summary>
    Private m_dFactorNuevoBaremo As Double
    ''' <summary>
    ''' In MenuVisar this flag chooses, for digital documents, between opening the document
    ''' structure and opening the visado form.
    ''' </summary>
    Private m_bDocumentoVisado As Boolean
    Private m_bDocumentoDatosEconomicos As Boolean

    'estados iniciales 
    Private m_bHayPresupuestos As Boolean
    Private m_bHayBaremacion As Boolean
    Private m_bHayFases As Boolean
    Private m_bHayHonorarios As Boolean
    Private m_bHayDocumentos As Boolean
    Private m_bHayCambioMc As Boolean       'se calcula al selecionar módulo y al inicializar
    Private m_bBaremacionConfirmada As Boolean
    Private m_bDocumentoTramitado As Boolean
    Private m_bDocumentoCobrado As Boolean
    Private m_bExpedienteVPO As Boolean 'Expediente de VPO

    'control de datos diferentes a los iniciales (estado cambia a edición)
    Private m_bEditandoHonorarios As Boolean

    Private m_iIdMunicipio As Integer
    Private m_dFechaEntrada As Date
    Private m_idModulo As Double
    Private m_dModulo As Double
    Private m_dRowModulo As DataRow
    Private m_dCa As Double
    Private m_dCaAnual As Double
    Private m_dCaAnualEntrada As Double
    Private m_dPMbActual As Double
    Private m_dPMbAplicacion As Double
    Private m_dPMbEntrada As Double
    Private m_dPEM As Double
    Private m_dMcPositivo As Double
    Private m_dMcNegativo As Double
    Private m_dMcAnterior As Double
    Private m_dHonorariosReferencia As Double
    Private m_dTableResultadoFases As DataTable
    Private m_iIdTipoMotivo As Integer
    Private m_dCaDocAnterior As Double
    Private m_dCaAnualDocAnterior As Double
    Private m_dCaAnualEntradaDocAnterior As Double
    Private m_dRowModuloDocAnterior As DataRow
    Private m_dFechaEntradaDocAnterior As Date
    Private m_bDatosCalculoIniciales As Boolean
    Private m_iArraylistDocumentos As ArrayList
    Private m_iTipoBaremacion As Integer
    Private m_blanzarEventos As Boolean
    Private m_bFormLoad As Boolean
    Private m_bObligatorioEspecificarViviendas As Boolean
    Private m_bObligatorioEspecificarPEM As Boolean
    ''' <summary>
    ''' Both flags are set during load by searching configured comma lists for the document's title
    ''' id, and are False when that lookup fails.
    ''' </summary>
    Private m_bDocumentodeDocComplementaria As Boolean
    Private m_bDocumentoDeModificado As Boolean
    Private m_bDocumentoPedirViviendasAfectadas As Boolean
    Private m_iPeriodo As Integer
    Private m_dSetSuperficies As DataSet
    Private m_dSetSuperficiesTransformado As DataSet
    Private m_bHayDocumentoDatosTecnicos As Boolean
    ''' <summary>
    ''' While True, load skips Transformar for the surfaces.
    ''' </summary>
    Private m_bHaySuperficiesSinUsoCtCu As Boolean
    Private oTablesManagerData As TablesManagerData
    Private m_bVistaPlantasActiva As Boolean
    Private m_oSuperficiesTransformacion As SuperficiesTransformacion
    Private m_bHaCambiado As Boolean
    Private m_dSumaSuperficies As Double
    Private m_dSumaMcPos As Double
    Private m_dSumaMcNeg As Double
    Private m_dVectorCu() As Double
    Private m_iFilaActiva As Integer

#End Region

#Region " Constant "

    Private Const TABLA_SUPERFICIES As String = "Documentos_Superficies_Baremar"
    Private Const DOCUMENTOS_DATOS_TECNICOS As String = "Documentos_Datos_Tecnicos"
    Private Const TABLA_SUPERFICIES_TEMP As String = "Documentos_Superficies_Baremar_Temp"
    Private Const TIPOS_CT_CU As String = "Tipos_Baremacion_Coeficientes_Uso_Valores"
    Private Const TIPOS_CT_CU_IDIOMAS As String = "Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas"
    Private Const TIPOS_PLANTAS As String = "Tipos_Baremacion_Plantas"
    Private Const TIPOS_PLANTAS_IDIOMAS As String = "Tipos_Baremacion_Plantas_Idiomas"

    Private Const TIPOS_EXPEDIENTES_TIPOLOGIAS As String = "Tipos_Expedientes_Tipologias"


    Private Const TIPOS_CT As String = "Tipos_Ct"
    Private Const TIPOS_CU As String = "Tipos_Cu"

    Private Const CAMPO_ID_SUPERFICIE As String = "Id_Superficie"

    Private Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const CAMPO_ID_DOCUMENTO As String = "Id_Documento"
    Private Const CAMPO_NUMERO_PLANTAS As String = "Numero_Plantas"
    Private Const CAMPO_PLANTA As String = "Planta"
    Private Const CAMPO_ID_TIPO_PLANTA As String = "Id_Tipo_Planta"
    Private Const CAMPO_ID_TIPO_SUPERFICIE As String = "Id_Tipo_Superficie"
    Private Const CAMPO_ID_COEFICIENTE_CT As String = "Id_coeficiente_Uso_ct"
    Private Const CAMPO_ID_COEFICIENTE_CU As String = "Id_coeficiente_Uso_cu"

    Private Const CAMPO_CT As String = "Ct"
    Private Const CAMPO_CU As String = "Cu"

    Private Const CAMPO_SUPERFICIE As String = "Superficie"
    Private Const CAMPO_ID_DOCUMENTO_IMPORTADO As String = "Id_Documento_Importado"
    Private Const CAMPO_FECHA_ELIMINACION As String = "Fecha_Eliminacion"
    Private Const CAMPO_EXPEDIENTE_ATRIBUTO_VALOR As String = "Valor"

    Private Const ID_TIPO_COEFICIENTE_USO As String = "Id_Tipo_coeficiente_Uso"
    Private Const ID_COEFICIENTE_USO As String = "Id_coeficiente_Uso"
    Private Const ID_TIPO_PLANTA As String = "Id_Tipo_Planta"
    Private Const ID_TIPO_SUPERFICIE As String = "Id_Tipo_Superficie"
    Private Const VALOR As String = "Valor"

    Private Const NOMBRE_CORTO_BAREMACION As String = "Nombre_Corto_Baremacion"
    Private Const NOMBRE_BAREMACION As String = "Nombre_Baremacion"

    Private Const CODIGO_CT As String = "1"
    Private Const CODIGO_CU As String = "2"

    Private Const ID_COEFICIENTE_CU_IMPORTADO As String = "0" 'En la tabla de documentos_superficies_baremar se han añadido nuevas referencias a la tabla 
    Private Const ID_COEFICIENTE_CT_IMPORTADO As String = "0" 'tipos_baremacion_coeficientes_uso_valores que en ningun caso va a tener valor

    Private Const PEM As String = "PEM"
    Private Const NUMERO_VIVIENDAS As String = "Numero_Viviendas"
    Private Const NUMERO_VIVIENDAS_AFECTADAS As String = "Numero_Viviendas_Afectadas"

    'Constantes utilizadas por el grid de superficies
    Private Const SUPERFICIE As String = "Superficie"

    ''' <summary>
    ''' Surface grid format with two decimals and no thousands grouping, e.g. 1234.5 shows as
    ''' 1234.50.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_SUPERFICIE As String = "#0.00"

    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    Private Const m_MESSAGE_SAVE_CHANGES_ERROR_KEY As String = "TextMessageSaveChangesError"
    Private Const m_MESSAGE_EXPORTAR_SUPERFICIES_EXPEDIENTE As String = "TextMessageExportarSuperficiesExpediente"
    Private Const m_MESSAGE_SUPERFICIES_EXPORTADAS As String = "TextMessageSuperficiesExportadas"

    Private Const HEIGHT_ROW_HEADER As Integer = 35
    Private Const CT12 As Integer = 12
    Private Const CT12_CU113 As Integer = 112

    Private CU19 As Integer = 19
    Private CU20 As Integer = 20
    Private CU19_CT112 As Integer = 113
    Private CU20_CT112 As Integer = 113
    Private ID_TIPO_COEFICIENTE_USO_VPO As String = "TipoCoeficienteusoVPO"
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Stores the owning form, gives it the id "Bar." followed by the expedient code, and records
    ''' the active language at construction time.
    ''' </summary>
    Public Sub New(ByRef ofrmDatosTecnicosEdificacion As FormDatosTecnicosEdificacion)
        Try
            m_oFrm = ofrmDatosTecnicosEdificacion
            m_oFrm.FormId = "Bar." & m_oFrm.ExpedienteCodigo
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch ex As LogSavedException
            ' Exceptions that were already logged are passed on unchanged so they are not logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the remote log and replaced by a LogSavedException,
            ' the same pattern used by every method here.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Methods friend "

#Region " Methods for form mantenimiento "

    ''' <summary>
    ''' Runs the whole load sequence, and its order matters: the technical data must be loaded
    ''' before the title and date checks read row 0 of Baremacion_Documentos, and the enabled-state
    ''' methods run after the controls are filled. m_bFormLoad becomes True only when every step
    ''' succeeds.
    ''' </summary>
    Friend Sub FormDatosTecnicosBaremacion_Load()


        Try

            'Recuperamos del web.config la fecha con la que entra en vigor el nuevo baremo
            Try
                ' A missing or unconvertible setting is turned into a BusinessException, which the
                ' outer handler rethrows without logging it remotely.
                m_dtFechaInicialNuevoBaremo = CDate(ConfigurationSettings.AppSettings("FechaInicialNuevoBaremo"))
            Catch ex As Exception
                Throw New BusinessException("New scale configuration not found")
            End Try


            ' Fills m_dSetDatosTecnicos; the title and entry date checks below index row 0 of its
            ' Baremacion_Documentos table.
            DameDatosTecnicosEdificacion()

            Try
                ' This must run after DameDatosTecnicosEdificacion, because it reads row 0 of
                ' Baremacion_Documentos. The setting, with a comma put in front, is searched for
                ' the title id enclosed in commas, so every id in the list needs a trailing comma,
                ' including the last one. Example: with "3,7," a title of 7 finds ",7,".
                If Not IsDBNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Id_Tipo_Documento_Titulo")) AndAlso ("," & ConfigurationSettings.AppSettings("TitulosDocumentosDeDocumentacionComplementaria")).IndexOf("," & m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Id_Tipo_Documento_Titulo") & ",") >= 0 Then
                    m_bDocumentodeDocComplementaria = True
                End If
                If Not IsDBNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Id_Tipo_Documento_Titulo")) AndAlso ("," & ConfigurationSettings.AppSettings("TitulosDocumentosDeModificados")).IndexOf("," & m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Id_Tipo_Documento_Titulo") & ",") >= 0 Then
                    m_bDocumentoDeModificado = True
                End If

            Catch ex As Exception

                ' An empty Baremacion_Documentos table ends up here, and
                ' both flags are reset. This includes a flag the first check had already set.
                m_bDocumentodeDocComplementaria = False
                m_bDocumentoDeModificado = False

            End Try

            ' IsNull is given Now as the fallback for the entry date, and the comparison is >=, so
            ' a document entered exactly on the start date already gets the configured factor.
            If IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Fecha_Entrada"), Now) >= m_dtFechaInicialNuevoBaremo Then
                m_dFactorNuevoBaremo = CType(ConfigurationSettings.AppSettings("FactorNuevoBaremo"), Double)
            Else
                ' Documents entered before the new scale keep a neutral factor of 1.
                m_dFactorNuevoBaremo = 1
            End If

            ' Prepares the surfaces query before DameDocumentoSuperficies loads the surface data.
            ConfiguracionConsultaDinamicaSuperficies()

            'Cargamos los datos de las superficies
            DameDocumentoSuperficies()

            CargarTiposSinIdioma()

            ' The combos are bound from m_dSetTipos; the modules combo gets 0 as its last argument
            ' while the scale type and motive combos get Nothing, and the last two use value
            ' members qualified with their table name.
            CargarCombo(TIPOS_BAREMACION_MODULOS, MODULOANO, ID_MODULO, m_oFrm.comboModulos, m_dSetTipos, 0)
            CargarCombo(TIPOS_BAREMACION, NOMBRE, TIPOS_BAREMACION & "." & ID_TIPO_BAREMACION, m_oFrm.comboTipoBaremacion, m_dSetTipos, Nothing)
            CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, NOMBRE, TIPOS_MOTIVOS_HONORARIOS_MANUALES & ".Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, Nothing)
            'Cargamos el dataset de datos tecnicos 
            ComprobarDatosTecnicos()


            'Introducimos los datos recuperados de la base de datos 
            RellenarControles()

            'Comprobamos si el documento está confirmado y tramitado 
            ComprobarConfirmacionBaremacion()

            'Llamamos a un metodo en el que se establecen los valores originales 
            'Según el estado del documento deshabilitamos controles 
            ModoConsultaBaremacion()

            'Comprobamos si hay superficies importadas 
            ComprobarSuperficiesImportadas()

            'Damos formato al grid y cargamos la consulta
            ConfiguracionGridSuperficies()

            'Tabla para losd tipos de documentos
            RellenarDatosTecnicosDocumento()

            'hemos de mirar si hay algun dato con id_coeficienteCT o CU a null que este convertido, dado que en este caso
            'no estaria convertido 
            If (Not m_bHaySuperficiesSinUsoCtCu) And ComponentesDeServidor.Constantes.TORNERA Then
                ' Surfaces are only transformed when none lacks a Ct/Cu use coefficient. Under
                ' TORNERA this happens for every user.
                Transformar()
            Else
                ' Outside TORNERA the transformation is also limited to users whose
                ' delegation code, as text, equals the CodDelegacionDigital setting.
                If Not m_bHaySuperficiesSinUsoCtCu And EstadoDeUsuario.CodigoDelegacion.ToString = ConfigurationSettings.AppSettings("CodDelegacionDigital") Then 'Documento digital
                    Transformar()
                End If
            End If


            ' Runs after the optional transformation so the surface controls match the data
            ' actually shown.
            ControlesSuperficiesSegunVista()

            ' The finalize panel and button appear only when a before-close action was supplied,
            ' because FormDatosTecnicosBaremacion_Finalizar is what invokes that action.
            If Not (m_oFrm.m_dlgBeforeCloseAction Is Nothing) Then
                m_oFrm.PanelFinalizar.Visible = True
                m_oFrm.buttonFinalizar.Visible = True
            Else
                m_oFrm.PanelFinalizar.Visible = False
                m_oFrm.buttonFinalizar.Visible = False
            End If

            ' Applies the general enabled state; the delegation permission check below runs after
            ' it so it can still make the form read-only.
            HabilitacionForm()


            If Not (ComponentesDeServidor.Constantes.TORNERA) Then
                ' This runs after HabilitacionForm, so the read-only state for an office
                ' without edit permission is applied last and is not overwritten. Under
                ' TORNERA the office check is skipped.
                If Not (PermisosUsuario.TienePermisosEdicionDelegacion(CType(m_oFrm, FormDatosTecnicosEdificacion).DelegacionTramite)) Then ControlesModoConsultaDelegacion()
            End If


            'Establecemos el estado y los mensajes que puedan aparecer
            Mensajes()


            'Avisamos al usuario de que en proyecto de ejecucion no hay basico previam
            AvisarNoHayBasicoPrevioEnProyectoEjecucion()


            ' Sizes the form to end 54 pixels below the fees group, e.g. a group at Top 300 with
            ' Height 200 gives a form height of 554.
            CType(m_oFrm, Control).Height = CType(m_oFrm, FormDatosTecnicosEdificacion).groupHonorarios.Top + CType(m_oFrm, FormDatosTecnicosEdificacion).groupHonorarios.Height + 54

            ' Reached only after every step above succeeds, so a failed load leaves this flag
            ' False.
            m_bFormLoad = True
        Catch ex As Generic.ServiceComponents.BusinessException
            ' Business errors such as the missing scale setting go to the caller as they are; only
            ' unexpected exceptions are logged here.
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Does no work on close; only the shared exception handling is present.
    ''' </summary>
    Friend Sub FormDatosTecnicosBaremacion_Closed()
        Try


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Invokes the before-close action while the form is still open, then closes it, then invokes
    ''' the finalizing action, and finally restores the cursor and disposes the form. Each delegate
    ''' is cleared right after it is invoked so it runs at most once.
    ''' </summary>
    Friend Sub FormDatosTecnicosBaremacion_Finalizar()
        Try
            Try
                ' The wait cursor covers both delegate calls; the default cursor is restored only
                ' after they finish without an exception.
                CType(m_oFrm, Control).Cursor = Cursors.WaitCursor

                If Not (m_oFrm.m_dlgBeforeCloseAction Is Nothing) Then
                    m_oFrm.m_dlgBeforeCloseAction.Invoke()
                    m_oFrm.m_dlgBeforeCloseAction = Nothing
                End If

                CType(m_oFrm, Control).Refresh()

                ' The finalizing action runs after Close, so it runs with this form already
                ' closed.
                CType(m_oFrm, Form).Close()

                If Not (m_oFrm.m_dlgFinalizingAction Is Nothing) Then
                    m_oFrm.m_dlgFinalizingAction.Invoke()
                    m_oFrm.m_dlgFinalizingAction = Nothing
                End If

                CType(m_oFrm, Control).Cursor = Cursors.Default
                CType(m_oFrm, Control).Refresh()

                ' Disposing comes last because the steps above still use the form for the cursor
                ' and refreshes.
                CType(m_oFrm, Component).Dispose()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Shows the phases of the current expedient and document as a modal dialog, in the current
    ''' resource language, and disposes it once the user closes it.
    ''' </summary>
    Friend Sub MuestraFases()
        Try
            Dim oForm As FormDocumentosFases

            oForm = New FormDocumentosFases(Me.m_iIdExpediente, Me.m_iIdDocumento)

            oForm.ChangeLanguage(ResourcesPool.Manager)
            CType(oForm, Form).ShowDialog()

            CType(oForm, Component).Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds the economic data form for the current document from the owning form's code, format,
    ''' complete-submission flag, title and processing delegation, and hands it to FormShow instead
    ''' of showing it here.
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()
        Dim oForm As FormDatosEconomicos
        Try
            oForm = New FormDatosEconomicos(m_iIdExpediente,
                                                    m_iIdDocumento,
                                                    m_oFrm.ExpedienteCodigo,
                                                    -1,
                                                    m_oFrm.TipoFormato,
                                                    m_oFrm.EnvioCompleto,
                                                    m_oFrm.IdTituloDocumento,
                                            m_oFrm.DelegacionTramite)


            RaiseEvent FormShow(CType(oForm, WinForm), True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Picks the next screen by document format: PDF documents open the visado form only after the
    ''' administrative check state is confirmed and otherwise show an error; digital documents open
    ''' the document structure until they are visado and the visado form after that. Any other
    ''' format does nothing.
    ''' </summary>
    Friend Sub MenuVisar()

        Dim oForm As FormVisado
        Dim oFormEstructuraDocumental As FormEstructuraDocumental
        Dim oDocumento As Documento

        Try

            If m_oFrm.TipoFormato = TiposFormatos.Pdf Then

                oDocumento = New Documento()

                ' ComprobarEstados is asked for the administrative check state of this document;
                ' only a True result lets the visado form open.
                If (oDocumento.ComprobarEstados(m_iIdExpediente, _
                            m_iIdDocumento, _
                            EstadosDocumento.ComprobacionAdministrativa) = True) Then


                    oForm = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)

                    RaiseEvent FormShow(CType(oForm, WinForm), True)
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
                End If

            ElseIf m_oFrm.TipoFormato = TiposFormatos.Digital Then


                ' For digital documents that are not yet visado, the document structure of the
                ' expedient is shown instead of the visado form.
                If Not (m_bDocumentoVisado) Then

                    oFormEstructuraDocumental = New FormEstructuraDocumental(m_iIdExpediente)

                    RaiseEvent FormShow(oFormEstructuraDocumental, True)

                Else

                    oForm = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_oFrm.TipoFormato, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)

                    RaiseEvent FormShow(CType(oForm, WinForm), True)
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the document that follows the current one and, if one exists, opens its technical
    ''' data form through Utilidades.IrADatosTecnicos; with no rows returned nothing happens.
    ''' </summary>
    Friend Sub MenuSiguiente()
        Dim oDocumento As Documento
        Dim oData As DataTable
        Dim oForm As Form
        Try
            oDocumento = New Documento
            oData = oDocumento.CompruebaDocumentoSiguienteDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            ' Only the first row returned is used, even if the query yields more.
            If oData.Rows.Count > 0 Then

                ' The expedient code passed on is the part before its first comma, e.g. "ABC,2"
                ' passes "ABC"; a null title id is passed as -99.
                oForm = Utilidades.IrADatosTecnicos(oData.Rows(0).Item("fecha_entrada"), m_iIdExpediente, oData.Rows(0).Item("id_documento"), m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")),
                                         oData.Rows(0).Item("id_tipo_trabajo"), CType(oData.Rows(0).Item("id_tratamiento_Formato"), TiposFormatos), CType(oData.Rows(0).Item("enviocompleto"), Integer),
                                         CType(IsNull(oData.Rows(0).Item("id_tipo_documento_titulo"), -99), Integer), oData.Rows(0).Item("id_delegacion_tramite"), 0)

                RaiseEvent FormShow(CType(oForm, WinForm), True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

End Class
