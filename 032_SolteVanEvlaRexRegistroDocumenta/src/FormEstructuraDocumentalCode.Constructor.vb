' Builds and fills the document-structure form: the constructor stores the form, sets node colours
' (fixed ones and ones read from application settings), fonts and flags, and then either runs
' OnLoad at once or, in TORNERA mode, only builds the context menu and leaves OnLoad to
' FormEstructuraDocumental_Load. OnLoad fills the image list and tooltips, loads the type tables
' into m_dSetTipos, builds the root structure and the list view columns, and then either selects
' the root node and adapts the controls or, with an empty tree, closes the form through
' AccionesExpedienteInexistente. The attribute helpers keep a Hashtable of attributes in each
' TreeNode.Tag, push inheritable ones down the tree and search the tree by attribute value. Most
' methods log unexpected exceptions once and rethrow them as LogSavedException, while exceptions
' that are already LogSavedException pass through unlogged.
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports Gui.Forms
Imports System.Drawing
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormEstructuraDocumentalCode

#Region "Constructor y métodos privados"

    ''' <summary>
    ''' The Date is built from tomorrow's short date string, so converting it back drops the time
    ''' part and leaves tomorrow at midnight.
    ''' </summary>
    Friend m_dtFechaFiltroDocTematica As Date = Now.AddDays(1).ToShortDateString

    ''' <summary>
    ''' Resource names loaded into ImageListIconos by InicializarImageList; each name becomes the
    ''' image key, and its position in the array is its index in the list.
    ''' </summary>
    Private oArrayRecursosImagenesTraza() As String = {"imgIconoCarpeta", "imgIconoDocumento", "imgIconoDocumentoRetenidoEnvioAbiertoBmp", "imgIconoDocumentoVisadoBmp", "imgIconoExpedienteParaexplorador", "imgIconoFichero", "imgIconoFicheroVerificadoKO", "imgIconoFicheroVerificadoOK", "imgIconoMemoria", "imgIconoMemoriaVerificadoKO", "imgIconoMemoriaVerificadoOK", "imgIconoOtroDocumento", "imgIconoPlano", "imgIconoPlanoVerificadoKO", "imgIconoPlanoVerificadoOK", "imgIconoPresupuesto", "imgIconoPresupuestoVerificadoKO", "imgIconoPresupuestoVerificadoOK", "imgIconoFicheroFirmado", "imgIconoFicheroFirmadoPorTodos", "imgIconoDocumentoEditable", "imgIconoDocumentoNoEditable", "imgIconoCarpetaTortafen", "imgIconoDocumentoPreparadoParaRetirarBmp", "imgIconoDocumentoRetenidoEnvioCerradoBmp", "imgIconoDocumentoRetiradoBmp", "imgIconoDocumentoCorregidoEnvioCerradoBmp", "imgcheckgrid", "imgPapelera", "imgPequeConfirmado", "imgIconoCertificado", "imgIconoCertificadoTORTAFEN", "imgIconoCertificadoDNIe", "imgIconoCertificadoFNMTM", "imgIconoCertificadoFirmaProfesional", "imgIconoCertificadoCamerfirma", "imgHelp16", "cons_css_anexos", "cons_css_buzon_tortafen", "cons_css_general_css", "cons_dcom_anexos", "cons_dcom_anexos_memoria", "cons_dcom_buzon_tortafen", "cons_deje_anexos", "cons_deje_buzon_tortafen", "cons_deje_general_dir_eje", "cons_dobr_anexos", "cons_dobr_buzon_tortafen", "cons_dobr_general_dir_obra", "cons_proy_anexos", "cons_proy_anexos_memoria", "cons_proy_buzon_tortafen", "cons_proy_mediciones_presupuestos", "cons_proy_memoria", "cons_proy_planos", "cons_proy_pliego_condiciones", "cons_proy_proyectos_parciales", "demo_css_anexos", "demo_css_buzon_tortafen", "demo_css_general_css", "demo_deje_anexos", "demo_deje_buzon_tortafen", "demo_deje_general_dir_eje", "demo_dobr_anexos", "demo_dobr_buzon_tortafen", "demo_dobr_general_dir_obra", "demo_proy_anexos", "demo_proy_anexos_memoria", "demo_proy_buzon_tortafen", "demo_proy_mediciones_presupuestos", "demo_proy_memoria", "demo_proy_planos", "demo_proy_pliego_condiciones", "lega_anexos", "lega_anexos_memoria", "lega_buzon_tortafen", "lega_mediciones_presupuestos", "lega_memoria", "lega_planos", "lega_pliego_condiciones", "lega_proyectos_parciales", "otro_anexos", "otro_buzon_tortafen", "otro_imgIconoOtroDocumento", "urba_anejos_memoria", "urba_anexos", "urba_buzon_tortafen", "urba_imgIconoOtroDocumento", "urba_mediciones_presupuestos", "urba_memoria", "urba_planos", "urba_pliego_condiciones", "imgIconoPdf_16"}

    ''' <summary>
    ''' Shorter list of the general icons, in the same order as the start of the traza list, but
    ''' with imgIconoExpediente and imgIconoPdf_24 in place of imgIconoExpedienteParaexplorador and
    ''' imgIconoPdf_16, and without the per-structure entries.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgIconoCarpeta", "imgIconoDocumento", "imgIconoDocumentoRetenidoEnvioAbiertoBmp", "imgIconoDocumentoVisadoBmp", "imgIconoExpediente", "imgIconoFichero", "imgIconoFicheroVerificadoKO", "imgIconoFicheroVerificadoOK", "imgIconoMemoria", "imgIconoMemoriaVerificadoKO", "imgIconoMemoriaVerificadoOK", "imgIconoOtroDocumento", "imgIconoPlano", "imgIconoPlanoVerificadoKO", "imgIconoPlanoVerificadoOK", "imgIconoPresupuesto", "imgIconoPresupuestoVerificadoKO", "imgIconoPresupuestoVerificadoOK", "imgIconoFicheroFirmado", "imgIconoFicheroFirmadoPorTodos", "imgIconoDocumentoEditable", "imgIconoDocumentoNoEditable", "imgIconoCarpetaTortafen", "imgIconoDocumentoPreparadoParaRetirarBmp", "imgIconoDocumentoRetenidoEnvioCerradoBmp", "imgIconoDocumentoRetiradoBmp", "imgIconoDocumentoCorregidoEnvioCerradoBmp", "imgcheckgrid", "imgPapelera", "imgPequeConfirmado", "imgIconoCertificado", "imgIconoCertificadoTORTAFEN", "imgIconoCertificadoDNIe", "imgIconoCertificadoFNMTM", "imgIconoCertificadoFirmaProfesional", "imgIconoCertificadoCamerfirma", "imgHelp16", "imgIconoPdf_24"}

    ''' <summary>
    ''' Only the fixed state is prepared here; whether the full load also runs now depends on the
    ''' TORNERA constant.
    ''' </summary>
    Public Sub New(ByVal formulario As FormEstructuraDocumental)

        Try

            ' m_frm has to be assigned first, because every later step, including the title update
            ' below, works through it.
            m_frm = formulario
            m_oDocumento = New Documento()
            m_frm.ActualizarTituloSolapa()

            '06/03/2008
            m_colorNodoExpediente = Color.Black
            m_colorNodoCarpeta = Color.Black
            m_colorNodoDocumento = Color.Black
            m_colorNodoDirectorio = Color.Black
            m_colorNodoFichero = Color.Black
            m_colorNodoEntrega = Color.Black
            m_colorNodoNoSubir = Color.Black
            m_colorFondoNodoBasico = Color.White
            m_colorNodoNormal = Color.Black
            ' Colours for special node states come from application settings, so they can be
            ' changed without rebuilding; the other node colours are fixed here.
            m_colorNodoEnvioCompleto = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_ENVIO_COMPLETO"))
            m_colorNodoCarpetaOpcional = Color.Teal

            m_colorNodoEstructuraImportada = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA"))
            m_colorNodoEstructuraSustituyendoImportada = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_SUSTITUYE_IMPORTADA"))
            m_colorNodoEstructuraExcluida = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_EXCLUIDA"))
            m_colorNodoEstructuraSustituida = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_SUSTITUIDA"))
            m_colorNodoEstructuraQueSustituyoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega = Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_SUSTITUYO_IMPORTADA_EN_ANTERIOR_ENTREGA_Y_ESTA_EXCLUIDA_TRAS_RESTAURAR_IMPORTADA_EN_ACTUAL_ENTREGA"))

            ' Node counter starts at 1 for each new instance.
            m_iContadorNodos = 1

            ' The setting string is converted to a number for the comparison, so only a value
            ' numerically equal to 1 turns the trace on; a non-numeric value raises a conversion
            ' error that the catch below logs.
            If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                m_bActivarTraza = True
            End If

            ' The server base path starts empty.
            m_sRutaBaseServidor = ""

            ' Whether the new complexity calculation model applies is decided once, here, by
            ' Utilidades.
            m_bActivarNuevoModelo = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad()

            ' Fonts are created once and reused; m_FontNormal is applied to the order-type link in
            ' TORNERA mode inside OnLoad.
            m_FontBold = New Font("Microsoft Sans Serif", 9.25, FontStyle.Bold)
            m_FontBoldTahoma = New Font("Tahoma", 9.25, FontStyle.Bold)
            m_FontNormal = New Font("Microsoft Sans Serif", 9.25, FontStyle.Regular)

            ' In TORNERA mode the full load is deferred to FormEstructuraDocumental_Load,
            ' and only the context menu is built here.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' OnLoad(True) also builds the context menus, so in this branch BuildContextMenu
                ' is not called separately.
                OnLoad(True)
            Else
                BuildContextMenu()
            End If

        Catch ex As LogSavedException
            ' Already-logged exceptions are rethrown without logging again; anything else is
            ' logged once and replaced by a LogSavedException so callers higher up do not log it
            ' twice.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub 'New

    ''' <summary>
    ''' Runs the full load; bCrearMenusContextuales decides whether the context menus are rebuilt
    ''' and the tab title refreshed, and both calls in this file pass True.
    ''' </summary>
    Private Sub OnLoad(ByVal bCrearMenusContextuales As Boolean)

        Try

            ' The image list is rebuilt only while m_bFormLoad is false; the same flag guards the
            ' 30-pixel height reduction further down.
            If Not m_bFormLoad Then
                InicializarImageList()
            End If

            ConfigurarToolTip()


            ' Clearing the WinTreeView's own NodeImages leaves the standard ImageList as the only
            ' source of node icons.
            DirectCast(m_frm.treeEstructura, WinTreeView).NodeImages = Nothing
            m_frm.treeEstructura.ImageList = m_frm.ImageListIconos

            'creamos una tabla virtual que contiene la información de la 
            'estructura a pintar
            InicializarDSetTipos()

            'Ponemos la estructura raíz
            InicializarEstructura()

            ' With no specific document id (0), the label shows the root node's text and the state
            ' panel is filled for the item being shown.
            If m_frm.m_iIdDocumento = 0 Then

                If m_frm.treeEstructura.Nodes.Count > 0 Then
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.Nodes(0).Text
                End If

                'Desde el explorador de entregas ponemos la información del estado del directorio 
                'que se despliega.
                DesplegarInfoEstadoDeDocumentoODirectorioOFichero()

            End If

            ' Columns are rebuilt on every load, after the structure exists.
            InicializarColumnasListView()

            ' Complete-delivery marking starts at the root with level 0 and is skipped in the
            ' thematic view.
            If Not m_frm.bModoVistatematica And m_frm.treeEstructura.Nodes.Count > 0 Then
                MarcarEnvioCompletoEnArbol(m_frm.treeEstructura.Nodes(0), 0)
            End If

            ' A fresh list of deleted nodes is created on every load, so deletions recorded before
            ' a reload are dropped.
            m_oArrayNodosBorrados = New ArrayList


            If bCrearMenusContextuales Then
                BuildContextMenu()
                m_frm.ActualizarTituloSolapa()


            End If

            ' An empty tree after InicializarEstructura is treated as an expedient that does not
            ' exist; the Else branch disables export and closes the form.
            If m_frm.treeEstructura.Nodes.Count > 0 Then

                ' The root is selected before ActualizarItemsMenuCtxt so the menu items are
                ' enabled according to that selection.
                m_frm.treeEstructura.SelectedNode = m_frm.treeEstructura.Nodes(0)
                ActualizarItemsMenuCtxt()


                m_frm.treeEstructura.Refresh()
                m_frm.listViewDetalles.Refresh()

                '28/09/2016
                If Not ComponentesDeServidor.Constantes.TORNERA Then

                    '09/11/2007
                    If Not PermisosUsuario.TienePermisosEdicionDelegacion(m_frm.textBoxExpedienteArchivo.Text) Then
                        ' The edit permission is checked against the expedient number in
                        ' textBoxExpedienteArchivo; the call gets False when the user lacks
                        ' delegation edit permission and True otherwise.
                        ControlesModoConsultaDelegacion(False)
                    Else
                        ControlesModoConsultaDelegacion(True)
                    End If

                Else
                    ' In TORNERA mode no permission check is made and the expedient number box is
                    ' hidden.
                    m_frm.textBoxExpedienteArchivo.Visible = False
                End If


                ' The visa, urgent-visa and linked-query checks run only when the tree has a root
                ' node.
                ComprobarComunicacionesVisado()

                ComprobarVisadoUrgente()

                ComprobarConsultasVinculadas()

                RepintaSeleccionados()

                InsertarColumnasFechasVigenciaCertificado()

                If ComponentesDeServidor.Constantes.TORNERA Then

                    ' Outside modal work windows the order-type link is shown in the normal font
                    ' and never underlined.
                    If Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        m_frm.WinLinkLabelTipoEncomenda.Font = m_FontNormal
                        m_frm.WinLinkLabelTipoEncomenda.LinkBehavior = LinkBehavior.NeverUnderline
                    End If

                    ' The buttons panel is hidden in TORNERA mode.
                    m_frm.panelBotones.Visible = False

                Else

                    If Not m_bFormLoad Then
                        ' Both controls lose 30 pixels of height; the m_bFormLoad guard keeps this
                        ' to passes where the flag is false, since each pass would shrink them
                        ' again.
                        m_frm.listViewDetalles.Height = m_frm.listViewDetalles.Height - 30
                        m_frm.treeEstructura.Height = m_frm.treeEstructura.Height - 30
                    End If

                End If

            Else
                ' True shows the "Expediente inexistente." message and closes the form.
                AccionesExpedienteInexistente(True)

            End If

            ' The sorter is assigned and Sort is called after either branch, so the nodes already
            ' in the tree are reordered at once.
            m_frm.treeEstructura.TreeViewNodeSorter = New CustomNodeSorter()
            m_frm.treeEstructura.Sort()

        Catch ex As BusinessException
            ' Business exceptions are passed on unlogged, along with already-logged ones.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub 'OnLoad

    ''' <summary>
    ''' Any exception here is swallowed, so a tooltip failure never stops the load.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Dim CadenaTooTip As String


        Try

            CadenaTooTip = ResourcesPool.GetString("TextAyudaFirma")
            m_frm.ToolTipEstr.SetToolTip(m_frm.picHelp, CadenaTooTip)

            m_frm.ToolTipEstr.SetToolTip(m_frm.picHelpVideo, ResourcesPool.GetString("TextAyudaVideo"))
            ' The tooltips stay visible for 30000 ms, that is 30 seconds.
            m_frm.ToolTipEstr.AutoPopDelay = 30000
            m_frm.ToolTipEstr.Active = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles an expedient that could not be found: export is turned off, and with
    ''' bMostrarMensajeCierre the user is told and the form closes.
    ''' </summary>
    Friend Sub AccionesExpedienteInexistente(ByVal bMostrarMensajeCierre As Boolean)

        Try

            m_frm.m_MenuExportarADisco.Enabled = False

            ' The compendium menu item copies the export item's Enabled state, which was just set
            ' to False.
            m_frm.m_MenuGenerarCompendioTorneRa.Enabled = m_frm.m_MenuExportarADisco.Enabled

            If bMostrarMensajeCierre Then
                WinMsgForm.ShowError("Expediente inexistente.")
                ' The form closes right after the error message, before any further setup.
                m_frm.Close()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the form loads; in TORNERA mode this is where the OnLoad skipped by the
    ''' constructor happens.
    ''' </summary>
    Friend Sub FormEstructuraDocumental_Load()
        Try

            '08/01/2008
            m_frm.treeEstructura.Refresh()

            ' This is where the load deferred by the constructor runs in TORNERA mode.
            If ComponentesDeServidor.Constantes.TORNERA Then
                OnLoad(True)
            End If

            m_frm.listViewDetalles.Refresh()

            'Apañamos errores gráficos
            m_frm.ActualizarListView()
            m_frm.Refresh()

            ' The action and signature lists share ImageListIconos, so they can use the same icon
            ' keys as the tree.
            m_frm.WinListViewAcciones.SmallImageList = m_frm.ImageListIconos
            m_frm.WinListViewFirmasArchivo.SmallImageList = m_frm.ImageListIconos

            ' The thematic view option is hidden unless the trace is on, matching
            ' InicializarDSetTipos, which loads TIPOS_TP_RAMAS only with the trace on.
            If m_bActivarTraza = False Then
                m_frm.rbtVistaTematica.Visible = False
            End If

            m_frm.ChangeColor()

            ' Button resources for the actions panel are set last, after the colours change.
            EstablecerRecursoBotonesPanelAcciones()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Refills ImageListIconos from the resource names in oArrayRecursosImagenesTraza.
    ''' </summary>
    Private Sub InicializarImageList()

        Try

            Dim oBmp As Image
            Dim i As Int32

            Dim oImagelist As ImageList

            oImagelist = m_frm.ImageListIconos
            ' Clearing first keeps keys from being added twice when the list is filled again.
            oImagelist.Images.Clear()

            'Los iconos de las estructuras son más grandes.
            oImagelist.ImageSize = New System.Drawing.Size(PRESUPUESTO_VERIFICADO_KO_INDEX, PRESUPUESTO_VERIFICADO_KO_INDEX)

            ' Each bitmap is added under its resource name, so an icon can be found by key or by
            ' its position in the array.
            For i = 0 To oArrayRecursosImagenesTraza.Length - 1
                oBmp = ResourcesPool.GetBitmap(oArrayRecursosImagenesTraza(i))
                oImagelist.Images.Add(oArrayRecursosImagenesTraza(i), oBmp)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    '''  Carga una tabla virtual con la estructura de la información a pintar
    ''' </summary>
    Private Sub InicializarDSetTipos()

        Try

            Dim infoTable As DataTable

            ' A DataSet left by an earlier load is disposed and replaced, so each load starts from
            ' freshly loaded type tables.
            If m_frm.m_dSetTipos IsNot Nothing Then
                m_frm.m_dSetTipos.Dispose()
                m_frm.m_dSetTipos = Nothing
            End If

            m_frm.m_dSetTipos = New DataSet

            Dim oCache As New CacheBDCliente

            ' Language-dependent tables are loaded for ResourcesPool.ActualLanguage, each keyed by
            ' the id column named in the call.
            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Archivos", "id_tipo_archivo", ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Estatus_Informatico", "id_estado_informatico", ResourcesPool.ActualLanguage)

            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Estatus_Verificado_Archivo", "id_estatus_verificado", ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Entrada_Archivos", "id_entrada_archivo", ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Documentacion", "id_documentacion", ResourcesPool.ActualLanguage)
            oCache.DameTabla(m_frm.m_dSetTipos, "TIPOS_Grupos_documentales_documentacion")
            oCache.DameTabla(m_frm.m_dSetTipos, "Tipos_Documentos_Grupos_Documentales")

            'Cargamos la traza sólo si nos viene a nosotros
            If m_bActivarTraza Then
                ' The branch table is loaded only when the trace is on; the thematic view that
                ' depends on it is hidden otherwise.
                oCache.DameTabla(m_frm.m_dSetTipos, "TIPOS_TP_RAMAS")
            End If

            '25/04/2006
            oCache.DameTabla(m_frm.m_dSetTipos, "TIPOS_Grupos_documentales_documentacion_funciones")

            'Consta de multilenguaje. No vamos a introducir un id de idioma de bd como los antiguos ya que ganamos velocidad
            'cargando esta tabla con un select a ella. Perdemos esa caiga en cascada del primer idioma de la base de datos.
            '13/03/2008
            oCache.DameTablaSelect(m_frm.m_dSetTipos, "TIPOS_Grupos_documentales_documentacion_Idiomas", Utilidades.sQueryTiposGruposDocumentalesDocumentacionIdiomas(ResourcesPool.ActualLanguage))


            oCache.DameTabla(m_frm.m_dSetTipos, "TIPOS_Documentos_titulos_idiomas")
            oCache.DameTablaEnIdioma(m_frm.m_dSetTipos, "TIPOS_Documentos_Funciones_Colegiados", "id_funcion", ResourcesPool.ActualLanguage)

            ' A group-documentation table without the Permite_anexar_archivos column means the
            ' type tables are incomplete; the user gets a message worded for the current mode, but
            ' loading goes on.
            If Not m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Columns.Contains("Permite_anexar_archivos") Then
                If ComponentesDeServidor.Constantes.TORNERA Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTipos"))
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTiposCX"))

                End If

            End If

            'Agregado 17/03/2006
            oCache.DameTabla(m_frm.m_dSetTipos, "TIPOS_Entidades_certificadoras")


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub 'InicializarDSetTipos

    ''' <summary>
    ''' Returns the Recurso_Imagen of the first TIPOS_Grupos_documentales_Documentacion row matching
    ''' both ids. For example, ids 3 and 7 give the filter "Id_Documentacion=3 And
    ''' Id_grupo_documental= 7". It returns an empty string when the group is Nothing or IsNothing,
    ''' when no row matches, or when the column is DBNull.
    ''' </summary>
    Private Function DameRecursoImagenDeDocumentacionCarpeta(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Number) As String

        Dim rowTemp As DataRow()

        Dim sRetorno As String = ""

        Try

            If iIdGrupoDocumental IsNot Nothing AndAlso Not iIdGrupoDocumental.IsNothing Then
                ' The table name differs in case from the name it was loaded under;
                ' DataTableCollection finds it because the lookup ignores case when only one table
                ' matches.
                rowTemp = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString & " And Id_grupo_documental= " & iIdGrupoDocumental.Value.ToString)

                If rowTemp.GetLength(0) > 0 Then

                    If rowTemp(0)("Recurso_Imagen") IsNot Convert.DBNull Then
                        sRetorno = rowTemp(0)("Recurso_Imagen")
                    End If

                End If
            End If

            Return sRetorno

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Sets up three list view columns and binds a DataTable whose columns copy their header texts.
    ''' </summary>
    Private Sub InicializarColumnasListView()

        Try

            Dim colTemp As ColumnHeader
            Dim dtTemporal As New DataTable("TablaListView")

            Dim i As Int32

            m_frm.listViewDetalles.Columns.Clear()

            colTemp = New ColumnHeader
            colTemp.Text = TAG_ARCHIVO
            colTemp.Width = CONST_ANCHO1_COLUMNA_LISTVIEW
            m_frm.listViewDetalles.Columns.Add(colTemp)

            colTemp = New ColumnHeader
            colTemp.Text = ResourcesPool.GetString("TextCarpeta").ToString.Replace(":", "")
            ' The folder column has width 0, so it holds data but is not shown.
            colTemp.Width = 0
            m_frm.listViewDetalles.Columns.Add(colTemp)

            colTemp = New ColumnHeader
            colTemp.Text = "EstatusFirmaRequeridaCompleta"
            colTemp.Width = CONST_ANCHO5_COLUMNA_LISTVIEW
            m_frm.listViewDetalles.Columns.Add(colTemp)

            ' One DataTable column is created per header, in the same order, so the Bind lines up
            ' data with the headers.
            For i = 0 To m_frm.listViewDetalles.Columns.Count - 1
                dtTemporal.Columns.Add(m_frm.listViewDetalles.Columns(i).Text)
            Next

            m_frm.listViewDetalles.Bind(dtTemporal)

            ' Final widths are applied after Bind.
            EstablecerAnchoColumnasListViewArchivos()

            m_frm.listViewDetalles.Refresh()

            dtTemporal.Dispose()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub 'InicializarColumnasListView

#End Region

#Region "Atributos"

    ''' <summary>
    ''' Stores oAtributo in the node's Tag Hashtable, keyed by TipoDeAtributo; inheritable
    ''' attributes are also applied down to every descendant.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oAtributo As AtributoEstructuraDocumental, ByVal oNodo As TreeNode)

        Try

            Dim oHashTablaAtributos As Hashtable
            Dim oAtributoCopia As AtributoEstructuraDocumental
            Dim oParentNode As TreeNode
            Dim oChildNode As TreeNode
            Dim i As Integer

            Dim oAtributos As Hashtable
            Dim eAtributos As System.Collections.IDictionaryEnumerator

            ' Tag is expected to hold the node's attribute Hashtable, or Nothing if the node has
            ' none yet.
            oHashTablaAtributos = CType(oNodo.Tag, Hashtable)

            If oHashTablaAtributos Is Nothing Then
                oHashTablaAtributos = New Hashtable()
                ' Tag must be set before the parent's attributes are copied, because each
                ' recursive call below reads oNodo.Tag and would otherwise start another table.
                oNodo.Tag = oHashTablaAtributos

                'Puneos los atributos del padre si es necesario
                oParentNode = oNodo.Parent

                If oParentNode IsNot Nothing Then

                    oAtributos = CType(oParentNode.Tag, Hashtable)
                    ' The first time a node gets attributes, it receives copies of every
                    ' inheritable attribute of its parent. For example, a parent holding
                    ' inheritable A=1 gives a new child A=1 before the attribute being assigned is
                    ' added.
                    eAtributos = oAtributos.GetEnumerator()

                    eAtributos.Reset()

                    While eAtributos.MoveNext

                        oAtributoCopia = CType(oAtributos(eAtributos.Key), AtributoEstructuraDocumental)

                        If oAtributoCopia.Heredable Then
                            AsignarAtributoANodo(oAtributoCopia, oNodo)
                        End If

                    End While

                End If 'Not oParentNode Is Nothing

            End If  'oHashTablaAtributos Is nothing

            ' An existing attribute of the same type is updated in place, so any holder of that
            ' object sees the new values.
            If oHashTablaAtributos.ContainsKey(oAtributo.TipoDeAtributo) Then
                oAtributoCopia = CType(oHashTablaAtributos(oAtributo.TipoDeAtributo), AtributoEstructuraDocumental)
                With oAtributoCopia
                    .Nombre = oAtributo.Nombre
                    .TipoDeAtributo = oAtributo.TipoDeAtributo
                    .TipoValor = oAtributo.TipoValor
                    .Heredable = oAtributo.Heredable
                    .Valor = oAtributo.Valor
                End With
            Else
                ' A new object built from oAtributo is stored, not oAtributo itself.
                oHashTablaAtributos.Add(oAtributo.TipoDeAtributo, New AtributoEstructuraDocumental(oAtributo))
            End If

            ' An inheritable attribute overwrites the same attribute type on every descendant,
            ' even one that held its own value.
            If oAtributo.Heredable Then

                For i = 0 To oNodo.Nodes.Count - 1
                    oChildNode = oNodo.Nodes(i)
                    AsignarAtributoANodo(oAtributo, oChildNode)
                Next

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub 'AsignarAtributoANodo

    ''' <summary>
    ''' Builds an AtributoEstructuraDocumental from the separate values and hands it to the other
    ''' overload, which stores and propagates it.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, ByVal iTipoAtributo As TipoAtributos, ByVal bHeredable As Boolean, ByVal oTipoValor As Type, ByVal oValor As Object)

        Dim oAtributoCopia As New AtributoEstructuraDocumental

        Try

            With oAtributoCopia
                .Nombre = sNombreAtributo
                .TipoDeAtributo = iTipoAtributo
                .TipoValor = oTipoValor
                .Heredable = bHeredable
                .Valor = oValor
            End With

            AsignarAtributoANodo(oAtributoCopia, oNodo)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub 'AsignarAtributoANodo

    ''' <summary>
    ''' Depth-first pre-order search from tNodeRaiz that returns the first node whose attribute
    ''' equals oValor, or is greater than it when bComprobarMayor is set, and returns Nothing when
    ''' none matches. Nodes whose value is Nothing or DBNull never match. For example, searching for
    ''' more than 5, with a root value of 3, a first child of 8 and a later node of 6, returns the
    ''' first child.
    ''' </summary>
    Friend Function BuscarNodoPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object, Optional ByVal bComprobarMayor As Boolean = False) As TreeNode

        Dim iIndice As Integer
        Dim oTreeNodeResultado As TreeNode

        Try

            oTreeNodeResultado = Nothing
            iIndice = 0

            ' The comparisons are late-bound on Object values, so their meaning depends on the
            ' runtime types of the stored value and of oValor.
            If ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) IsNot Nothing AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) IsNot Convert.DBNull AndAlso _
                ((Not bComprobarMayor AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor) Or (bComprobarMayor AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) > oValor)) Then
                oTreeNodeResultado = tNodeRaiz
            Else
                ' Children are visited in order, and the loop stops at the first subtree that
                ' returns a match.
                Do Until oTreeNodeResultado IsNot Nothing OrElse iIndice >= tNodeRaiz.Nodes.Count
                    oTreeNodeResultado = BuscarNodoPorAtributo(tNodeRaiz.Nodes(iIndice), iTipoAtributo, oValor, bComprobarMayor)
                    iIndice = iIndice + 1
                Loop
            End If

            Return oTreeNodeResultado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

End Class
