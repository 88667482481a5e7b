Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Databases
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports Generic
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.UtilityForms.MsgForm
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports Gui.FormsC
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex
''' <summary>
''' Works on the trees and image list of FormEstructuraDocumentalCompararVersiones.
''' TreeEstructura shows the current document and treeEstructuraUltimaVersion shows its latest
''' delivered version. Every method logs an unexpected exception once and rethrows it as
''' LogSavedException, so callers only ever see LogSavedException.
''' </summary>
Public Class FormEstructuraDocumentalCompararVersionesCode


#Region "Constantes"
    ''' <summary>
    ''' This is a config key, not a path. IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig
    ''' resolves it to the local folder where downloaded files are written.
    ''' </summary>
    Const KEY_CARPETA_DESCARGADOS As String = "CarpetaDocumentosDescargados"
    ''' <summary>
    ''' This is an AppSettings key. Its value is the base folder that files are opened from
    ''' directly when TORNERA is set.
    ''' </summary>
    Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"

    'Etiquetas de rescursos
    Const KEY_TEXTO_ERROR_ABRIR_FICHERO_FISICO As String = "TextErrorAbrirFicheroFisico"
    Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
    Const SEPARADOR_CERTIFICADOS As String = ","

    Const MAX_NIVEL_ANIDAMIENTO_CARPETAS As Integer = 3
#End Region
#Region "Indices de iconos en img list, deben estar en el mismo orden que en el array"

    ''' <summary>
    ''' Each index must equal the position of its name in oArrayRecursosImagenes.
    ''' InicializarImageList adds the bitmaps in array order, so inserting a name shifts every
    ''' later index.
    ''' </summary>
    Const CARPETA_INDEX As Integer = 0
    Const DOCUMENTO_INDEX As Integer = 1
    Const DOCUMENTO_RETENIDO_INDEX As Integer = 2
    Const DOCUMENTO_VISADO_INDEX As Integer = 3
    Const EXPEDIENTE_INDEX As Integer = 4
    Const FICHERO_INDEX As Integer = 5
    Const FICHERO_VERIFICADO_KO_INDEX As Integer = 6
    Const FICHERO_VERIFICADO_OK_INDEX As Integer = 7
    Const MEMORIA_INDEX As Integer = 8
    Const MEMORIA_VERIFICADO_KO_INDEX As Integer = 9
    Const MEMORIA_VERIFICADO_OK_INDEX As Integer = 10
    Const OTRO_DOCUMENTO_INDEX As Integer = 11
    Const PLANO_INDEX As Integer = 12
    Const PLANO_VERIFICADO_KO_INDEX As Integer = 13
    Const PLANO_VERIFICADO_OK_INDEX As Integer = 14
    Const PRESUPUESTO_INDEX As Integer = 15
    Const PRESUPUESTO_VERIFICADO_KO_INDEX As Integer = 16
    Const PRESUPUESTO_VERIFICADO_OK_INDEX As Integer = 17
    Const FICHERO_FIRMADO As Integer = 18
    Const FICHERO_FIRMADO_POR_TODOS As Integer = 19
    Const DOCUMENTO_EDITABLE As Integer = 20
    Const DOCUMENTO_NO_EDITABLE As Integer = 21
    Const CARPETA_TORTAFEN As Integer = 22
    Const DOCUMENTO_PREPARADOPARARETIRAR_INDEX As Integer = 23
    Const DOCUMENTO_RETENIDO_ENVIO_CERRADO As Integer = 24
    Const DOCUMENTO_RETIRADO_INDEX As Integer = 25
    Const DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX As Integer = 26
    Const FICHERO_IMPLICADO_INDEX As Integer = 27
    Const FICHERO_VERIFICADO_OK_IMPLICADO_INDEX As Integer = 28
#End Region
#Region "Variables Privadas"

    ''' <summary>
    ''' New String(28) holds 29 names, indices 0 to 28. The last one lines up with
    ''' FICHERO_VERIFICADO_OK_IMPLICADO_INDEX = 28. A new icon needs a higher bound, a name at
    ''' the matching position and a constant.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = New String(28) {"imgIconoCarpeta", _
                                            "imgIconoDocumento", _
                                            "imgIconoDocumentoRetenidoEnvioAbiertoBmp", _
                                            "imgIconoDocumentoVisadoBmp", _
                                            "imgIconoExpediente", _
                                            "imgIconoFichero", _
                                            "imgIconoFicheroVerificadoKO", _
                                            "imgIconoFicheroVerificadoOK", _
                                            "imgIconoMemoria", _
                                            "imgIconoMemoriaVerificadoKO", _
                                            "imgIconoMemoriaVerificadoOK", _
                                            "imgIconoOtroDocumento", _
                                            "imgIconoPlano", _
                                            "imgIconoPlanoVerificadoKO", _
                                            "imgIconoPlanoVerificadoOK", _
                                            "imgIconoPresupuesto", _
                                            "imgIconoPresupuestoVerificadoKO", _
                                            "imgIconoPresupuestoVerificadoOK", _
                                            "imgIconoFicheroFirmado", _
                                            "imgIconoFicheroFirmadoPorTodos", _
                                            "imgIconoDocumentoEditable", _
                                            "imgIconoDocumentoNoEditable", _
                                            "imgIconoCarpetaTortafen", _
                                            "imgIconoDocumentoPreparadoParaRetirarBmp", _
                                            "imgIconoDocumentoRetenidoEnvioCerradoBmp", _
                                            "imgIconoDocumentoRetiradoBmp", _
                                            "imgIconoDocumentoCorregidoEnvioCerradoBmp", _
                                            "imgIconoFicheroImplicado", _
                                            "imgIconoFicheroVerificadoOKImplicado"}


    '*-- oFrm
    Private m_oFrm As FormEstructuraDocumentalCompararVersiones

    '*-- m_bLanzarEvento
    Private m_bLanzarEvento As Boolean = True

    'variables para almacenar los colores
    Private m_colorNodoExpediente As System.Drawing.Color
    Private m_colorNodoCarpeta As System.Drawing.Color
    Private m_colorNodoDocumento As System.Drawing.Color
    Private m_colorNodoDirectorio As System.Drawing.Color
    Private m_colorNodoFichero As System.Drawing.Color
    Private m_colorNodoEntrega As System.Drawing.Color
    Private m_colorNodoNoSubir As System.Drawing.Color
    Private m_colorFondoNodoBasico As System.Drawing.Color
    Private m_colorNodoEnvioCompleto As System.Drawing.Color
    Private m_colorNodoEstructuraImportada As System.Drawing.Color
    Private m_colorNodoEstructuraSustituyendoImportada As System.Drawing.Color
    Private m_colorNodoEstructuraExcluida As System.Drawing.Color
    Private m_colorNodoEstructuraQueReemplazoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega As System.Drawing.Color
    Private m_colorNodoEstructuraReemplazada As System.Drawing.Color
    Private m_colorNodoNormal As System.Drawing.Color

    'Para el árbol de Estructura, para almacenar los datos principales del árbol
    Private m_dSetEstructura As DataSet
    Private m_dSetTipos As DataSet

    Private m_iTipoRama As ComponentesDeServidor.Constantes.TiposRamas

    Private m_bActivarTraza As Boolean = True

#End Region

#Region "Constructor y propiedades"

    ''' <summary>
    ''' Structural colours are fixed: black text on a white background. The status colours are
    ''' read from AppSettings, so each of those keys must parse through ColorStringToRGB or
    ''' construction fails with LogSavedException.
    ''' </summary>
    Public Sub New(ByRef frm As FormEstructuraDocumentalCompararVersiones)
        Try
            m_oFrm = frm

            m_colorNodoExpediente = System.Drawing.Color.Black
            m_colorNodoCarpeta = System.Drawing.Color.Black
            m_colorNodoDocumento = System.Drawing.Color.Black
            m_colorNodoDirectorio = System.Drawing.Color.Black
            m_colorNodoFichero = System.Drawing.Color.Black
            m_colorNodoEntrega = System.Drawing.Color.Black
            m_colorNodoNoSubir = System.Drawing.Color.Black
            m_colorFondoNodoBasico = System.Drawing.Color.White
            m_colorNodoNormal = System.Drawing.Color.Black

            ' Se le asigna el color de configuracion
            m_colorNodoEnvioCompleto = ColorStringToRGB(ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_ENVIO_COMPLETO"))
            m_colorNodoEstructuraImportada = ColorStringToRGB(ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA"))
            m_colorNodoEstructuraSustituyendoImportada = ColorStringToRGB(ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_SUSTITUYE_IMPORTADA"))
            m_colorNodoEstructuraExcluida = ColorStringToRGB(ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_EXCLUIDA"))
            m_colorNodoEstructuraReemplazada = ColorStringToRGB(ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_SUSTITUIDA"))


        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged to
            ' avoid logging it twice. Any other exception is logged here and replaced. The
            ' same pattern repeats in every method below.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region
#Region "Métodos privados del formulario"


    ''' <summary>
    ''' The order matters. m_dSetTipos must be filled before InicializarEstructuraUltimaVersion
    ''' reads branch names from it. TreeEstructura must be built first because pruning of the
    ''' last-version tree searches it for matching folders.
    ''' </summary>
    Friend Sub Load()
        Dim oCache As CacheBDCliente = New CacheBDCliente

        Try
            m_dSetTipos = New DataSet
            ' Only rows for the current language are loaded, so a branch type needs a name in
            ' that language or the lookup in InicializarEstructuraUltimaVersion fails.
            oCache.DameTabla(m_dSetTipos, "TIPOS_TP_RAMAS_IDIOMAS", "Id_Idioma=" & CType(Resources.ResourcesPool.ActualLanguage, Integer))

            'No se muestra imágenes en el árbol para la carga en ListView
            m_oFrm.treeEstructuraUltimaVersion.NodeImages = Nothing

            'No se repinta el árbol hasta que esté cargado.
            m_oFrm.treeEstructuraUltimaVersion.BeginUpdate()
            m_oFrm.treeEstructuraUltimaVersion.SuspendLayout()

            'No se muestra imágenes en el árbol para la carga en ListView
            m_oFrm.TreeEstructura.NodeImages = Nothing

            'No se repinta el árbol hasta que esté cargado.
            m_oFrm.TreeEstructura.BeginUpdate()
            m_oFrm.TreeEstructura.SuspendLayout()

            ' CargarArbolActual and CargarArbolUltimaVersion both overwrite m_dSetEstructura.
            ' After Load it holds the last-version dataset.
            CargarArbolActual()

            CargarArbolUltimaVersion()

            'Se vuelve a repintar
            m_oFrm.treeEstructuraUltimaVersion.ResumeLayout()
            ' Layout, expansion and refresh all happen before EndUpdate, so the fully expanded
            ' trees are painted once rather than node by node.
            m_oFrm.treeEstructuraUltimaVersion.Refresh()
            m_oFrm.treeEstructuraUltimaVersion.ExpandAll()
            m_oFrm.treeEstructuraUltimaVersion.EndUpdate()
            ' This assumes the tree has a root node. With no root, Nodes(0) throws, and the
            ' error surfaces as LogSavedException.
            m_oFrm.treeEstructuraUltimaVersion.Nodes(0).EnsureVisible()

            'Se vuelve a repintar
            m_oFrm.TreeEstructura.ResumeLayout()
            m_oFrm.TreeEstructura.Refresh()
            m_oFrm.TreeEstructura.ExpandAll()
            m_oFrm.TreeEstructura.EndUpdate()
            m_oFrm.TreeEstructura.Nodes(0).EnsureVisible()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region
#Region "Declaraciones de Eventos"

    ''' <summary>
    ''' Nothing runs, so the function returns False, the default Boolean.
    ''' </summary>
    Friend Function Aceptar() As Boolean
        Try
            Exit Function

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Selecting in the current tree marks the related files in the last-version tree. It does
    ''' nothing while m_oFrm.m_bFormLoad is False, so selection events raised while the trees
    ''' are being filled are ignored.
    ''' </summary>
    Friend Sub treeEstructura_AfterSelect()
        Dim oColorOrigen As Color
        Try
            m_oFrm.Cursor = Cursors.WaitCursor

            If m_oFrm.m_bFormLoad Then
                'se congela el repaintado del treeview
                m_oFrm.treeEstructuraUltimaVersion.BeginUpdate()
                m_oFrm.TreeEstructura.BeginUpdate()

                ' Non-file nodes are dropped from the selection first, so only files are
                ' related across trees.
                ComprobarMultiSeleccion(m_oFrm.TreeEstructura)

                '1.- Pintar los elementos seleccionados(hay que dejar de color blanco todos los nodos para poder reflejar bien lo seleccionado, ya que al deseleccionar sigue quedando el background de fondo)
                If m_oFrm.treeEstructuraUltimaVersion.Nodes.Count > 0 Then
                    ' The other tree's single selection is cleared and its selected back
                    ' colour is swapped while related nodes are toggled in. Highlight is
                    ' restored afterwards so that the user's own selections use the system
                    ' colour.
                    m_oFrm.treeEstructuraUltimaVersion.SelectedNode = Nothing
                    m_oFrm.treeEstructuraUltimaVersion.SelectedNodeBackColor = m_oFrm.m_bBackColorTreeNodeSel

                    'Seleccionamos en el árbol de última versión los ficheros de la versión, que se encunetran relacionados con el documento actual.
                    SeleccionarArchivosEnVersionRelacionadosConArchivoEnDocumentoActual()

                    ' This recolours the nodes just toggled into the other tree's selection.
                    RepintaSeleccionados(m_oFrm.treeEstructuraUltimaVersion)

                    m_oFrm.treeEstructuraUltimaVersion.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight
                End If


                'Repintamos lo seleccionado en el treeview de Estructura Actual 
                RepintaSeleccionados(m_oFrm.TreeEstructura)

                ''se descongela el repaintado del treeview
                m_oFrm.treeEstructuraUltimaVersion.EndUpdate()
                m_oFrm.TreeEstructura.EndUpdate()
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
    ''' This mirrors treeEstructura_AfterSelect. A selection in the last-version tree marks the
    ''' files in the current tree that come from it.
    ''' </summary>
    Friend Sub treeEstructuraUltimaVersion_AfterSelect()
        Dim oColor As Color
        Try
            m_oFrm.Cursor = Cursors.WaitCursor

            If m_oFrm.m_bFormLoad Then
                'se congela el repaintado del treeview
                m_oFrm.treeEstructuraUltimaVersion.BeginUpdate()
                m_oFrm.TreeEstructura.BeginUpdate()

                ' As in the other handler, only file nodes stay selected before related nodes
                ' are looked up.
                ComprobarMultiSeleccion(m_oFrm.treeEstructuraUltimaVersion)


                '1.- Pintar los elementos seleccionados(hay que dejar de color blanco todos los nodos para poder reflejar bien lo seleccionado, ya que al deseleccionar sigue quedando el background de fondo)
                If m_oFrm.TreeEstructura.Nodes.Count > 0 Then
                    ' The current tree's selection is reset the same way as in
                    ' treeEstructura_AfterSelect before its related files are toggled in.
                    m_oFrm.TreeEstructura.SelectedNode = Nothing
                    m_oFrm.TreeEstructura.SelectedNodeBackColor = m_oFrm.m_bBackColorTreeNodeSel

                    'Buscando los ficheros de la actual, ponerles el icono amarillo:
                    SeleccionarArchivosEnDocumentoActualRelacionadosConArchivoEnVersion()

                    RepintaSeleccionados(m_oFrm.TreeEstructura)

                    m_oFrm.TreeEstructura.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight
                End If


                'Repintamos lo seleccionado en el treeview de Estructura Actual 
                RepintaSeleccionados(m_oFrm.treeEstructuraUltimaVersion)

                ''se descongela el repaintado del treeview
                m_oFrm.treeEstructuraUltimaVersion.EndUpdate()
                m_oFrm.TreeEstructura.EndUpdate()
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
    ''' Only nodes whose TipoNodo is Fichero react. The file's server-relative path comes from
    ''' the ArchivoRutaServidor attribute, which is an empty string when the archive row had no
    ''' route.
    ''' </summary>
    Friend Sub treeEstructura_DoubleClick(ByVal oTreeNodeSeleccionado As TreeNode)
        Dim byBuffer() As Byte
        Dim sPath As String
        Dim oDocumento As Documento = New Documento
        Dim oEstructuraDocumental As EstructuraDocumental
        Dim rutaBase As String
        Dim rutaOrigen As String
        Dim rutaPdfDestinoFase As String
        Dim rutafichero As String

        Try

            ' Si el nodo es de tipo Fichero,
            If ObtenerValorAtributoEnNodo(oTreeNodeSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                ' Without TORNERA the bytes are fetched through Documento and written
                ' into the local download folder, mirroring the server-relative path, and then
                ' opened. With it, the file is opened in place from the AppSettings base
                ' folder.
                If Not TORNERA Then
                    oEstructuraDocumental = New EstructuraDocumental
                    ' Obtenemos primero la ruta de la estructura documental
                    rutaBase = oEstructuraDocumental.DameRutaBaseEstructuraDocumental & "\"
                    rutafichero = ObtenerValorAtributoEnNodo(oTreeNodeSeleccionado, TipoAtributos.ArchivoRutaServidor)
                    ' For example, if the download folder resolves to C:\Desc and the route is
                    ' A\b.pdf, rutaOrigen is C:\Desc\A\b.pdf and the folder C:\Desc\A is
                    ' created first.
                    rutaOrigen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & _
                                "\" & rutafichero
                    ' rutaOrigen always contains the "\" added above, so LastIndexOf never
                    ' returns -1. CreateDirectory does nothing when the folder already exists.
                    System.IO.Directory.CreateDirectory(rutaOrigen.Substring(0, rutaOrigen.LastIndexOf("\")))
                    byBuffer = oDocumento.GetBytesFromPdf(rutaBase & rutafichero)
                    ' A Nothing buffer means no file is written and the user gets the download
                    ' error text instead.
                    If byBuffer IsNot Nothing Then
                        IOUtils.CreateFile(byBuffer, rutaOrigen)
                        ' The cursor is reset before the external viewer starts so the wait
                        ' cursor does not stay on the form.
                        m_oFrm.Cursor = Cursors.Default

                        IOUtils.StartFile(rutaOrigen)
                    Else
                        m_oFrm.Cursor = Cursors.Default
                        WinMsgForm.ShowError(ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                        m_oFrm.Refresh()
                    End If
                Else

                    'Se obtiene la ruta base de TEMPORALES en donde se tiene que copiar el fichero
                    rutaBase = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
                    rutafichero = ObtenerValorAtributoEnNodo(oTreeNodeSeleccionado, TipoAtributos.ArchivoRutaServidor)
                    rutaPdfDestinoFase = rutaBase & "\" & rutafichero
                    ' No local copy is made in this mode. A missing file only shows a message.
                    If File.Exists(rutaPdfDestinoFase) Then
                        IOUtils.StartFile(rutaPdfDestinoFase)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                        m_oFrm.Refresh()
                    End If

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
    ''' This is called when a selection changes in the last-version tree. For each selected file
    ''' it marks, in the current tree, every file whose actions refer to the same original
    ''' structure, plus the node with that id itself.
    ''' </summary>
    Friend Sub SeleccionarArchivosEnDocumentoActualRelacionadosConArchivoEnVersion()
        Try

            'Inicializamos los iconos del documento actual viejos, porque el arbol docuemnto actual se va a inicializar y no pondria el icono bien.
            PonerIconoSegunNodoRecursivamente(m_oFrm.treeEstructuraUltimaVersion.Nodes(0))

            'Inicializamos los iconos del arbol de la última versión.
            PonerIconoSegunNodoRecursivamente(m_oFrm.TreeEstructura.Nodes(0))


            'Cuando se seleccionar un archivo en la Version, se buscan los File en el Documento Actual que procedan del Original seleccionado en la Version
            If (m_oFrm.TreeEstructura.Nodes.Count > 0 And m_oFrm.treeEstructuraUltimaVersion.SelectedNodes IsNot Nothing) AndAlso m_oFrm.treeEstructuraUltimaVersion.SelectedNodes.Count > 0 Then
                Dim oNodoSeleccionado As TreeNode
                Dim iIdEstructuraOriginal As Integer

                For Each oNodoSeleccionado In m_oFrm.treeEstructuraUltimaVersion.SelectedNodes
                    If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then

                        ' This falls back to the node's own IdEstructura when it has no
                        ' original, so a file that was never imported still matches itself.
                        iIdEstructuraOriginal = DameIdEstructuraOriginal(oNodoSeleccionado)

                        'Seleccionamos todos los nodos posibles que se encuntren relacionados
                        If iIdEstructuraOriginal > 0 Then BuscarYSeleccionarNodosPorValorColumnaEnAtributoDeTipoDataTable(m_oFrm.TreeEstructura.Nodes(0), TipoAtributos.DatosAccionesEstructura, "Id_estructura_original", iIdEstructuraOriginal)

                        'Y finalmente buscamos el nodo original de la versión nos devuelve el resultado seleccionado
                        BuscarYSeleccionarNodoEnTreePorIdEstructuraOriginal(m_oFrm.TreeEstructura, iIdEstructuraOriginal)


                        If Not m_oFrm.TreeEstructura.SelectedNode Is Nothing Then
                            m_oFrm.TreeEstructura.SelectedNode.EnsureVisible()
                        End If
                    End If
                Next

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' This is called when a selection changes in the current tree. For each selected file it
    ''' marks the last-version files it comes from.
    ''' </summary>
    Friend Sub SeleccionarArchivosEnVersionRelacionadosConArchivoEnDocumentoActual()
        Try

            'Inicializamos los iconos del documento actual viejos, porque el arbol docuemnto actual se va a inicializar y no pondria el icono bien.
            PonerIconoSegunNodoRecursivamente(m_oFrm.treeEstructuraUltimaVersion.Nodes(0))

            'Inicializamos los iconos del arbol de la última versión.
            PonerIconoSegunNodoRecursivamente(m_oFrm.TreeEstructura.Nodes(0))


            'Cuando se selecciona un archivo en el Documento Actual, se buscan en la Version los archivos de los que procede
            If (m_oFrm.treeEstructuraUltimaVersion.Nodes.Count > 0) Then
                Dim oNodoSeleccionado As TreeNode
                Dim dtAcciones As DataTable

                For Each oNodoSeleccionado In m_oFrm.TreeEstructura.SelectedNodes
                    If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then

                        ' Si el atributo DatosAccionesEstructura no es nothing, los obtenemos
                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosAccionesEstructura) IsNot Nothing Then

                            dtAcciones = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosAccionesEstructura)
                            For Each drwEnt As DataRow In dtAcciones.Rows
                                ' Si la estructura como tal no ha sido eliminada
                                If (drwEnt("fecha_final") Is System.DBNull.Value) Then
                                    ' obtenemos su id de estructura original le buscamos su correspondiente
                                    ' en la última versión
                                    BuscarYSeleccionarNodoEnTreePorIdEstructuraOriginal(m_oFrm.treeEstructuraUltimaVersion, drwEnt("id_estructura_original"))

                                    If Not m_oFrm.treeEstructuraUltimaVersion.SelectedNode Is Nothing Then
                                        m_oFrm.treeEstructuraUltimaVersion.SelectedNode.EnsureVisible()
                                    End If
                                End If
                            Next
                        Else
                            'Y finalmente buscamos el nodo original de la versión nos devuelve el resultado seleccionado
                            BuscarYSeleccionarNodoEnTreePorIdEstructuraOriginal(m_oFrm.treeEstructuraUltimaVersion, ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginal))


                            If Not m_oFrm.treeEstructuraUltimaVersion.SelectedNode Is Nothing Then
                                m_oFrm.treeEstructuraUltimaVersion.SelectedNode.EnsureVisible()
                            End If
                        End If
                    End If
                Next

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' This builds the last-version tree from the thematic structure with excluded files hidden
    ''' (False). Then, for branches other than Solicitud, it removes folders whose documentation
    ''' does not appear in TreeEstructura.
    ''' </summary>
    Private Sub CargarArbolUltimaVersion()
        Dim oEstructuraDocumental As New EstructuraDocumental

        Try
            m_dSetEstructura = oEstructuraDocumental.DameEstructuraTematicaDeDocumento(m_oFrm.m_IdExpediente, m_oFrm.m_IdDocumento)

            'Inicializamos el ImageList
            InicializarImageList()

            'TreeView.Sorted = False es imprescindible porque al tenerlo a True, salta el evento BeforeSelect 
            ' cuando se agregan nuevos nodos, y provoca una ejecución extraña del codigo --> no se lanza el AfterSelect
            m_oFrm.treeEstructuraUltimaVersion.Sorted = False

            'Seteamos para que no pinte tooltips estándares y posteriormente los dibuje de forma personalizada
            m_oFrm.treeEstructuraUltimaVersion.NodeImages = Nothing
            m_oFrm.treeEstructuraUltimaVersion.ImageList = m_oFrm.ImageListIconos

            'Inicializamos el TreeView, eliminamos los nodos
            InicializarEstructuraUltimaVersion()

            'Rellenamos la estructura actual del treeview a partir del DataSet
            If m_oFrm.treeEstructuraUltimaVersion.Nodes.Count > 0 Then
                ' This requires the root created by InicializarEstructuraUltimaVersion. With
                ' m_iTipoRama <= 0 no root exists and the tree stays empty.
                InsertarEstructuraEnNodo(m_dSetEstructura, m_oFrm.treeEstructuraUltimaVersion.Nodes(0), False)

                If m_iTipoRama <> ComponentesDeServidor.Constantes.TiposRamas.Solicitud Then
                    ' TreeEstructura must already be filled, because each Directorio here is
                    ' kept only if a folder with the same id_documentacion exists there.
                    bComprobarSiNoExisteCarpetasConIdDocumentacionDeUltimaVersionEnDocumentoYEliminar(m_oFrm.treeEstructuraUltimaVersion.Nodes(0))
                End If

                ExpandirNodosRecursivamente(m_oFrm.treeEstructuraUltimaVersion.Nodes(0))

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' This builds the current document tree with excluded and replaced files shown (True), so
    ''' they can be coloured by their action.
    ''' </summary>
    Private Sub CargarArbolActual()
        Dim oEstructuraDocumental As New EstructuraDocumental

        Try
            'Cargamos toda la estructura de esta remesa+Documento
            m_dSetEstructura = oEstructuraDocumental.DameEstructura(m_oFrm.m_IdExpediente, m_oFrm.m_IdDocumento)

            'Inicializamos el ImageList
            InicializarImageList()

            'TreeView.Sorted = False es imprescindible porque al tenerlo a True, salta el evento BeforeSelect 
            ' cuando se agregan nuevos nodos, y provoca una ejecución extraña del codigo --> no se lanza el AfterSelect
            m_oFrm.TreeEstructura.Sorted = False

            'Seteamos para que no pinte tooltips estándares y posteriormente los dibuje de forma personalizada
            m_oFrm.TreeEstructura.NodeImages = Nothing
            m_oFrm.TreeEstructura.ImageList = m_oFrm.ImageListIconos

            'Inicializamos el TreeView, eliminamos los nodos
            InicializarEstructuraActual()

            'Rellenamos la estructura actual del treeview a partir del DataSet
            If m_oFrm.TreeEstructura.Nodes.Count > 0 Then
                ' The root is the document node, whose heritable attributes (IdDocumento,
                ' IdTipoTituloDocumento and others) are copied to every node inserted below
                ' it.
                InsertarEstructuraEnNodo(m_dSetEstructura, m_oFrm.TreeEstructura.Nodes(0), True)
                ExpandirNodosRecursivamente(m_oFrm.TreeEstructura.Nodes(0))

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    'Inicializaliza la estructura del TreeView, pon sólo la cabecera
    Private Sub InicializarEstructuraUltimaVersion()
        ' This creates the root of the last-version tree. For a Solicitud branch the root is
        ' the document node, as in the current tree. For other branches it is a plain node
        ' named after the branch type, with no attributes.
        Dim dset As DataSet
        Dim oDocumento As New Documento
        Dim oEstructuraDocumental As EstructuraDocumental
        Dim htEquivalencia As Hashtable
        Dim oNodo As TreeNode
        Dim sNombre As String

        Try
            ' A branch type of 0 or less means the document has no branch, and the tree gets
            ' no root.
            m_iTipoRama = oDocumento.DameIdTipoRamaDeDocumento(Nothing, m_oFrm.m_IdExpediente, m_oFrm.m_IdDocumento)
            If m_iTipoRama > 0 Then 'Cargamop el árbol si la rama tiene documentos, si se intenta cargar sin documentos, da error.

                ' Select(...)(0) requires a TIPOS_TP_RAMAS_IDIOMAS row for this branch type in
                ' the current language. Without one, indexing the empty result throws.
                sNombre = m_dSetTipos.Tables("TIPOS_TP_RAMAS_IDIOMAS").Select("ID_TIPO_RAMA=" & CType(m_iTipoRama, Integer))(0).Item("Nombre")

                If m_iTipoRama <> ComponentesDeServidor.Constantes.TiposRamas.Solicitud Then
                    ' This root has no Tag, so InsertarEstructuraEnNodo sees no IdEstructura
                    ' on it and takes the top-level rows by "id_documentacion is not null".
                    m_oFrm.treeEstructuraUltimaVersion.Nodes.Add(sNombre)
                Else
                    oEstructuraDocumental = New EstructuraDocumental
                    dset = oEstructuraDocumental.DameDatosExpediente(m_oFrm.m_IdExpediente, Resources.ResourcesPool.ActualLanguage)

                    'Añadimos Documento
                    AniadirDocumento(m_oFrm.treeEstructuraUltimaVersion, m_oFrm.m_IdDocumento, dset.Tables("Documentos"), dset.Tables("estados_Documentos"), dset.Tables("incidencias"))

                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Inicializa la estructura del TreeView, pon la cabecera del expediente y busca el documento
    '  para el que se va a ver la estructura y selección y lo añade al TreeView
    Private Sub InicializarEstructuraActual()
        ' The current tree's root is always the selected document, built from the expediente
        ' data in the current language.
        Dim oEstructuraDocumental As EstructuraDocumental
        Dim dsetExpediente As DataSet
        Dim iIdDocumentacionParaInsertar As Integer
        Dim htEquivalencia As Hashtable
        Dim oNodoAux As TreeNode
        Dim iAux As Integer

        Try
            oEstructuraDocumental = New EstructuraDocumental

            dsetExpediente = oEstructuraDocumental.DameDatosExpediente(m_oFrm.m_IdExpediente, Resources.ResourcesPool.ActualLanguage)

            'Añadimos Documento
            AniadirDocumento(m_oFrm.TreeEstructura, m_oFrm.m_IdDocumento, dsetExpediente.Tables("Documentos"), dsetExpediente.Tables("estados_Documentos"), dsetExpediente.Tables("incidencias"))


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'inicializa el Imagelist de los iconos que se utilizará para cada tipo de nodo
    Private Sub InicializarImageList()
        ' This loads the bitmaps in array order, so image index i is
        ' oArrayRecursosImagenes(i). Clearing first keeps the indices starting at 0 on reload.
        Dim iCont As Integer
        Dim oImgList As ImageList
        Dim oImagen As Image

        Try
            oImgList = m_oFrm.ImageListIconos


            'Limpiamos el Imagelist de Iconos
            oImgList.Images.Clear()
            oImgList.ImageSize = New Size(PRESUPUESTO_VERIFICADO_KO_INDEX, PRESUPUESTO_VERIFICADO_KO_INDEX)


            'Recorremos el array de recursos e imagenes y se van incluyendo en el ImageList

            For iCont = 0 To (oArrayRecursosImagenes.Length - 1) Step 1
                oImagen = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iCont))
                oImgList.Images.Add(oImagen)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '''--------------------------------------------------------------------------------
    ''' <summary>
    '''     Inserta la estructura documental en un Treenode
    ''' </summary>
    ''' <param name="dSetEstructura"></param>
    ''' <param name="oNodo"></param>
    ''' <param name="bModoActualConExcluidos">indica si tiene que pintar excluidos o no</param>
    '''--------------------------------------------------------------------------------
    Private Sub InsertarEstructuraEnNodo(ByVal dSetEstructura As DataSet, _
                                         ByVal oNodo As TreeNode, _
                                         ByVal bModoActualConExcluidos As Boolean)
        ' This recursively adds the children of oNodo from dSetEstructura and then recurses
        ' into each one. The filter depends on whether oNodo carries an IdEstructura. A root
        ' without one gets the top-level rows. Any other node gets the rows whose
        ' id_estructura_padre equals its IdEstructura.
        Dim dViewFases As DataView
        Dim dvWEstructura As DataView
        Dim drvEstructura As DataRowView
        Dim i As Integer
        Dim bEstructuraValida As Boolean
        Dim dvWEstructuraTemporal As DataView
        Dim oNodoTmp As TreeNode
        Dim oNodoPadre As TreeNode
        Dim oNodoPadreTmp As TreeNode
        Dim oTipoEstructura As Object
        Dim dvWEstructuraPrincipales As DataView
        Dim eTiposNodo As TipoNodo
        Dim oDocumento As New Documento
        Dim oDatosEstructura As New EstructuraDocumental
        'Si esta rama está borrada, por lo que no entra ninguno de sus hijos
        Dim bAux As Boolean = False
        Dim oIdEstructuraPadre As Object
        Dim oIdDocumentacion As Object
        Dim oIdTipoDocTitulo As Object
        Dim oDrv As DataRowView
        Dim eEstadoVerificado As TiposEstadoVerificado
        Dim oNodoPadreCopiaDestino As TreeNode

        Dim sQuery As String
        Dim sNodoPadre As String
        Dim sTitulo As String
        Dim sTitulo2 As String

        Dim bTienePadreCopia As Boolean
        Dim iAux As Integer
        Dim drwAux As DataRow
        Dim dtAcciones As DataTable
        Dim oColorOrigen As Color

        Try
            'pintamos excluidos y reemplazados si no no
            m_bActivarTraza = True

            'Sacamos todos los primeros niveles
            sNodoPadre = "id_estructura_padre"
            'obtenemos el id de la estructura del nodo padre y se monta el filtro para obtnerlos hijos
            oIdEstructuraPadre = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)
            oIdDocumentacion = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion)
            oIdTipoDocTitulo = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdTipoTituloDocumento)


            If bModoActualConExcluidos Then
                'sacamos los fases de primer nivel si es modo actual con excluidos , Cuando el estado es Verificado OK
                sNodoPadre = "id_estructura_padre"
                ' At the root of the current tree the top level is "id_estructura_padre is
                ' null". bTienePadreCopia then marks that the nodes added at this level are
                ' only containers whose children are lifted up later.
                If oIdEstructuraPadre Is Nothing Then
                    sNodoPadre = sNodoPadre & " is null"
                    bTienePadreCopia = True
                Else
                    sNodoPadre = sNodoPadre & " = " & CType(oIdEstructuraPadre, Integer)
                    bTienePadreCopia = False

                End If
            Else
                'Si es el primer elemento que se tiene que ir mostrando y no se pinta excluidos o no por tipo de estructura
                If oIdEstructuraPadre Is Nothing Then
                    'Si el nodo es el de estructura Documental
                    sNodoPadre = "id_documentacion"
                    'Miramos los nodos que tienen documentacion
                    sNodoPadre = sNodoPadre & " is not null"
                    bTienePadreCopia = True

                Else
                    sNodoPadre = "id_estructura_padre"
                    sNodoPadre = sNodoPadre & " = " & CType(oIdEstructuraPadre, Integer)
                    bTienePadreCopia = False

                End If

            End If


            If m_bActivarTraza Then
                'se crea una tabla sin filtros
                dViewFases = New DataView(dSetEstructura.Tables("TpFases"))

                'se le pone el filtro
                dViewFases.RowFilter = sNodoPadre
            End If


            dvWEstructuraPrincipales = New DataView(dSetEstructura.Tables("EstructuraDocumental"))
            dvWEstructuraPrincipales.RowFilter = sNodoPadre


            If m_bActivarTraza Then
                If Not oIdEstructuraPadre Is Nothing Then
                    ' Children of a real node are shown by orden and then by fecha_inicial.
                    ' The top level keeps the DataView's default order.
                    dvWEstructuraPrincipales.Sort = "orden,fecha_inicial"
                End If
            End If

            'Esto se añade para poder forzar a que salga solo la ENTREGA TEMPORAL del Pto temporal de estructura inicial
            If (bTienePadreCopia And (Not bAux)) Then

                If bModoActualConExcluidos Then
                    ' LIKE without wildcards matches the whole title, so only top-level rows
                    ' titled exactly ENTREGA pass. Case follows the DataTable's CaseSensitive
                    ' setting.
                    dvWEstructuraPrincipales.RowFilter = "id_estructura_padre is null AND titulo LIKE 'ENTREGA'"
                Else
                End If

                'Esto se ha metido porque solo hay que añadir el nodo de ENTREGA ó ENTREGA TEMPORAL, pero nunca los dos, 
                '  ya que en modo trabajado los primeros niveles de host pueden ser la ENTREGA pero en el modo actual 
                '  debe ser la ENTREGA TEMPORAL, hay dos Estrcturas con distinto nombre
                ' Hay que buscar su padre
                If dvWEstructuraPrincipales.Count = 0 Then

                    'En el caso de que la parametrización no cumpla con la estructura definida en la tabla TP_FASES
                    ' como el children_node_code de la Fase de Petición tiene que ser fijamente el de la ENTREGA TEMPORAL
                    ' esto se tiene que hacer, siempre y cuando el arbol en Trabajado muestre la ENtrega Temporal y 
                    ' a parte haya alguna incorporada en este modo que tiene que mostrarla, sin importar que se llame Entrega
                    ' En principio que hay un solo nodo padre el de Entrega Temporal, este es el caso de la Documentación Presentada
                    ' pero en el caso de que existacualquier otro documento que no tenga estado de verificado OK anterior ( estados 32,1,35,33),
                    ' y hay más de uno entonces el algoritmo sigue de forma que a la hora de encontrar más de una Entrega por ejemplo
                    ' si en modo Actual no hay entrega temporal la coge primera ENtrega que está ordenada por fecha
                    dvWEstructuraPrincipales.RowFilter = "id_estructura_padre is null"

                    ' Si sigue sin encontrar ninguno
                    If dvWEstructuraPrincipales.Count > 0 Then
                        sTitulo = dvWEstructuraPrincipales(0).Item("titulo")
                        For i = 0 To dvWEstructuraPrincipales.Count - 1 Step 1
                            sTitulo2 = dvWEstructuraPrincipales(i).Item("titulo")
                            ' This compares strings, so the greatest title wins. For example,
                            ' among "ENTREGA 1" and "ENTREGA 2", "ENTREGA 2" is kept.
                            If sTitulo2 > sTitulo Then
                                sTitulo = dvWEstructuraPrincipales(i).Item("titulo")
                            End If
                        Next
                        ' Quotes are doubled so a title containing ' still forms a valid
                        ' RowFilter literal. Every top-level row with exactly that title stays
                        ' in the view.
                        dvWEstructuraPrincipales.RowFilter = "titulo LIKE " & "'" & Replace(sTitulo, "'", "''") & "'"

                    End If

                End If

            End If


            If m_bActivarTraza Then
                For i = 0 To dViewFases.Count - 1 Step 1
                    drvEstructura = dViewFases.Item(i)


                    'Filtrar Navs padres, excluidos
                    If (bAux OrElse ((drvEstructura.Item("fecha_final")) Is System.DBNull.Value)) Then


                        ' Si la ruta de estructura está viva(sin borrar)
                        If drvEstructura.Item("fecha_final") Is System.DBNull.Value And _
                            drvEstructura.Item("fecha_final_Id_Estructura_Padre") Is System.DBNull.Value AndAlso _
                            drvEstructura.Item("id_estructura_padre") = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura) Then

                            ' The caption is the phase description plus its ordinal. For
                            ' example, "Fase" with id_ordinal 2 gives "Fase 2".
                            oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("descripcion") & " " & drvEstructura.Item("id_ordinal"))


                            'Se pone en el nodo temporal el nodo destino de la fase
                            eTiposNodo = TipoNodo.DirectorioFaseTemporal
                            oNodoTmp.ForeColor = m_colorNodoDirectorio
                            oNodoTmp.BackColor = m_colorFondoNodoBasico

                            'Se meten sus atributos
                            AsignarAtributoANodo(oNodoTmp, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), eTiposNodo)
                            AsignarAtributoANodo(oNodoTmp, "ForeColor", TipoAtributos.ForeColor, False, GetType(Color()), oNodoTmp.ForeColor)

                            ''Fecha temporal de la fase
                            AsignarAtributoANodo(oNodoTmp, "IdFase", TipoAtributos.EstructuraIdFase, True, GetType(Integer), drvEstructura("id_fase"))
                            'The Id estructura padre de la fase es siempre falso y el Id Estructura padre e intanciado al IdEstructura de la Fase(Cuidado!!)
                            AsignarAtributoANodo(oNodoTmp, "IdEstructuraDocumentalPadre", TipoAtributos.EstructuraIdEstructuraPadre, True, GetType(Integer), drvEstructura("id_estructura_padre"))
                            AsignarAtributoANodo(oNodoTmp, "IdEstructuraDocumental", TipoAtributos.EstructuraIdEstructura, True, GetType(Integer), drvEstructura("id_estructura_padre"))

                            'Se añaden los atributos para la carpeta temporal de fase
                            AsignarAtributoANodo(oNodoTmp, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), drvEstructura("id_documentacion"))
                            AsignarAtributoANodo(oNodoTmp, "IdDocumento", TipoAtributos.IdDocumento, True, GetType(Integer), drvEstructura("id_documento"))

                        End If
                    End If
                Next i
            End If


            'Se bajan todos los nodos del nivel a mayores con todas sus rutas, sin filtrar
            For i = 0 To dvWEstructuraPrincipales.Count - 1 Step 1
                drvEstructura = dvWEstructuraPrincipales.Item(i)

                'Se monta un dataview con las acciones correspondientes a la ruta de estructura del id de estructura en curso
                dvWEstructuraTemporal = New DataView(dSetEstructura.Tables("AccionesEstructuraDocumental"))
                ' Only open actions of this structure are considered when deciding exclusion.
                dvWEstructuraTemporal.RowFilter = "fecha_final is null and id_estructura = " & drvEstructura.Item("id_estructura")

                'Hay que ver cuándo tiene que mostrar esta rama de documentación:
                '1) Si no es un archivo, se muestra si está vigente (o si la rama está borrada).
                '2) Si es un archivo, se muestra si está vigente (o si la rama está borrada), y si está excluido
                '   sólo se muestra en el modo actual con excluidos.
                bEstructuraValida = False
                If Not drvEstructura.Item("id_tipo_estructura") = TiposEstructuras.ARCHIVO AndAlso _
                    (bAux OrElse drvEstructura.Item("fecha_final") Is System.DBNull.Value) Then
                    bEstructuraValida = True
                End If

                If drvEstructura.Item("id_tipo_estructura") = TiposEstructuras.ARCHIVO Then
                    If bAux OrElse drvEstructura.Item("fecha_final") Is System.DBNull.Value Then
                        bEstructuraValida = True
                    End If
                    ' An open exclusion action makes a file visible in the current tree even
                    ' if the file has ended, so it can be shown in the excluded colour. In the
                    ' last-version tree this never applies.
                    If bModoActualConExcluidos AndAlso ComprobarEsFicheroExcluido(dvWEstructuraTemporal) Then
                        bEstructuraValida = bModoActualConExcluidos
                    End If
                End If


                If bEstructuraValida Then
                    oNodoPadre = Nothing

                    'Asignación de los distintos nodos en función del TIPO DE ESTRUCTURA
                    If m_bActivarTraza Then
                        'Siempre habrá la misma fase y si coinciden las carpetas temporales
                        If Not drvEstructura.Item("id_fase") Is System.DBNull.Value AndAlso drvEstructura.Item("id_documento") = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento) Then
                            'Si el nodo es un directorio o la fase termporal
                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                'Suele entrar cuendo se añade una estructura dentro de una carpeta temprana. 
                                oNodoPadre = BuscarNodoPorAtributo(oNodo.Parent, TipoAtributos.EstructuraIdFase, drvEstructura.Item("id_fase").ToString)
                            ElseIf ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                                'Suele entrar cuando se quiere añadir en una carpeta que no es temporal y es la que equivale a una fase del workflow
                                oNodoPadre = BuscarNodoPorAtributo(oNodo, TipoAtributos.EstructuraIdFase, drvEstructura.Item("id_fase").ToString)
                            End If
                            If Not oNodoPadre Is Nothing Then
                                'Se inserta en la carpeta temprana no en la de documentación que puede ser sólo una carpeta
                                oNodo = oNodoPadre
                            End If


                        Else
                            ' Rows without a phase, or from another document, never go inside
                            ' a temporary phase folder. They are added to its parent instead.
                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                oNodo = oNodo.Parent
                            End If
                        End If
                    End If

                    oTipoEstructura = drvEstructura.Item("id_tipo_estructura")

                    If oTipoEstructura = TiposEstructuras.Directorio Then
                        'CARPETAS
                        oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))

                        eTiposNodo = TipoNodo.Directorio
                        oNodoTmp.ForeColor = m_colorNodoDirectorio

                        If m_bActivarTraza Then
                            AsignarAtributosTipoDirectorio(oNodoTmp, CType(drvEstructura.Item("id_documentacion"), Integer), New Generic.ServiceComponents.Number(drvEstructura.Item("id_grupo_documental")), CType(oIdTipoDocTitulo, Integer))
                        End If


                    ElseIf oTipoEstructura = TiposEstructuras.DirectorioBasico Then
                        'DOCUMENTACIÓN
                        oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))

                        eTiposNodo = TipoNodo.Directorio
                        oNodoTmp.ForeColor = m_colorNodoDirectorio
                        oNodoTmp.BackColor = m_colorFondoNodoBasico

                        If m_bActivarTraza Then
                            AsignarAtributosTipoDirectorio(oNodoTmp, CType(drvEstructura.Item("id_documentacion"), Integer), New Generic.ServiceComponents.Number(drvEstructura.Item("id_grupo_documental")), CType(oIdTipoDocTitulo, Integer))

                        End If


                    ElseIf oTipoEstructura = TiposEstructuras.ARCHIVO Then
                        'Si hay alguna estructura de archivos por encima, cuidado
                        If m_bActivarTraza AndAlso bAux AndAlso oNodo.Nodes.Count > 0 AndAlso _
                            Not drvEstructura.Item("id_estructura_original") Is System.DBNull.Value AndAlso drvEstructura.Item("id_estructura_original") > 0 AndAlso _
                            Not drvEstructura.Item("id_estructura_original_en_entrega_actual") Is System.DBNull.Value AndAlso drvEstructura.Item("id_estructura_original_en_entrega_actual") > 0 AndAlso _
                            (drvEstructura.Item("importada_version_procedencia") Is System.DBNull.Value OrElse _
                            drvEstructura.Item("importada_version_procedencia") = 0) Then

                            ''Esto es porque cuando se ve Trabajado y se intenta o mover o añadir nuevas carpetas temporlaes 
                            '  no quiere que le salgan en el arbol actual todos las rutas con criterio cronológico con excluidos y 
                            '  emplazados debido a que las podría volver a mover. Entonces cuando se ordena por cronológico y una vez 
                            '  eliminadas las camrpetas temporales con los documentos que pertenecen a estas carpetas hay que mostrar el árbol 
                            '  como si estuviera en Estructura original

                            'Obtenemos las acciones de reemplazo de la estructura
                            dtAcciones = oDatosEstructura.DameAccionesDeEstructura(CInt(drvEstructura.Item("id_estructura")), TiposAcciones.Sustituir).Tables(0)

                            ' Only replacement actions are fetched from the server for this
                            ' structure.
                            If dtAcciones.Rows.Count > 0 Then
                                For Each drwAux In dtAcciones.Rows
                                    'Buscamos el nodo importado al que reemplaza
                                    oNodoPadreTmp = BuscarNodoPorAtributos(oNodo, TipoAtributos.EstructuraIdEstructura, TipoAtributos.ImportadaVersionProcedencia, drwAux("id_estructura_anterior"), 1)

                                    If Not oNodoPadreTmp Is Nothing Then
                                        'Se crea la estructura de Ficheros mediante este método pasandole el nodo
                                        oNodoTmp = oNodoPadreTmp.Nodes.Add(drvEstructura.Item("titulo"))

                                        AsignarAtributoANodo(oNodoTmp, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), eTiposNodo)
                                        AnhadirAtributosNodoFichero(oNodoTmp, dSetEstructura, drvEstructura)
                                        PonIconoSegunNodo(oNodoTmp)
                                    End If
                                Next
                            End If
                        Else
                            oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))
                        End If


                        eTiposNodo = TipoNodo.Fichero
                        oNodoTmp.ForeColor = m_colorNodoFichero

                    ElseIf oTipoEstructura = TiposEstructuras.Archivo Then
                        'Si es un ficheroExpediente
                        oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))

                        eTiposNodo = TipoNodo.Fichero
                        oNodoTmp.ForeColor = m_colorNodoFichero
                        oNodoTmp.BackColor = m_colorFondoNodoBasico


                    ElseIf oTipoEstructura = TiposEstructuras.EXPEDIENTE_ENLACE Then
                        'Si es un enlace a expediente
                        oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))

                        eTiposNodo = TipoNodo.Carpeta
                        oNodoTmp.ForeColor = m_colorNodoFichero
                        oNodoTmp.BackColor = m_colorFondoNodoBasico


                    Else
                        'Si el tipo es expediente
                        oNodoTmp = oNodo.Nodes.Add(drvEstructura.Item("titulo"))

                    End If

                    ' On a new node, the first AsignarAtributoANodo call creates its Tag and
                    ' copies the parent's heritable attributes. Lookups of IdDocumento,
                    ' IdDocumentacion or IdFase on children therefore find inherited values.
                    AsignarAtributoANodo(oNodoTmp, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), eTiposNodo)

                    'Fecha temporal de la fase
                    If m_bActivarTraza And (ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Or ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Then
                        AsignarAtributoANodo(oNodoTmp, "IdFase", TipoAtributos.EstructuraIdFase, True, GetType(Integer), drvEstructura("id_fase"))
                    End If

                    'Datos principales del nodo Estructura documental estructura documental y archivos
                    'Todos los nodos tienen Titulo, Id_Estructura, Id_Estructura_Padre, id_Documentacion y TipoNodo
                    AsignarAtributoANodo(oNodoTmp, "EstructuraTitulo", TipoAtributos.EstructuraTitulo, False, GetType(String), drvEstructura("titulo"))

                    'Se muestra si es de EnvioCompleto
                    Dim iEnvioCompletoTmp As Integer = drvEstructura("envio_completo")
                    AsignarAtributoANodo(oNodoTmp, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), iEnvioCompletoTmp)

                    If iEnvioCompletoTmp = 1 Then
                        oNodoTmp.ForeColor = m_colorNodoEnvioCompleto
                    End If

                    AsignarAtributoANodo(oNodoTmp, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), drvEstructura("id_estructura"))
                    AsignarAtributoANodo(oNodoTmp, "IdTipoEstructura", TipoAtributos.EstructuraIdTipoEstructura, False, GetType(TiposEstructuras), drvEstructura("id_tipo_estructura"))
                    AsignarAtributoANodo(oNodoTmp, "FechaInicial", TipoAtributos.EstructuraFechaInicial, False, GetType(DateTime), drvEstructura("fecha_inicial"))
                    AsignarAtributoANodo(oNodoTmp, "FechaFinal", TipoAtributos.EstructuraFechaFinal, False, GetType(DateTime), drvEstructura("fecha_final"))

                    If Not drvEstructura("id_documentacion") Is System.DBNull.Value Then
                        AsignarAtributoANodo(oNodoTmp, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), drvEstructura("id_documentacion"))
                    End If

                    AsignarAtributoANodo(oNodoTmp, "IdEstructuraDocumentalPadre", TipoAtributos.EstructuraIdEstructuraPadre, True, GetType(Integer), drvEstructura("id_estructura_padre"))

                    'Asignamos valores si el tipo de nodo es de Fichero y no se ha colgado de un nodo importado
                    If eTiposNodo = TipoNodo.Fichero And oNodoPadreTmp Is Nothing Then AnhadirAtributosNodoFichero(oNodoTmp, dSetEstructura, drvEstructura)


                    'Se guarda un atributo que cuelga del nodo con la enumeración de los colores 
                    AsignarAtributoANodo(oNodoTmp, "ForeColor", TipoAtributos.ForeColor, False, GetType(Color()), oNodoTmp.ForeColor)

                    'Se insertan los hijos de este nodo
                    InsertarEstructuraEnNodo(dSetEstructura, oNodoTmp, bModoActualConExcluidos)


                    ' At the root of the current tree the container node is removed and its
                    ' children are added to oNodo, so the ENTREGA folder itself is not shown.
                    ' Its contents hang directly under the document.
                    If bTienePadreCopia AndAlso (Not bAux And bModoActualConExcluidos) Then
                        oNodo.Nodes.Remove(oNodoTmp)
                        For iAux = 0 To oNodoTmp.Nodes.Count - 1
                            oNodo.Nodes.Add(oNodoTmp.Nodes(iAux))
                        Next
                    End If
                End If

                If Not oNodoTmp Is Nothing Then
                    ' The icon is chosen after all attributes are in place, because
                    ' PonIconoSegunNodo reads them.
                    PonIconoSegunNodo(oNodoTmp)
                End If
            Next i


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosEstructura = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' For example, 123 and "Proyecto" give "123-Proyecto".
    ''' </summary>
    Private Function FormatearTituloDocumentoEnArbol(ByVal iIdDocumento As Integer, ByVal sTituloDocumento As String) As String
        Try

            Return iIdDocumento.ToString + "-" + sTituloDocumento

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' This adds a root node for each row of dTableDocumentos whose id_documento equals
    ''' iIdDocumento and fills it with status attributes. Most of these are heritable, so every
    ''' structure node below can read them.
    ''' </summary>
    Private Sub AniadirDocumento(ByVal oTreeview As MultiSelectTreeview, _
                                    ByVal iIdDocumento As Integer, _
                                    ByVal dTableDocumentos As DataTable, _
                                    ByVal dTableEstados As DataTable, _
                                    ByVal dTableIncidencias As DataTable)
        Dim dRow As DataRow
        Dim iCont As Integer

        Dim oNodoVisado As TreeNode

        Try
            For Each dRow In dTableDocumentos.Rows
                If iIdDocumento = dRow("id_documento") Then
                    'Se carga el documento sea cual sea su estado, porque interesa que se vea el estado de todos los documentos
                    oNodoVisado = oTreeview.Nodes.Add(FormatearTituloDocumentoEnArbol(dRow("id_documento"), dRow("titulo")))
                    oNodoVisado.ForeColor = m_colorNodoDocumento
                    AsignarAtributoANodo(oNodoVisado, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)

                    AsignarAtributoANodo(oNodoVisado, "IdDocumento", TipoAtributos.IdDocumento, True, GetType(Integer), iIdDocumento)
                    AsignarAtributoANodo(oNodoVisado, "Formato", TipoAtributos.Formato, True, GetType(Integer), dRow("id_tratamiento_formato"))
                    AsignarAtributoANodo(oNodoVisado, "IdTipoDocumentoTitulo", TipoAtributos.IdTipoTituloDocumento, True, GetType(Integer), dRow("id_tipo_documento_Titulo"))
                    AsignarAtributoANodo(oNodoVisado, "IdDelegacionTramite", TipoAtributos.IdDelegacionTramite, True, GetType(Integer), dRow("id_delegacion_tramite"))
                    AsignarAtributoANodo(oNodoVisado, "FechaEntrada", TipoAtributos.FechaEntrada, True, GetType(Integer), dRow("fecha_entrada"))
                    AsignarAtributoANodo(oNodoVisado, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), dRow("enviocompleto"))
                    AsignarAtributoANodo(oNodoVisado, "Id_Expediente", TipoAtributos.IdObjetoUnicoWorkflow, True, GetType(Boolean), dRow("Id_Objeto_Unico_Workflow"))
                    AsignarAtributoANodo(oNodoVisado, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)

                    'Pone el indicador "Visado" si el documento está en estado Visado
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 9).GetLength(0) > 0 Then
                        AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.Visado, False, GetType(Boolean), True)
                    Else
                        If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 8).GetLength(0) > 0 Then
                            AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.Visado, False, GetType(Boolean), False)
                        End If
                        If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 7).GetLength(0) > 0 Then
                            AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.PendienteModificacionTecnica, False, GetType(Boolean), True)
                        End If
                        If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 6).GetLength(0) > 0 Then
                            AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.PendienteAprobadoTecnico, False, GetType(Boolean), True)
                        End If
                    End If

                    'Pone el indicador "Preparado para retirar" si el documento está en ese estado
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & DOCUMENTO_EDITABLE).GetLength(0) > 0 Then
                        AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.PreparadoParaRetirar, False, GetType(Boolean), True)
                    Else
                        AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.PreparadoParaRetirar, False, GetType(Boolean), False)
                    End If

                    'Pone el indicador "Retirado" si el documento está en estado Retirado
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & CARPETA_TORTAFEN).GetLength(0) > 0 Then
                        AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.Retirado, False, GetType(Boolean), True)
                    Else
                        AsignarAtributoANodo(oNodoVisado, "Visado", TipoAtributos.Retirado, False, GetType(Boolean), False)
                    End If

                    'Pone el indicador de "Incidencias" si el documento tiene incidencias abiertas
                    If dTableIncidencias.Select("id_Documento=" & iIdDocumento.ToString & " And NumIncidenciasAbiertas>0").GetLength(0) > 0 Then
                        AsignarAtributoANodo(oNodoVisado, "Incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), True)
                    Else
                        AsignarAtributoANodo(oNodoVisado, "Incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), False)
                    End If

                    AsignarAtributoANodo(oNodoVisado, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)

                    ' The icon is set last because it depends on the Visado, Retirado,
                    ' PreparadoParaRetirar and EnvioCompleto attributes set above.
                    PonIconoSegunNodo(oNodoVisado)

                End If
            Next


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' This sets the file attributes and the status colour of a file node. The first live
    ''' archive of the structure, by orden, represents the node.
    ''' </summary>
    Private Sub AnhadirAtributosNodoFichero(ByVal oNodotmp As TreeNode, ByVal dSetEstructura As DataSet, ByVal drowActual As DataRowView)
        Dim i As Integer
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim bHaySelected As Boolean = False
        Dim eEstadoVerificado As TiposEstadoVerificado
        Dim ocNodeX As TreeNode
        Dim dViewArchivos As DataView
        Dim drvArchivo As DataRowView
        Dim bIconoModificado As Boolean
        Dim oColorOrigen As Color
        Dim oDtTemporal As DataTable
        Dim eTipoNodo As TipoNodo
        Dim sRutaCliente As String

        Dim dVAcciones As DataView
        Dim dRowAcc As DataRow
        Dim sEstructurasAnteriores() As String

        Try
            dViewArchivos = New DataView(dSetEstructura.Tables("Archivos"))

            'Se filtran los archivos vigentes de la estructura
            dViewArchivos.RowFilter = "id_estructura = " & drowActual("id_estructura") & " AND fecha_final IS NULL"

            'Los ficheros se colocan en orden de presentación
            If m_bActivarTraza Then
                'Sorts
                If bHaySelected Then
                    dViewArchivos.Sort = "orden,fecha_inicial desc"
                Else
                    dViewArchivos.Sort = "orden"
                End If
            End If

            If dViewArchivos.Count > 0 Then
                'Guardamos el tipo del primer archivo como representativo del nuevo nodo
                drvArchivo = dViewArchivos.Item(0)

                AsignarAtributoANodo(oNodotmp, "TipoArchivo", TipoAtributos.ArchivoTipo, False, GetType(Integer), drvArchivo("id_tipo_archivo"))
                'Se añade el Id del archivo
                AsignarAtributoANodo(oNodotmp, "IdArchivo", TipoAtributos.ArchivoIdArchivo, False, GetType(Integer), drvArchivo("id_archivo"))
                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusInformatico", TipoAtributos.ArchivoEstatusInformatico, False, GetType(TiposEstadosInformaticos), drvArchivo("id_estado_informatico"))
                AsignarAtributoANodo(oNodotmp, "idDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), drvArchivo("id_documento"))

                'En última versión sólo se inserta en el arbol el último fichero de cada ruta
                If drvArchivo("id_estatus_verificado") Is System.DBNull.Value Then
                    ' A missing verification state is treated as PDTEVERIFICAR, so the icon
                    ' shows the plain file.
                    eEstadoVerificado = TiposEstadoVerificado.Pendiente
                Else
                    eEstadoVerificado = CType(drvArchivo("id_estatus_verificado"), Integer)
                End If

                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusVerificado", TipoAtributos.ArchivoEstatusVerificado, False, GetType(TiposEstadoVerificado), eEstadoVerificado)
                AsignarAtributoANodo(oNodotmp, "ArchivoEntrada", TipoAtributos.ArchivoEntrada, False, GetType(Integer), drvArchivo("id_entrada_archivo"))

                If drvArchivo("ruta") Is System.DBNull.Value Then
                    AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), "")
                Else
                    AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), drvArchivo("ruta"))

                    'Si el archivo ya existe en la carpeta de descargados se guarda su ruta local
                    sRutaCliente = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & drvArchivo("ruta")
                    If File.Exists(sRutaCliente) Then
                        AsignarAtributoANodo(oNodotmp, "ArchivoRutaCliente", TipoAtributos.ArchivoRutaCliente, False, GetType(String), sRutaCliente)
                    End If
                End If
            End If
            AsignarAtributoANodo(oNodotmp, "SubirAServidor", TipoAtributos.ArchivoSubirAServidor, False, GetType(Boolean), False)

            If m_bActivarTraza Then    'Se añade para saber si esta importada(true) o no(false) la estructura
                ' DBNull becomes 0 for ImportadaVersionProcedencia and
                ' EstructuraIdEstructuraOriginal, and -1 for Orden. Readers can then compare
                ' these values without checking for DBNull.
                AsignarAtributoANodo(oNodotmp, "ImportadaVersionProcedencia", TipoAtributos.ImportadaVersionProcedencia, False, GetType(Byte), IIf(drowActual("Importada_Version_Procedencia") Is System.DBNull.Value, 0, drowActual("Importada_Version_Procedencia")))

                AsignarAtributoANodo(oNodotmp, "EstructuraIdEstructuraOriginal", TipoAtributos.EstructuraIdEstructuraOriginal, False, GetType(Integer), IIf(drowActual("Id_Estructura_Original") Is System.DBNull.Value, 0, drowActual("Id_Estructura_Original")))

                AsignarAtributoANodo(oNodotmp, "Orden", TipoAtributos.Orden, False, GetType(Integer), IIf(drowActual("Orden") Is System.DBNull.Value, -1, drowActual("Orden")))

                'Guardamos el ID de estructura original
                AsignarAtributoANodo(oNodotmp, "EstructuraIdEstructuraOriginalEnEntregaActual", TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual, _
                                                                False, GetType(Integer), IIf(drowActual("Id_Estructura_Original_en_entrega_actual") Is System.DBNull.Value, 0, drowActual("id_estructura_original_en_entrega_actual")))


                ' Colour precedence: envío completo wins outright. Otherwise an original
                ' structure gives the imported colour (imported = 1) or the substitute colour.
                ' Ended structures may then be recoloured by their actions below, with the
                ' last match winning.
                If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                    'Si existe estructura original se muestra el color de importada o de la que la sustituye

                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EstructuraIdEstructuraOriginal) <> 0 Then
                        If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                            'Estructura importada
                            oNodotmp.ForeColor = Me.m_colorNodoEstructuraImportada
                        Else 'Si no esta importada
                            oNodotmp.ForeColor = Me.m_colorNodoEstructuraSustituyendoImportada
                        End If
                    End If
                Else
                    oNodotmp.ForeColor = Me.m_colorNodoEnvioCompleto
                End If

                'Hay que gestionar aquí el excluido
                dVAcciones = New DataView(dSetEstructura.Tables("AccionesEstructuraDocumental"))
                dVAcciones.RowFilter = "fecha_final is null and id_estructura = " & drowActual("id_estructura")

                'Se inicializa el atributo EstructurasIdsEstructurasAnteriores, por si hay que añadirlo
                sEstructurasAnteriores = Nothing
                ' This sizes the array to the number of open actions. With no actions it is an
                ' empty array, not Nothing.
                ReDim Preserve sEstructurasAnteriores(dVAcciones.Count - 1)

                'obtenemos la tabla de acciones del nodo Actual
                oDtTemporal = CrearTablaDatosAccionesNodoFichero()

                'Para los documentos se añade el título en el atributo TítuloAnterior
                For i = 0 To dVAcciones.Count - 1
                    sEstructurasAnteriores(i) = dVAcciones(i).Row("id_estructura_anterior")
                    ' En la tabla de acciones se añade la fila al datatable local ya creado de acciones de Nodo Fichero
                    AniadirFilaEnTablaDatosAccionesEstructura(oDtTemporal, dVAcciones(i).Row("id_estructura"), dVAcciones(i).Row("titulo"), dVAcciones(i).Row("titulo_anterior"), dVAcciones(i).Row("id_tipo_accion"), dVAcciones(i).Row("id_estructura_anterior"), dVAcciones(i).Row("id_estructura_original"), IIf(dVAcciones(i).Row("Fecha_Final") Is System.DBNull.Value, Nothing, dVAcciones(i).Row("Fecha_Final")), dVAcciones(i).Row("Ruta_Anterior"))

                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                        If Not drowActual("Fecha_Final") Is System.DBNull.Value Then
                            If dVAcciones(i).Row("id_tipo_accion") = TiposAcciones.Excluir Then
                                oNodotmp.ForeColor = Me.m_colorNodoEstructuraExcluida
                            ElseIf dVAcciones(i).Row("id_tipo_accion") = TiposAcciones.Sustituir Then
                                oNodotmp.ForeColor = Me.m_colorNodoEstructuraQueReemplazoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega
                            End If
                        End If
                    End If
                Next

                ' The actions table is stored only when there are open actions. Otherwise the
                ' attribute is Nothing, which the cross-tree selection code checks before
                ' reading rows.
                If Not dVAcciones Is Nothing AndAlso dVAcciones.Count > 0 Then AsignarAtributoANodo(oNodotmp, "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, False, GetType(DataTable), oDtTemporal) Else AsignarAtributoANodo(oNodotmp, "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, False, GetType(DataTable), Nothing)

                ' The same view is re-filtered to actions of other structures that replace
                ' this one. From here on, dVAcciones.Count counts those actions, not this
                ' structure's own.
                dVAcciones.RowFilter = "id_estructura_anterior = " & drowActual("id_estructura")
                For i = 0 To dVAcciones.Count - 1
                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                        If Not drowActual("Fecha_Final") Is System.DBNull.Value Then
                            If dVAcciones(i).Row("id_tipo_accion") = TiposAcciones.Sustituir Then
                                oNodotmp.ForeColor = Me.m_colorNodoEstructuraReemplazada
                            End If
                        End If
                    End If
                Next

                If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                    ' This case covers an ended structure that came from an original, was not
                    ' imported, and is not replaced by anything else.
                    If dVAcciones.Count = 0 AndAlso Not drowActual("Fecha_Final") Is System.DBNull.Value Then
                        If drowActual("id_estructura_original") > 0 And (drowActual("importada_version_procedencia") Is System.DBNull.Value OrElse drowActual("importada_version_procedencia") = 0) Then
                            oNodotmp.ForeColor = Me.m_colorNodoEstructuraQueReemplazoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega
                        End If
                    End If
                End If

                '  Graba el nuevo atributo EstructurasIdsEstructurasAnteriores con todos los idsEstructura anteriores al nodo actual
                AsignarAtributoANodo(oNodotmp, "EstructurasIdsEstructurasAnteriores", TipoAtributos.EstructurasIdsEstructurasAnteriores, False, GetType(String()), sEstructurasAnteriores)

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' This maps node type and status attributes to an index in ImageListIconos. Node types not
    ''' listed, such as DirectorioFaseTemporal, keep iIcono = 0, the folder icon.
    ''' </summary>
    Private Sub PonIconoSegunNodo(ByRef tNode As TreeNode)
        Dim dtAux As DataTable
        Dim iTipoDocu As Integer
        Dim iIcono As Integer
        Dim eFileFirmado As ComponentesDeServidor.Constantes.TiposFirma
        Dim eTipoNodo As TipoNodo
        Dim iVerificado As Integer
        Dim nValor As Object

        Try

            eTipoNodo = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo)

            Select Case eTipoNodo

                Case TipoNodo.Expediente
                    iIcono = EXPEDIENTE_INDEX

                Case TipoNodo.Carpeta
                    iIcono = CARPETA_INDEX

                Case TipoNodo.Directorio
                    'Estado de verificación de la documentación: -1 sin verificar, 0 KO, 1 OK
                    If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) Is Nothing Then
                        ' A missing Verificado attribute gives -1, the unverified icon.
                        ' Otherwise the boolean picks OK or KO.
                        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) Then
                            iVerificado = 1
                        Else
                            iVerificado = 0
                        End If
                    Else
                        iVerificado = -1
                    End If


                    iTipoDocu = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion)
                    Select Case iTipoDocu
                        Case TiposDocumentosDirectorio.Memoria
                            Select Case iVerificado
                                Case -1
                                    iIcono = MEMORIA_INDEX
                                Case 0
                                    iIcono = MEMORIA_VERIFICADO_KO_INDEX
                                Case 1
                                    iIcono = MEMORIA_VERIFICADO_OK_INDEX
                            End Select
                        Case TiposDocumentosDirectorio.Plano
                            Select Case iVerificado
                                Case -1
                                    iIcono = PLANO_INDEX
                                Case 0
                                    iIcono = PLANO_VERIFICADO_KO_INDEX
                                Case 1
                                    iIcono = PLANO_VERIFICADO_OK_INDEX
                            End Select

                        Case TiposDocumentosDirectorio.Presupuesto
                            Select Case iVerificado
                                Case -1
                                    iIcono = PRESUPUESTO_INDEX
                                Case 0
                                    iIcono = PRESUPUESTO_VERIFICADO_KO_INDEX
                                Case 1
                                    iIcono = PRESUPUESTO_VERIFICADO_OK_INDEX
                            End Select
                        Case TiposDocumentosDirectorio.Carpeta
                            iIcono = CARPETA_TORTAFEN
                        Case Else
                            iIcono = OTRO_DOCUMENTO_INDEX
                    End Select

                Case TipoNodo.Documento

                    'DOCUMENTOS
                    If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado) Is Nothing AndAlso ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado) Then
                        iIcono = DOCUMENTO_VISADO_INDEX
                        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Retirado) Then
                            If Not ComponentesDeServidor.Constantes.TORNERA Then
                                iIcono = 25
                            Else
                                iIcono = DOCUMENTO_RETIRADO_INDEX
                            End If
                        ElseIf ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PreparadoParaRetirar) Then
                            iIcono = DOCUMENTO_PREPARADOPARARETIRAR_INDEX
                        End If
                    Else
                        nValor = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EnvioCompleto)

                        ' EnvioCompleto is Integer on structure nodes but Boolean on document
                        ' nodes. CBool accepts either, and Nothing is treated as not sent.
                        If (Not nValor Is Nothing AndAlso CBool(nValor)) Then

                            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) Then
                                iIcono = DOCUMENTO_RETENIDO_ENVIO_CERRADO
                            ElseIf TORNERA And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) Then
                                'Documento retenido en el que se han corregido los documentos y está pendiente de aprobación técnica.
                                iIcono = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                            ElseIf TORNERA And Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) And Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) _
                            And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0 Then
                                'Documento modificado y corregido, queriendo decir, es un documento retenido en el cual se ha hecho una modificación de cliente tras descargar y subir los documentos.
                                iIcono = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                            Else
                                'El documento puede estar en cualquier estado que no sea visado
                                iIcono = DOCUMENTO_NO_EDITABLE
                            End If
                        Else
                            'Si está pendiente de modificación técnica se muestra como retenido, si no como editable
                            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) Then
                                iIcono = DOCUMENTO_RETENIDO_INDEX
                            Else
                                iIcono = DOCUMENTO_EDITABLE
                            End If
                        End If
                    End If

                Case TipoNodo.Fichero
                    'Representando un fichero
                    If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) Is Nothing Or ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then

                        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = TiposEstadoVerificado.Verificado Or _
                           ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                            iIcono = FICHERO_VERIFICADO_OK_INDEX

                        ElseIf ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = TiposEstadoVerificado.Revisado Then
                            iIcono = FICHERO_VERIFICADO_KO_INDEX

                        Else
                            iIcono = FICHERO_INDEX
                        End If
                    Else
                        iIcono = FICHERO_INDEX
                    End If


            End Select


            ' Both indexes are set so the icon does not change when the node is selected.
            tNode.ImageIndex = iIcono
            tNode.SelectedImageIndex = iIcono


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Only the documental group is stored. A Number holding nothing leaves the attribute
    ''' unset.
    ''' </summary>
    Private Sub AsignarAtributosTipoDirectorio(ByVal oNodoTmp As TreeNode, ByVal iIdDocumentacion As Integer, ByVal sIdGrupoDocumental As ServiceComponents.Number, ByVal iIdTipoDocumentoTitulo As Integer)
        Dim drAux() As DataRow

        Try
            ' Si no es nothing asignamos el grupo documental
            If Not sIdGrupoDocumental.IsNothing Then _
                AsignarAtributoANodo(oNodoTmp, "IdGrupoDocumental", TipoAtributos.EstructuraIdGrupoDocumental, False, GetType(Integer), sIdGrupoDocumental)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure	: ComprobarEsFicheroExcluido
    ' Purpose	: Indica si se está excluyendo un nodo por estructura o no.
    '---------------------------------------------------------------------------------------
    '
    Private Function ComprobarEsFicheroExcluido(ByVal dViewAccionesEstructuraDocumental As DataView) As Boolean
        ' This returns True when any open action in the view is an exclusion. An empty view
        ' gives False.
        Dim i As Integer
        Dim bExcluido As Boolean

        Try
            For i = 0 To dViewAccionesEstructuraDocumental.Count - 1
                If dViewAccionesEstructuraDocumental(i).Item("Fecha_Final") Is System.DBNull.Value Then
                    If dViewAccionesEstructuraDocumental(i).Row("id_tipo_accion") = TiposAcciones.Excluir Then
                        bExcluido = True
                    End If
                End If
            Next

            Return bExcluido

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    '-------------------------------------------------------------------------------------------------------
    ' Procedure:	bComprobarSiNoExisteCarpetasConIdDocumentacionDeUltimaVersionEnDocumentoYEliminar
    ' Descripcion: Comprueba recursivamente si en el Treeview del documento actual existen carpetas creadas 
    '   que contengan la misma documentación copiada y que esté en Estructura Original de la última Entrega(versión)
    '   Esto es porque si en la última entrega existe Documentación y se ve el Documento Actual seleccionado
    '   en modo No Trabajado, tiene que mostrar esalgamente las carpetas de la versión y en ellas no debe quedar 
    '   documentación, para ello hay que eliminar en el documento actual las carpetas de estructura original que estén
    '   copiadas en la última entrega. 
    ' Revision:	1
    '-------------------------------------------------------------------------------------------------------
    Private Function bComprobarSiNoExisteCarpetasConIdDocumentacionDeUltimaVersionEnDocumentoYEliminar(ByVal tNodeSeleccionado As TreeNode) As Boolean
        ' This walks the last-version tree. Every Directorio whose id_documentacion has no
        ' folder in TreeEstructura is removed. A Directorio is either kept whole or removed,
        ' and its contents are not examined.
        Dim ok As Boolean = True
        Dim iIdDocumentacion As Integer
        Dim iTipoNodo As Integer
        Dim nodox As TreeNode
        Dim nodoAux As TreeNode

        Try

            ' Si es una Carpeta: buscamos si en el treeview del docuemnto actual existen carpetas
            ' con el mismo id_documentacion, hay que hacer recursivo porque es posible que la carpeta
            ' esté dentro de otra carpeta padre y hay que recorrerlas todas recursivamente. 
            iTipoNodo = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo)
            If iTipoNodo = TipoNodo.Directorio Then

                iIdDocumentacion = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdDocumentacion)
                ' Comprobamos que en el árbol del documento actual no exista la carpeta de ese id_documentacion
                If bComprobarExisteCarpetasConIdDocumentacionEnTreeDocumentoActual(m_oFrm.TreeEstructura.Nodes(0), iIdDocumentacion) = False Then
                    ' Se borra el nodo del árbol de la última versión que no aparece en el documento actual debido
                    ' a que apunta a estructura original y se ha copiado.
                    tNodeSeleccionado.Remove()
                End If

            Else
                ' Si no es carpeta buscamos recursivamente entre los hijos de la tNodeSeleccionada y repetimos
                ' el proceso
                nodoAux = tNodeSeleccionado.FirstNode
                Do While ok AndAlso Not nodoAux Is Nothing
                    ' The next sibling is read before recursing, so removing nodox does not
                    ' break the walk over its siblings.
                    nodox = nodoAux

                    nodoAux = nodoAux.NextNode
                    ok = bComprobarSiNoExisteCarpetasConIdDocumentacionDeUltimaVersionEnDocumentoYEliminar(nodox)
                Loop
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        Return ok
    End Function

    '-------------------------------------------------------------------------------------------------------
    ' Procedure:	bComprobarExisteCarpetasConIdDocumentacionEnTreeDocumentoActual
    ' Descripcion: Comprueba recursiva si en el Treeview del documento actual existen carpetas creadas para
    '   determinado id_documentacion, hay que hacer recursivo porque es posible que la carpeta
    '   esté dentro de otra carpeta padre y hay que recorrerlas todas recursivamente.
    ' Revision:	1
    '-------------------------------------------------------------------------------------------------------
    Private Function bComprobarExisteCarpetasConIdDocumentacionEnTreeDocumentoActual(ByVal tNodeSeleccionado As TreeNode, ByVal iIdDocumentacion As Integer) As Boolean
        ' This returns True as soon as a Directorio with the given id_documentacion is found.
        ' On each path only the first Directorio met is compared, and its children are not
        ' searched.
        Dim ok As Boolean
        Dim iTipoNodo As Integer
        Dim nodoAux As TreeNode
        Dim nodox As TreeNode

        Try

            ' Si es una Carpeta, comprobamos que no exista la carpeta de este id_documentacion en el árbol del documento actual 
            iTipoNodo = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo)
            If iTipoNodo = TipoNodo.Directorio Then
                If ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdDocumentacion) = iIdDocumentacion Then
                    ok = True
                End If
            Else
                ' Si no es carpeta buscamos recursivamente entre los hijos de la nodox
                nodoAux = tNodeSeleccionado.FirstNode

                Do While Not ok AndAlso Not nodoAux Is Nothing
                    nodox = nodoAux
                    ok = bComprobarExisteCarpetasConIdDocumentacionEnTreeDocumentoActual(nodox, iIdDocumentacion)
                    nodoAux = nodoAux.NextNode
                Loop
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        Return ok
    End Function

    ''' <summary>
    ''' Crea un datatable base que se utilizará para los nodos del tipo Archivo para almacenar las acciones que realiza sobre el
    ''' </summary>
    Private Function CrearTablaDatosAccionesNodoFichero() As DataTable
        ' All columns are String except Fecha_Final, which is DateTime. Integers written into
        ' them are stored as text.
        Dim dtAux As DataTable

        Try
            'Se crea una nueva tabla virtual porque sino nos encontramos que al tener el mismo esquema hace una referencia
            '  a la tabla y posteriormente al borrar filas en ella borra filas en la original. 
            dtAux = New DataTable("AccionesEstructuras")
            dtAux.Columns.Add("Accion")
            dtAux.Columns.Add("Titulo_Anterior")
            dtAux.Columns.Add("Titulo")
            dtAux.Columns.Add("Id_Estructura")
            dtAux.Columns.Add("Id_Estructura_Anterior")
            dtAux.Columns.Add("Id_Tipo_Accion")
            dtAux.Columns.Add("Fecha_Final", Type.GetType("System.DateTime"))
            dtAux.Columns.Add("Id_Estructura_Original")
            dtAux.Columns.Add("Ruta_Anterior")
            Return dtAux

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block runs after the return value has been taken, so the caller
            ' still receives the table.
            dtAux = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Column names are written here with different case, for example "Id_Estructura_anterior".
    ''' DataTable column lookup falls back to a case-insensitive match, so the same columns are
    ''' filled.
    ''' </summary>
    Private Function AniadirFilaEnTablaDatosAccionesEstructura(ByRef dtAux As DataTable, ByVal iIdEstructura As Integer, ByVal sTitulo As String, ByVal sTituloAnterior As String, ByVal iIdTipoAccion As Byte, ByVal sEstructuraAnterior As String, ByVal iIdEstructuraOriginal As Integer, ByVal dtFechaFinal As DateTime, ByVal sRutaAnterior As String)
        Dim drNewRowTemp As DataRow
        Dim i As Integer

        Try
            'Añadir la acciones al DataTable
            drNewRowTemp = dtAux.NewRow
            drNewRowTemp("Id_Estructura") = iIdEstructura
            drNewRowTemp("Id_Estructura_anterior") = sEstructuraAnterior
            drNewRowTemp("Id_tipo_accion") = iIdTipoAccion
            drNewRowTemp("titulo") = sTitulo
            drNewRowTemp("titulo_anterior") = sTituloAnterior
            Select Case drNewRowTemp("Id_tipo_accion")
                Case TiposAcciones.Sustituir
                    ' Replacement rows get the localized "TextSustituyeA" label. Exclusion
                    ' rows get a fixed label and an empty Titulo.
                    drNewRowTemp("Accion") = " " & Resources.ResourcesPool.GetString("TextSustituyeA")
                Case TiposAcciones.Excluir
                    drNewRowTemp("Accion") = " Excluír"
                    drNewRowTemp("Titulo") = ""
            End Select
            ' A default DateTime (Nothing) is stored as DBNull, so open actions keep an empty
            ' Fecha_Final.
            drNewRowTemp("Fecha_Final") = IIf(dtFechaFinal.Equals(Nothing), System.DBNull.Value, dtFechaFinal)
            drNewRowTemp("Id_Estructura_Original") = iIdEstructuraOriginal
            drNewRowTemp("Ruta_anterior") = sRutaAnterior

            dtAux.Rows.Add(drNewRowTemp)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' This keeps only file nodes in the selection. In a multi-selection, a non-file node after
    ''' the first is removed and the node before it becomes current. The first node is kept. A
    ''' single non-file selection is cleared. The result is 1 when a non-file node was found and
    ''' 0 otherwise.
    ''' </summary>
    Friend Function ComprobarMultiSeleccion(ByVal oTree As MultiSelectTreeview) As Byte
        Dim i As Integer
        Dim oNodoX As TreeNode
        Dim bForeColorPadre As Object
        Dim iNodoPadre As Integer
        Dim iFasePadre As Integer
        Dim eTipoNodoPadre As TipoNodo
        Dim bNodoSelectedNuevo As Byte

        Try
            'seleccion múltiple puede ser de misma fase y de carpetas de documentacion
            If Not oTree.SelectedNodes Is Nothing AndAlso oTree.SelectedNodes.Count > 0 Then
                'Padre del primero como referencia
                bForeColorPadre = ObtenerValorAtributoEnNodo(oTree.SelectedNodes(0), TipoAtributos.ForeColor)
                iNodoPadre = ObtenerValorAtributoEnNodo(oTree.SelectedNodes(0), TipoAtributos.EstructuraIdEstructuraPadre)
                iFasePadre = ObtenerValorAtributoEnNodo(oTree.SelectedNodes(0), TipoAtributos.EstructuraIdFase)
                eTipoNodoPadre = ObtenerValorAtributoEnNodo(oTree.SelectedNodes(0), TipoAtributos.TipoNodo)

                If oTree.SelectedNodes.Count > 1 Then
                    For i = oTree.SelectedNodes.Count - 1 To 0 Step -1
                        'Si nodo seleccionado es un archivo se mantiene en la selección
                        If ObtenerValorAtributoEnNodo(oTree.SelectedNodes(i), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                        Else
                            bNodoSelectedNuevo = 1
                            If i > 0 Then
                                oTree.RemoveNodeInSelectedNodes(oTree.SelectedNodes(i))
                                oTree.SelectedNodeInSelectedNodes = oTree.SelectedNodes(i - 1)
                            End If
                        End If
                    Next i
                Else
                    If Not ObtenerValorAtributoEnNodo(oTree.SelectedNodes(0), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                        oTree.RemoveNodeInSelectedNodes(oTree.SelectedNodes(0))
                    End If
                End If
            End If

            Return bNodoSelectedNuevo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el Id de la estructura original si es distinto de nothing y > 0, sino devuelve el Id actual de estructura
    ''' </summary>
    ''' <param name="oTreeNode"></param>
    ''' <remarks></remarks>
    Private Function DameIdEstructuraOriginal(ByVal oTreeNode As TreeNode) As Integer
        ' A missing attribute reads as Nothing, which converts to 0. A missing original
        ' therefore also falls back to the node's own IdEstructura.
        Dim iIdEstructuraOriginal As Integer

        Try

            'Todos los Nodos menos los ficheros y directorios de la fase actual
            If Not ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstructuraIdEstructuraOriginal) Is System.DBNull.Value Then
                iIdEstructuraOriginal = ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstructuraIdEstructuraOriginal)
            End If
            If iIdEstructuraOriginal = 0 Then
                iIdEstructuraOriginal = ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstructuraIdEstructura)
            End If

            Return iIdEstructuraOriginal

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Selecciona y ejecuta ToggleNode de un nodo cuyo Id de estructura original es este
    ''' </summary>
    ''' <param name="oTree"></param>
    ''' <param name="oIdEstructuraOriginal"></param>
    ''' <remarks></remarks>
    Private Function BuscarYSeleccionarNodoEnTreePorIdEstructuraOriginal(ByVal oTree As MultiSelectTreeview, ByVal oIdEstructuraOriginal As Object) As System.Windows.Forms.TreeNode
        ' DBNull, Nothing and 0 skip the search and return Nothing. A match gets the
        ' implicated icon only as ImageIndex, so its selected icon is unchanged, and it is
        ' added to the tree's selection.
        Dim oNodo As TreeNode
        Try

            If Not oIdEstructuraOriginal Is System.DBNull.Value AndAlso oIdEstructuraOriginal <> 0 Then
                oNodo = BuscarNodoPorAtributo(oTree.Nodes(0), TipoAtributos.EstructuraIdEstructura, oIdEstructuraOriginal)
                If oNodo Is Nothing Then oNodo = BuscarNodoPorAtributo(oTree.Nodes(0), TipoAtributos.EstructuraIdEstructuraOriginal, oIdEstructuraOriginal)
                If Not oNodo Is Nothing Then
                    oNodo.ImageIndex = FICHERO_VERIFICADO_OK_IMPLICADO_INDEX
                    oTree.ToggleNode(oNodo, True)
                End If
            End If

            Return oNodo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only file nodes are reset, because only files receive implicated icons. Folders are
    ''' walked through but their icons are left alone.
    ''' </summary>
    Private Sub PonerIconoSegunNodoRecursivamente(ByVal tNodeActual As TreeNode)
        Dim i As Integer

        Try
            If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                PonIconoSegunNodo(tNodeActual)
            Else
                For i = 0 To tNodeActual.Nodes.Count - 1 Step 1
                    PonerIconoSegunNodoRecursivamente(tNodeActual.Nodes(i))
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Document nodes whose DocumentoDescargado is False are collapsed and their subtree is not
    ''' visited. Load calls ExpandAll on both trees afterwards, which expands them again.
    ''' </summary>
    Private Sub ExpandirNodosRecursivamente(ByVal tNodeActual As TreeNode)
        Dim i As Integer

        Try
            If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso _
            ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.DocumentoDescargado) = False Then
                tNodeActual.Collapse()
            Else
                tNodeActual.Expand()

                For i = 0 To tNodeActual.Nodes.Count - 1 Step 1
                    ExpandirNodosRecursivamente(tNodeActual.Nodes(i))
                Next
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Funciones para Atributos."

    ''' <summary>
    ''' A deselected node gets back the colour stored in its ForeColor attribute, unless it is
    ''' still selected. Selected nodes are drawn in HighlightText.
    ''' </summary>
    Friend Sub RepintaSeleccionados(ByVal oTreeView As MultiSelectTreeview)
        Dim oNodoX As TreeNode

        Dim oDeselected As TreeNode
        Try

            If Not oTreeView.DeSelectedNodes Is Nothing AndAlso oTreeView.DeSelectedNodes.Count > 0 Then
                'Se limpia el background del nodo deseleccionado
                For Each oDeselected In oTreeView.DeSelectedNodes

                    If Not oTreeView.SelectedNodes.Contains(oDeselected) Then
                        oDeselected.ForeColor = ObtenerValorAtributoEnNodo(oDeselected, TipoAtributos.ForeColor)
                    End If

                Next

            End If

            If Not oTreeView.SelectedNodes Is Nothing AndAlso oTreeView.SelectedNodes.Count > 0 Then
                For Each oNodoX In oTreeView.SelectedNodes
                    oNodoX.ForeColor = SystemColors.HighlightText
                Next
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Selecciona los nodos que contengan en un atributo un valor buscado.
    ''' </summary>
    ''' <param name="tNodeRaiz">Nodo raíz a partir del cual empieza a buscar</param>
    ''' <param name="iTipoAtributo">Tipo de atributo que busca</param>
    ''' <param name="oValor">Valor buscado en el atributo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function SeleccionarNodosSegunAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As Object
        Dim tNodeResult As TreeNode
        Dim iCont As Integer

        Try
            If m_bLanzarEvento Then
                tNodeResult = Nothing
                iCont = 0

                If Not (ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is Nothing OrElse ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is System.DBNull.Value) AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor Then

                Else

                    'Recorremos todos los nodos hijos hasta que encontremos el nodo con el valor buscado
                    Do While tNodeResult Is Nothing AndAlso iCont < tNodeRaiz.Nodes.Count
                        SeleccionarNodosSegunAtributo(tNodeRaiz.Nodes(iCont), iTipoAtributo, oValor)
                        iCont += 1
                    Loop

                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The node's Tag must be a Hashtable keyed by TipoAtributos. A missing node, Tag or key
    ''' returns Nothing rather than throwing.
    ''' </summary>
    Friend Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object
        Dim oHshAtributos As Hashtable
        Dim oAtributo As AtributoEstructuraDocumental
        Try
            If oNodo Is Nothing Then
                Return Nothing
            ElseIf oNodo.Tag Is Nothing Then
                Return Nothing
            Else
                oHshAtributos = oNodo.Tag

                If oHshAtributos.ContainsKey(iTipoAtributo) Then
                    oAtributo = oHshAtributos.Item(iTipoAtributo)

                    Return oAtributo.Valor
                Else
                    Return Nothing
                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Asigna valor de atributo para un nodo del treeview
    ''' </summary>
    ''' <param name="oNodo">Nodo</param>
    ''' <param name="sNombreAtributo">Nombre del atributo</param>
    ''' <param name="iTipoAtributo">Tipo del atributo</param>
    ''' <param name="bHeredable">True si el atributo puede ser hereadado en ramas de inferior nivel</param>
    ''' <param name="oTipoValor">Tipo de valor objeto a asignar. Se utilizará al leer atributos para convertirlos</param>
    ''' <param name="oValor">Valor del atributo</param>
    ''' <remarks></remarks>
    Friend Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, ByVal iTipoAtributo As TipoAtributos, ByVal bHeredable As Boolean, ByVal oTipoValor As Type, ByVal oValor As Object)
        ' This wraps the values in an AtributoEstructuraDocumental and delegates to the
        ' overload that handles inheritance.
        Dim oAtributo As New AtributoEstructuraDocumental

        Try
            With oAtributo
                .Nombre = sNombreAtributo
                .TipoDeAtributo = iTipoAtributo
                .TipoValor = oTipoValor
                .Heredable = bHeredable

                .Valor = oValor

            End With
            AsignarAtributoANodo(oAtributo, oNodo)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Asigna en nodo un objeto de atributo definido en un Estructura Documental
    ''' </summary>
    ''' <param name="oAtributo">Atributo a asignar</param>
    ''' <param name="oNodo">Nodo en el que se asigna</param>
    ''' <remarks>Si es una herencia, los nodos hijo duplican sus atributos, pero apuntan a los mismo valores, 
    ''' en caso de nuevos hijos presentarían la misma situación, heredarían los atributos del padre. </remarks>
    Friend Sub AsignarAtributoANodo(ByVal oAtributo As AtributoEstructuraDocumental, ByVal oNodo As TreeNode)
        ' This stores an attribute in the node's Tag. A heritable attribute is also pushed
        ' down to every existing child. When a node gets its first attribute, it first copies
        ' its parent's heritable attributes.
        Dim htAtributos As Hashtable
        Dim oAtributoTemp As AtributoEstructuraDocumental
        Dim i As Integer
        Dim oNodoTmp As TreeNode
        Dim oAtributoX As AtributoEstructuraDocumental
        Dim oHashTableTmp As Hashtable
        Dim ide As System.Collections.IDictionaryEnumerator
        Dim oNodoPadre As TreeNode

        Try
            'Se acceden a los atributos del nodo si existen
            htAtributos = CType(oNodo.Tag, Hashtable)

            If htAtributos Is Nothing Then
                'Hay que crear un nuevo HashTable y meterlo en el Tag del Nodo
                htAtributos = New Hashtable
                ' The Tag is set before the parent's attributes are copied. The recursive
                ' calls then find this table and do not try to inherit again.
                oNodo.Tag = htAtributos
                'Se meten todos los atributos del Padre si existen            
                oNodoPadre = oNodo.Parent

                If Not oNodoPadre Is Nothing Then
                    oHashTableTmp = CType(oNodoPadre.Tag, Hashtable)
                    If Not oHashTableTmp Is Nothing Then
                        ide = oHashTableTmp.GetEnumerator
                        ide.Reset()
                        Do While ide.MoveNext
                            oAtributoX = CType(oHashTableTmp.Item(ide.Key), AtributoEstructuraDocumental)
                            If oAtributoX.Heredable Then
                                ' That call writes only to this node and its children, so the
                                ' parent's table is not changed while it is being enumerated.
                                AsignarAtributoANodo(oAtributoX, oNodo)
                            End If
                        Loop
                    End If
                End If
            End If


            ' An existing entry of the same type is updated in place, so every reference
            ' already holding it sees the new values.
            If htAtributos.ContainsKey(oAtributo.TipoDeAtributo) Then
                'Si existe ya este tipo de atributo se reemplaza

                oAtributoTemp = CType(htAtributos.Item(oAtributo.TipoDeAtributo), AtributoEstructuraDocumental)


                'Se asume que nombre de atributo y tipo no cambian
                With oAtributoTemp
                    .Nombre = oAtributo.Nombre
                    .TipoDeAtributo = oAtributo.TipoDeAtributo
                    .TipoValor = oAtributo.TipoValor
                    .Heredable = oAtributo.Heredable
                    .Valor = oAtributo.Valor

                End With


            Else
                'se añade a la tabla de atributos
                htAtributos.Add(oAtributo.TipoDeAtributo, New AtributoEstructuraDocumental(oAtributo))

            End If

            ' Si el atributo es heredable se replica en los nodos hijo
            If oAtributo.Heredable Then
                For i = 0 To oNodo.Nodes.Count - 1
                    oNodoTmp = oNodo.Nodes(i)

                    AsignarAtributoANodo(oAtributo, oNodoTmp)
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Busca el primer nodo que tiene un atributo determinado con un valor determinado en el 
    '  arbol a partir de un nodo raiz dado (No busca por Tipo sino por propiedad.) y recursivamente
    Friend Function BuscarNodoPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As TreeNode
        ' This is a depth-first search that returns the first node, in pre-order, whose
        ' attribute equals oValor. Nodes where the attribute is Nothing or DBNull never match.
        Dim tNodeResult As TreeNode
        Dim iCont As Integer

        Try
            tNodeResult = Nothing
            iCont = 0

            If Not (ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is Nothing OrElse ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is System.DBNull.Value) AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor Then
                tNodeResult = tNodeRaiz

            Else
                Do While tNodeResult Is Nothing AndAlso iCont < tNodeRaiz.Nodes.Count
                    tNodeResult = BuscarNodoPorAtributo(tNodeRaiz.Nodes(iCont), iTipoAtributo, oValor)
                    iCont += 1
                Loop
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return tNodeResult
    End Function

    ''' <summary>
    ''' This marks every file in the subtree whose DataTable attribute has a row with oValor in
    ''' sColumna. It toggles matches in TreeEstructura, so it is only meant for that tree.
    ''' Imported files get the implicated OK icon and other files the implicated icon.
    ''' </summary>
    Friend Function BuscarYSeleccionarNodosPorValorColumnaEnAtributoDeTipoDataTable(ByVal tNodeActual As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal sColumna As String, ByVal oValor As Object)
        Dim iCont As Integer
        Dim bNodoEncontrado As Boolean
        Dim eTipoNodo As TipoNodo
        Dim oNodo As TreeNode
        Dim dtTemporal As DataTable
        Dim drRow As DataRow
        Dim tNodeResult As TreeNode

        Try

            tNodeResult = Nothing
            iCont = 0
            eTipoNodo = ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo)

            'Si el nodo es de tipo fichero, se obtiene el dataTable
            If eTipoNodo = TipoNodo.Fichero AndAlso Not ObtenerValorAtributoEnNodo(tNodeActual, iTipoAtributo) Is Nothing Then
                dtTemporal = ObtenerValorAtributoEnNodo(tNodeActual, iTipoAtributo)
                'Recorremos el dataTable y buscamos si existe la fila con el valor buscado en la columna indicada
                For Each drRow In dtTemporal.Rows
                    If drRow.Item(sColumna) = oValor Then

                        If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                            tNodeActual.ImageIndex = FICHERO_VERIFICADO_OK_IMPLICADO_INDEX
                        Else
                            tNodeActual.ImageIndex = FICHERO_IMPLICADO_INDEX
                        End If

                        m_oFrm.TreeEstructura.ToggleNode(tNodeActual, True)
                        ' One matching row is enough. The remaining rows of this file are not
                        ' checked.
                        Exit For
                    End If
                Next
            Else
                ' Si el nodo es una carpeta , recorremos los hijos del nodo tNodeActual
                oNodo = tNodeActual.FirstNode
                Do While Not oNodo Is Nothing
                    bNodoEncontrado = BuscarYSeleccionarNodosPorValorColumnaEnAtributoDeTipoDataTable(oNodo, iTipoAtributo, sColumna, oValor)
                    oNodo = oNodo.NextNode
                Loop

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return tNodeResult
    End Function

    '''--------------------------------------------------------------------------------
    ''' <summary>
    '''     Busca todos los nodos que tiene un atributo determinado con un valor determinado en el arbol a partir de un nodo raiz dado.
    ''' </summary>
    ''' <param name="tNodeRaiz"></param>
    ''' <param name="iTipoAtributo"></param>
    ''' <param name="oValor"></param>
    '''--------------------------------------------------------------------------------
    Friend Function BuscarNodosPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As TreeNode()
        ' This returns at most one node per direct child of tNodeRaiz: the first match inside
        ' each child's subtree. The root itself is not tested. With no match the result is
        ' Nothing, not an empty array.
        Dim tNodeResult() As TreeNode
        Dim i As Integer
        Dim iCont As Integer
        Dim tNodeTemporal As TreeNode

        Try
            tNodeResult = Nothing
            iCont = 0

            Do While iCont < tNodeRaiz.Nodes.Count
                tNodeTemporal = BuscarNodoPorAtributo(tNodeRaiz.Nodes(iCont), iTipoAtributo, oValor)

                If Not tNodeTemporal Is Nothing Then
                    ReDim Preserve tNodeResult(i)
                    tNodeResult(i) = tNodeTemporal
                    i += 1
                End If

                iCont += 1
            Loop

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return tNodeResult
    End Function

    ''' <summary>
    ''' Both attributes must match on the same node. A missing attribute reads as Nothing, which
    ''' compares equal only to 0 or an empty value.
    ''' </summary>
    Friend Function BuscarNodoPorAtributos(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo1 As TipoAtributos, ByVal iTipoAtributo2 As TipoAtributos, ByVal oValor1 As Object, ByVal oValor2 As Object) As TreeNode
        Dim tNodeResult As TreeNode
        Dim iCont As Integer

        Try
            tNodeResult = Nothing
            iCont = 0

            If ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo1) = oValor1 AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo2) = oValor2 Then
                tNodeResult = tNodeRaiz
            Else
                Do While tNodeResult Is Nothing AndAlso iCont < tNodeRaiz.Nodes.Count
                    tNodeResult = BuscarNodoPorAtributos(tNodeRaiz.Nodes(iCont), iTipoAtributo1, iTipoAtributo2, oValor1, oValor2)
                    iCont += 1
                Loop
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return tNodeResult
    End Function

#End Region

End Class
