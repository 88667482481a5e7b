Imports System.Configuration
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.FilterGroup
Imports Generic.DataManager.DataManager
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Optimization.Monitorizable
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.GestionEconomica


Public Class UcExploradorExpedientes
    Inherits WinUserControl
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IColorChanged


#Region " Enumerados "

    ''' <summary>
    ''' Values are explicit, so inserting a member does not shift the others. Keep them unique.
    ''' </summary>
    Enum TipoNodo
        Expediente = 0
        Carpeta = 1
        Documento = 2
        Entrega = 3
        Directorio = 4
        Archivo = 5
        DatosTecnicos = 6
        DatosEconomicos = 7
        Incidencias = 8
        EstructuraDocumental = 9
        EstructuraDocumentalArchivos = 10
        Avisos = 11
        Aviso = 12
        Documentacion = 13
        ArchivoDocumentacion = 14
        ExpedienteEncargante = 15
        ExpedienteTitulo = 16
        ExpedienteUbicacion = 17
        Colegiado = 18
    End Enum

    ''' <summary>
    ''' Values are explicit, so inserting a member does not shift the others. Keep them unique (IdExpedienteDigital is IdExpediente's other name, and the names below MDICode.DatosTecnicosYDocumentoNuevo reads).
    ''' </summary>
    Enum TipoAtributos
        TipoNodo = 0
        Foco = 1
        IdExpediente = 2
        ExpedienteCodigo = 3
        ExpedienteCodigoEstudio = 4
        ExpedienteCodigoArchivo = 5
        IdCarpeta = 6
        IdDocumento = 7
        DocumentoCodigo = 8
        IdTipoTrabajo = 9
        IdTipoDocumentoTitulo = 10
        Formato = 11
        EnvioCompleto = 12
        IdObjetoUnicoWorkflow = 13
        IdDelegacionTramite = 14
        DocumentoDescargado = 15
        PendienteModificacionTecnica = 16
        Visado = 17
        PreparadoParaRetirar = 18
        Retirado = 19
        PendienteAprobadoTecnico = 20
        Baremado = 21
        DatosEconomicosIntroducidos = 22
        Incidencias = 23
        FechaCorrecion = 24
        FechaEntrada = 25
        EstructuraCreada = 26
        EstructuraIdEstructura = 27
        EstructuraIdTipoEstructura = 28
        EstructuraIdEstructuraPadre = 29
        EstructuraIdDocumentacion = 30
        EstructuraTitulo = 31
        EstructuraPrivado = 32
        Entrega = 33
        ArchivoIdArchivo = 34
        ArchivoTipo = 35
        ArchivoEstatusInformatico = 36
        ArchivoEstatusAdm = 37
        ArchivoEstatusVerificado = 38
        ArchivoEntrada = 39
        ArchivoRutaCliente = 40
        ArchivoRutaServidor = 41
        ArchivoFormato = 42
        ArchivoValidacion = 43
        ArchivoIdElementoFirmado = 44
        ArchivoIdCliente = 45
        ArchivoSubirAServidor = 46
        Verificado = 47
        FirmasDigitales = 48
        IdCertificadosDeFirmaActuales = 49
        IdCertificadosDeFirmaTotales = 50
        ArchivoRutaInvalida = 51
        ArchivoNoSellable = 52
        AvisosDescargados = 53
        AvisosEconomicosDescargados = 54
        AvisosIncidenciasDescargados = 55
        IdAviso = 56
        Destinatario = 57
        sSerie = 58
        sCanal = 59
        iCanal = 60
        Mensaje = 61
        DocumentacionNumero = 62
        DocumentacionArchivosDescargados = 63
        DocumentacionArchivoNombre = 64
        GrupoDocumentalId = 65
        TipoDocumento = 66
        ' The case file's id under the name TorneRa's main window reads: the attribute IdExpediente holds.
        IdExpedienteDigital = IdExpediente
        RequiereVisado = 68
        DocumentoCerradoPorTramitador = 69
        Descripcion = 70
        RequiereVisadoresto = 71
        ExisteCalculo = 72
        ColgAportaciones = 73
        ' The names TorneRa's main window reads on a document's section node (MDICode.DatosTecnicosYDocumentoNuevo, as 023 FormExplorador reads the
        ' same node): the case file, the format, the title and the processing office the node holds.
        IdTipoExpediente = IdExpediente
        NumeroCopias = Formato
        IdTrabajo = IdTipoDocumentoTitulo
        IdTipoDocumento = IdDelegacionTramite
        FechaDeAltaVersion = 78
        IdDelegacionTramiteVisadoEnCurso = 79
    End Enum

    ''' <summary>
    ''' Stored in Byte fields. Only these two values have a meaning.
    ''' </summary>
    Enum TiposModo
        Expedientes = 0
        GestionVisado = 1
        TiposDocumento = 2
    End Enum

    Enum TiposExplorador
        Mdi = 0
        Flotante = 1
    End Enum

    Enum TiposInfoDoc
        DatosTecnicos = 0
        Incidencias = 1
        DatosEconomicos = 2
        EstructuraDocumental = 3
    End Enum

#End Region


#Region " Eventos "

    Public Event TreeViewDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event TreeViewDocsDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ButtonImagenCerrarClick()
    Public Event ButtonImagenDesacoplaAcoplaExploradorClick()
    Public Event TreeViewKeyDown(sender As Object, e As KeyEventArgs)
    Public Event TreeViewDocsKeyDown(sender As Object, e As KeyEventArgs)

#End Region


#Region " Definiciones KeyCode "

    Private WithEvents m_frmCode As UcExploradorExpedientesCode


#End Region


#Region " Propiedades "
    ''' <summary>
    ''' Gate for the AfterSelect and reviewer combo handlers. While False, selection and
    ''' reviewer changes made by code do not reach the code object's handlers. It starts False,
    ''' so nothing reacts until InicializarExploradorExpedientes ends. Every public method here
    ''' clears it and sets it True again in Finally, so a nested call turns it back on early. A
    ''' caller that needs it off must clear it again after such a call.
    ''' </summary>
    Friend m_blanzarevento As Boolean
    Friend m_bActivo As Boolean
    Private m_bDocExpandido As Boolean
    Private m_bExpExpandido As Boolean

    Private m_iModo As Byte
    Private m_iTipoExplorador As Byte

#End Region


#Region "New"
    ''' <summary>
    ''' The code object receives this control and is created after InitializeComponent, so the
    ''' controls already exist when it is built. m_blanzarevento stays False until
    ''' InicializarExploradorExpedientes.
    ''' </summary>
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        m_frmCode = New UcExploradorExpedientesCode(Me)
        m_bActivo = True

        ' Asignación de keys idioma.
        SetResourceKeys()

    End Sub
#End Region


#Region " Propiedades "

    Public Property Activo() As Boolean
        Get
            ' While False, every mouse and key handler here does nothing. The public methods
            ' still run.
            Return m_bActivo
        End Get
        Set(value As Boolean)
            m_bActivo = value
        End Set
    End Property

    ''' <summary>
    ''' Operaciones que se realizan sobre el explorador,o sobre los datos del expediente
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Modo() As Byte
        Get
            ' Holds a TiposModo value as a Byte, and nothing checks the range.
            ' ColapsarExplorador, LimpiarExplorador and ChangeLanguage treat every value other
            ' than Expedientes as GestionVisado. Setting it does not change the controls;
            ' ControlesSegunModo does that.
            Return m_iModo
        End Get
        Set(ByVal Value As Byte)
            m_iModo = Value
        End Set
    End Property


    ''' <summary>
    ''' Tipo de explorador
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TipoExplorador() As Byte
        Get
            ' Holds a TiposExplorador value as a Byte; nothing in this class reads it.
            Return m_iTipoExplorador
        End Get
        Set(ByVal Value As Byte)
            m_iTipoExplorador = Value
        End Set
    End Property

#End Region


#Region "Procedimientos Publicos"

    ''' <summary>
    ''' Inicializa todos los filtros, limpia las treevies y carga todos 
    ''' los expedientes del usuario que cumplan los mismos.
    '''  Solo se utiliza al crear el control
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InicializarExploradorExpedientes()
        ' A LogSavedException marks an error that is already logged and is rethrown as is. Any
        ' other error is logged once and replaced by a LogSavedException. The other public
        ' methods follow the same pattern.
        Try
            'Desactivamos el evento que hay asignado a la seleccion de los nodos
            m_blanzarevento = False


            m_frmCode.InicializarControl()

            'Activamos el evento que hay asignado a la seleccion de los nodos
            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try

    End Sub

    ''' <summary>
    ''' Importar el contenido del Explorador Tortafen al de Tramites. Usado cuando modificamos un expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ImportaContenidoDeExploradorTortafen(UcExploradorExpOriginal As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes)
        Try
            Dim oNodoRaizMdi As System.Windows.Forms.TreeNode
            Dim oNuevoNodoExplorador As System.Windows.Forms.TreeNode
            Dim j As Integer

            ' The mode is Expedientes during initialisation. It is replaced by the source
            ' panel's mode only after the filters have been copied.
            m_iModo = TiposModo.Expedientes
            Me.InicializarExploradorExpedientes()

            'Guardamos los valores de los filtros del expediente original
            Me.InicializarFiltros(UcExploradorExpOriginal.WinTextBoxCodExp.Text, UcExploradorExpOriginal.WinDateTimePickerFechaEntradaI.Checked, UcExploradorExpOriginal.WinDateTimePickerFechaEntradaI.Value, CInt(UcExploradorExpOriginal.cboVisadores.SelectedValue))

            'Establecer el modo del explorador de trabajos
            Me.m_iModo = UcExploradorExpOriginal.Modo

            Me.ControlesSegunModo(UcExploradorExpOriginal.Modo)


            'Cargar desde la raiz los trabajos o documentos	
            Me.TreeView.Nodes.Clear()
            Me.TreeViewDocs.Nodes.Clear()

            ' Cleared again here because InicializarExploradorExpedientes and
            ' InicializarFiltros above both leave it True. Adding the copied nodes and
            ' restoring the selection must not run the AfterSelect handlers.
            Me.m_blanzarevento = False

            For j = 0 To UcExploradorExpOriginal.TreeView.Nodes.Count - 1
                oNodoRaizMdi = UcExploradorExpOriginal.TreeView.Nodes(j)
                ' Clone copies the node together with its subtree. Selection belongs to the
                ' tree and not to the node, so the copy is not selected here until
                ' CompruebaNodoExpandido restores it.
                oNuevoNodoExplorador = CType(oNodoRaizMdi.Clone, System.Windows.Forms.TreeNode)
                Me.TreeView.Nodes.Add(oNuevoNodoExplorador)

                CompruebaNodoExpandido(oNodoRaizMdi, oNuevoNodoExplorador, Me.TreeView)
            Next

            For j = 0 To UcExploradorExpOriginal.TreeViewDocs.Nodes.Count - 1
                oNodoRaizMdi = UcExploradorExpOriginal.TreeViewDocs.Nodes(j)
                oNuevoNodoExplorador = CType(oNodoRaizMdi.Clone, System.Windows.Forms.TreeNode)
                Me.TreeViewDocs.Nodes.Add(oNuevoNodoExplorador)

                CompruebaNodoExpandido(oNodoRaizMdi, oNuevoNodoExplorador, Me.TreeViewDocs)
            Next

            Me.m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_blanzarevento = True
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el valor de un determinado atributo del nodo activo en el arbol
    ''' </summary>
    ''' <param name="oNodo">Nodo del que se obtiene el atributo</param>
    ''' <param name="iTipoAtributo">Tipo de atributo que se quiere obtener</param>
    ''' <returns>Valor del atributo</returns>
    ''' <remarks></remarks>
    Public Function ObtenerValorAtributoEnNodo(ByVal oNodo As System.Windows.Forms.TreeNode, ByVal iTipoAtributo As UcExploradorExpedientes.TipoAtributos) As Object
        Try

            Return m_frmCode.ObtenerValorAtributoEnNodo(oNodo, iTipoAtributo)

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub ControlesSegunModo(ByVal iModo As Byte)
        Try

            m_frmCode.ControlesSegunModo(iModo)
            Me.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Colapsar todos los nodos del explorador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ColapsarExplorador()
        Try

            Dim nodoActual As System.Windows.Forms.TreeNode

            ' Any mode other than Expedientes collapses the documents tree. Only root nodes
            ' are visited. BeginUpdate and EndUpdate keep the tree from repainting once per
            ' node.
            If Me.m_iModo = UcExploradorExpedientes.TiposModo.Expedientes Then
                Me.TreeView.BeginUpdate()

                For Each nodoActual In Me.TreeView.Nodes
                    nodoActual.Collapse()
                Next
                Me.TreeView.EndUpdate()


            Else
                Me.TreeViewDocs.BeginUpdate()


                For Each nodoActual In Me.TreeViewDocs.Nodes
                    nodoActual.Collapse()
                Next
                Me.TreeViewDocs.EndUpdate()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#Region " Limpiar Explorador "

    ''' <summary>
    ''' Proceso de limpiado de los filtros del explorador
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LimpiarExplorador()
        Try

            m_blanzarevento = False

            ' In the TORNERA build, clearing only collapses the trees; filters and
            ' nodes are kept.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If (Me.m_iModo = TiposModo.Expedientes) Then
                    Me.TreeView.Nodes.Clear()

                    Me.WinTextBoxCodExp.Text = ""
                    Me.WinTextBoxCodExp.Focus()

                    ' Inside this branch TORNERA is False, so the placeholder node
                    ' with id -1 needs three things: the user's delegation differs from
                    ' CodDelegacionDigital, the user can edit that delegation, and the user
                    ' may change document states.
                    If ComponentesDeServidor.Constantes.TORNERA OrElse (ConfigurationSettings.AppSettings.Get("CodDelegacionDigital") <> EstadoDeUsuario.CodigoDelegacion AndAlso PermisosUsuario.TienePermisosEdicionDelegacion(EstadoDeUsuario.CodigoDelegacion) AndAlso PermisosUsuario.TienePermisosPara(Funcionalidades.EdicionRegistro)) Then
                        m_frmCode.InsertaExpedienteEnTreeView(-1, ResourcesPool.GetString("TextNuevoExpediente"), "")
                    End If

                Else
                    Me.TreeViewDocs.Nodes.Clear()

                    Me.WinTextBoxCodExp.Text = ""

                    ' These assignments run with the flag off, so the combo's change handler
                    ' does not reload. The single reload is the Refrescar call below.
                    Me.cboVisadores.SelectedValue = EstadoDeUsuario.IdEntidadUsuario
                    ' The start date goes back the number of days in
                    ' PeriodoVisualizacionGestionVisado. With 30, the picker shows the moment
                    ' 30 days before now, time of day included. A non-numeric setting throws
                    ' here and is logged.
                    Me.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-CDbl(ConfigurationSettings.AppSettings.Item("PeriodoVisualizacionGestionVisado")))

                    Me.Refresh()

                    m_frmCode.Refrescar()
                End If
            Else
                ColapsarExplorador()
            End If

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try

    End Sub
#End Region
#End Region

#Region "Funciones USADAS por TORTAFEN para ACTUALIZAR SOLO UN EXPEDIENTE O UN DOC"

    ''' <summary>
    ''' Actualiza los datos mostrados de un expediente en el explorador de expedientes
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente a actualizar</param>
    ''' <param name="sCodExp">Codigo del expediente a actualizar</param>
    ''' <param name="dSetExpediente">Dataset con el expediente a actualizar</param>
    ''' <remarks></remarks>
    Public Sub ActualizaExpedienteEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)
        Try

            ' The flag is off while the code object changes nodes, so selections it makes do
            ' not run the AfterSelect handlers.
            m_blanzarevento = False

            'Actualizamos los datos del expediente, independientemente de que se muestre en el explorador de expedientes o en el de docs.
            m_frmCode.ActualizaExpedienteEnExploradorDeExpedientes(iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente)


            m_blanzarevento = True


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los datos mostrados de un expediente en el explorador de expedientes
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente a actualizar</param>
    ''' <param name="sCodExp">Codigo del expediente a actualizar</param>
    ''' <param name="dSetExpediente">Dataset con el expediente a actualizar</param>
    ''' <remarks></remarks>
    Public Sub ActualizaEstructuraDocumentalEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)
        Try

            m_blanzarevento = False

            'Actualizamos los datos del expediente, independientemente de que se muestre en el explorador de expedientes o en el de docs.
            m_frmCode.ActualizaEstructuraDocumentalEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sCodExp, sCodExpArchivo, dSetExpediente)

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los datos mostrados de un documento en el explorador
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente a actualizar</param>
    ''' <param name="iIdDocumento">Identificador del documento a actualizar</param>
    ''' <param name="sCodExp">Codigo del expediente a actualizar</param>
    ''' <param name="dSetDocumento">Dataset con el documento tecnicoa actualizar</param>
    ''' <remarks></remarks>
    Public Sub ActualizaDocumentoEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetDocumento As DataSet)
        Try

            m_blanzarevento = False

            'Actualizamos los datos del documento, independientemente de que se muestre en el explorador de expedientes o en el de docs.
            m_frmCode.ActualizaDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sCodExp, sCodExpArchivo, dSetDocumento)

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

    ''' <summary>
    ''' Seleccionar un determinado nodo en el treeview de docs
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <remarks></remarks>
    Public Sub FocalizaNodoDeDocumentoEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal iTipoNodoInfo As UcExploradorExpedientes.TipoAtributos)
        Try
            ' The node is selected with the flag off, so the AfterSelect work does not run for
            ' this selection.
            m_blanzarevento = False

            'Actualizamos los datos del documento,
            'independientemente de que se muestre en el explorador de expedientes o en el de docs.
            m_frmCode.FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sCodExp, iTipoNodoInfo)

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

    ''' <summary>
    ''' Eliminamos del explorador el nodo que contiene el expediente identificado por sCodExp
    ''' </summary>
    ''' <param name="sCodExp">Codigo del expediente a eliminar</param>
    ''' <remarks></remarks>
    Public Sub EliminaExpedienteEnExploradorDeExpedientes(ByVal sCodExp As String)
        Try

            m_blanzarevento = False

            'Buscamos el expediente en el explorador de expedientes y lo eliminamos si esta en el explorador de expedientes
            m_frmCode.BuscarYBorrarNodoDeExpediente(sCodExp)

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

    ''' <summary>
    ''' Eliminamos del explorador el nodo que contiene el expediente identificado por sCodExp
    ''' </summary>
    ''' <param name="sCodExp">Codigo del documento a eliminar</param>
    ''' <remarks></remarks>
    Public Sub EliminaDocumentoEnExploradorDeExpedientes(ByVal sCodExp As String, ByVal iIdDocumento As Integer)
        Try

            m_blanzarevento = False

            'Buscamos el expediente en el explorador de expedientes y lo eliminamos si esta en el explorador de expedientes
            m_frmCode.BuscarYBorrarNodoDeDocumento(sCodExp, iIdDocumento)

            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

#End Region


#Region " Refrescar "

    Public Sub Refrescar()
        ' Unlike the other public methods, errors are shown to the user here instead of
        ' rethrown, so callers never get an exception from this method.
        Try

            Me.Cursor = Cursors.WaitCursor
            Me.m_blanzarevento = False


            m_frmCode.Refrescar()

            Me.m_blanzarevento = True


        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
            Me.m_blanzarevento = True
        End Try

    End Sub
#End Region

#Region "Control de Eventos"

#Region "TreeView"

#Region "Doble click"

    Private Sub treeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.DoubleClick
        Try
            'comprueba que el control esta activo
            If (m_bActivo) Then
                m_blanzarevento = False

                ' The code object's work runs before the event is raised, so subscribers see
                ' its result. The flag stays off for both steps.
                m_frmCode.treeView_DoubleClick(sender, e)

                RaiseEvent TreeViewDoubleClick(sender, e)

                m_blanzarevento = True

            End If

        Catch exCritica As LogSavedException
            ' Event handlers end here: errors are shown, not rethrown. A LogSavedException is
            ' already logged, so it is only shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Finally
            m_blanzarevento = True
        End Try
    End Sub

#End Region


    Private Sub treeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewDocs.DoubleClick
        Try
            'comprueba que el control esta activo
            If (m_bActivo) Then
                m_blanzarevento = False

                m_frmCode.treeViewDocs_DoubleClick(sender, e)

                RaiseEvent TreeViewDocsDoubleClick(sender, e)

                m_blanzarevento = True

            End If
        Catch exCritica As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Finally
            m_blanzarevento = True
        End Try
    End Sub

#Region "Seleccion de un nodo hijo"

    Private Sub treeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        Try
            ' Selections made by this control's own methods arrive with the flag off and are
            ' ignored here.
            If m_blanzarevento And m_bActivo Then
                Me.SuspendLayout()
                m_frmCode.treeView_AfterSelect(sender, e)
                Me.ResumeLayout()
            End If

        Catch exCritica As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub


    Private Sub treeViewDocs_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDocs.AfterSelect
        Try
            If m_blanzarevento And m_bActivo Then
                Me.SuspendLayout()
                m_frmCode.treeViewDocs_AfterSelect(sender, e)
                Me.ResumeLayout()
            End If
        Catch exCritica As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region
#Region "INICIO DE FUNCION PARA LA UTILIDAD DE GESTION DE VISADO"

    Private Sub cboVisadores_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboVisadores.SelectedValueChanged
        Try

            ' Reloads on each reviewer change made by the user. Assignments from
            ' LimpiarExplorador and InicializarFiltros happen with the flag off and are
            ' ignored. Unlike the refresh button, the flag stays on while this reload runs.
            If Me.m_blanzarevento And m_bActivo Then

                Me.Cursor = Cursors.WaitCursor

                m_frmCode.Refrescar()

            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


#End Region
#Region "Botones"

    Private Sub WinPictureRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureRefrescar.Click
        Try
            If m_bActivo Then
                Me.Cursor = Cursors.WaitCursor

                ' Selections made during the reload are ignored by the AfterSelect handlers.
                m_blanzarevento = False
                m_frmCode.Refrescar()
                m_blanzarevento = True

            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
            m_blanzarevento = True
        End Try
    End Sub

#End Region

    Private Sub WinTextBoxCodExp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinTextBoxCodExp.KeyDown
        Try
            If m_bActivo Then
                ' The flag stays off for the whole key handling and is set again in Finally,
                ' even when the control is inactive.
                m_blanzarevento = False

                m_frmCode.WinTextBoxCodExp_KeyDown(sender, e)

            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_blanzarevento = True
        End Try

    End Sub


    Private Sub TreeView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TreeView.KeyDown
        Try
            If m_bActivo Then
                ' Enter toggles expansion and then does the same work as a double click. It
                ' raises TreeViewKeyDown, not TreeViewDoubleClick. Other keys are ignored.
                ' Unlike the double-click path, m_blanzarevento is left as it is.
                If e.KeyCode = Keys.Enter Then
                    m_frmCode.m_MenuExpandirContraer_Click(sender, e)
                    m_frmCode.treeView_DoubleClick(sender, e)

                    RaiseEvent TreeViewKeyDown(sender, e)
                End If
            End If
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub TreeViewDocs_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TreeViewDocs.KeyDown
        Try
            If m_bActivo Then
                If e.KeyCode = Keys.Enter Then
                    m_frmCode.m_MenuExpandirContraer_Click(sender, e)
                    m_frmCode.treeViewDocs_DoubleClick(sender, e)

                    RaiseEvent TreeViewDocsKeyDown(sender, e)
                End If
            End If
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Cambiar al modo de expedientes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WinPictureNuevoExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureNuevoExp.Click
        Try
            If m_bActivo Then
                Me.m_iModo = TiposModo.Expedientes

                ' Establecer el foco para los accesos directos	
                Me.WinTextBoxCodExp.Focus()

                ' Calls the code object directly, so the wrapper's error handling and refresh
                ' are skipped. The Refresh below takes the place of the latter.
                m_frmCode.ControlesSegunModo(Me.m_iModo)

                Me.Refresh()
            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WinPictureNuevoDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureNuevoDoc.Click
        Try
            If m_bActivo Then
                Me.m_iModo = TiposModo.GestionVisado
                Me.ControlesSegunModo(Me.m_iModo)

                'Ver si posicionandome sobre el treeview de documentos, no tengo los documentos del explorador de expedientes
                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' In the TORNERA build, the documents tree is reloaded on every
                    ' switch to it. This goes through the refresh button handler, which also
                    ' honours Activo.
                    WinPictureRefrescar_Click(sender, e)
                End If
                Me.Refresh()

            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinPictureLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureLimpiar.Click
        Try
            If m_bActivo Then
                Call LimpiarExplorador()
            End If

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WinPictureContraer_Click(sender As System.Object, e As System.EventArgs) Handles WinPictureContraer.Click
        Try
            If m_bActivo Then
                ColapsarExplorador()
            End If
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CERRAR EXPLORADOR
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonClosePanelExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClosePanelExp.Click
        Try
            If Me.m_bActivo Then

                'Que vuelva a la posicion normal
                RaiseEvent ButtonImagenCerrarClick()
            End If

        Catch ex As LogSavedException
            ' The close, floating and fields buttons rethrow instead of showing the error, so
            ' the error goes to whatever raised the Click.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' MOSTRAR COLUMNAS CAMPOS
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonVerCamposExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonVerCampos.Click
        Try
            If Me.m_bActivo Then
                m_frmCode.ButtonVerCamposExp_Click()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' MOSTRAR EXPLORADOR FLOTANTE
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonShoExpFlotantePanelExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonShowPanelExpFlotante.Click
        Try
            If Me.m_bActivo Then
                'Cambiar de modo a flotante, lo que provocará un cambio de modo flotante y de visados
                RaiseEvent ButtonImagenDesacoplaAcoplaExploradorClick()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


#Region "Funciones privadas"

    '''------------------------------------------------------------------------------------------		
    ''' Procedimiento: CompruebaNodoExpandido
    ''' <summary>
    ''' CompruebaNodoExpandido
    ''' </summary>
    ''' <param name="oNodoMdi">Nodo desde el que partir a mirar si esta expandido</param>		
    '''---------------------------------------------------------------------------------------------	
    Private Sub CompruebaNodoExpandido(ByVal oNodoMdi As System.Windows.Forms.TreeNode, ByRef oNodoExp As System.Windows.Forms.TreeNode, ByRef TreeView As Gui.Forms.WinTreeView)
        ' The TreeView parameter hides the member of the same name; it is the tree that
        ' receives the selection. Errors are shown here and not rethrown, so a failing branch
        ' does not stop the copy of the remaining roots.
        Try
            Dim oNodoFirst As System.Windows.Forms.TreeNode
            Dim oNodoFirstExpl As System.Windows.Forms.TreeNode
            Dim i As Integer

            If oNodoMdi.IsSelected Then
                TreeView.SelectedNode = oNodoExp
            End If

            If oNodoMdi.IsExpanded Then
                oNodoExp.Expand()

                ' Children are paired by index. This holds only while the copy has the same
                ' children, in the same order, as the source. Only expanded branches are
                ' visited, so a selected node under a collapsed parent is not reselected in
                ' the copy.
                For i = 0 To oNodoMdi.Nodes.Count - 1
                    oNodoFirstExpl = oNodoExp.Nodes(i)
                    oNodoFirst = oNodoMdi.Nodes(i)

                    CompruebaNodoExpandido(oNodoFirst, oNodoFirstExpl, TreeView)
                Next
            End If
        Catch exCritica As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exCritica.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa los filtros de codigo expediente, fecha
    ''' </summary>
    ''' <param name="sTextBoxCodigo">Variable con el valor para Expedientes</param>
    ''' <remarks></remarks>
    Private Sub InicializarFiltros(ByVal sTextBoxCodigo As String, ByVal bCheckFechaEntrada As Boolean, ByVal sdtFiltroFechaEntrada As String, ByVal iIdVisador As Integer)
        Try
            'Desactivamos el evento que hay asignado a la seleccion de los nodos
            m_blanzarevento = False


            ' -1 means no reviewer and clears the combo. Any other id is assigned as it is.
            If iIdVisador <> -1 Then
                Me.cboVisadores.SelectedValue = iIdVisador
            Else
                Me.cboVisadores.SelectedValue = Nothing

            End If

            ' The date arrives as a string and is converted back to a date on assignment.
            Me.WinDateTimePickerFechaEntradaI.Value = sdtFiltroFechaEntrada
            ' Checked is set after Value. With the check box shown, Checked off leaves the
            ' date filter unused.
            Me.WinDateTimePickerFechaEntradaI.Checked = bCheckFechaEntrada
            Me.WinTextBoxCodExp.Text = sTextBoxCodigo

            'Activamos el evento que hay asignado a la seleccion de los nodos
            m_blanzarevento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_blanzarevento = True
        End Try
    End Sub

#End Region


#Region "Funciones idioma"

    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Called from the constructor, so the keys are in place before any language change.
        Me.WinPictureNuevoDoc.ResourceKeyForImage = "imgIconoDocumentoBmp"
        Me.WinPictureNuevoExp.ResourceKeyForImage = "imgIconoExpediente"
        Me.WinPictureContraer.ResourceKeyForImage = "imgContraer"
        Me.LabelTitulo.ResourceKeyForText = "TextExploradorExpedientes"
        Me.WinPictureRefrescar.ResourceKeyForImage = "imgRefrescar"
        Me.WinPictureLimpiar.ResourceKeyForImage = "imgIconoExploradorExpedientes"


        Me.TreeView.ResourceKeyForText = "TextVacio"
        Me.TreeViewDocs.ResourceKeyForText = "TextVacio"

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The title depends on the mode and the build. Any mode other than Expedientes
            ' gets the review title, or the latest-documents title in the TORNERA
            ' build.
            If Me.m_iModo = UcExploradorExpedientes.TiposModo.Expedientes Then
                Me.LabelTitulo.Text = ResourcesPool.GetString("TextExploradorExpedientes")
            Else
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    Me.LabelTitulo.Text = ResourcesPool.GetString("TextExploradorGestionVisado")
                Else
                    Me.LabelTitulo.Text = ResourcesPool.GetString("TextUltimosDocumentos")
                End If

            End If
        Catch exCritica As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exCritica.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


#Region "IColorChanged"

#Region "Propiedades a implementar"
    ''' <summary>
    ''' Only stored; nothing in this class reads it.
    ''' </summary>
    Private m_AllowChangeColor As Boolean
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch exCritica As LogSavedException
                Throw exCritica

            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value

            Catch exCritica As LogSavedException
                Throw exCritica

            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex, value)
                Throw New LogSavedException

            End Try
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Cambia el color del fonde de la capa
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ChangeColor() Implements Gui.Forms.IColorChanged.ChangeColor
        Try

            ' Same colour as the lower end of the OnPaint gradient.
            Me.BackColor = Utilities.ColorStringToRGB("219,233,242")

            Dim oControl As Control
            ' Only direct children are visited. Disposed ones are skipped, and controls
            ' without IColorChanged keep their colour.
            For Each oControl In Controls

                'Si puede cambiar el color hacerlo. En caso contrario no hacer nada
                If GetType(IColorChanged).IsInstanceOfType(oControl) Then

                    If Not oControl.IsDisposed Then
                        CType(oControl, IColorChanged).ChangeColor()
                    End If
                Else

                End If

            Next

            Me.LabelTitulo.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)


            'Refrescar el formulario
            Me.Refresh()

        Catch exCritica As LogSavedException
            Throw exCritica
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Paints a vertical gradient band 15 pixels high, from y 20 to 35, across the full width,
    ''' just under the 21-pixel title panel. It runs from the user's form colour to 219,233,242,
    ''' the same value ChangeColor uses for the background. MyBase.OnPaint is not called, so
    ''' this control's Paint event is not raised. Drawing errors are ignored, so painting never
    ''' throws.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim rect As Rectangle
        Dim topGradientBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim g As System.Drawing.Graphics
        Try
            g = Me.CreateGraphics
            'Crea el grdiente en la parte superior
            rect = New Rectangle(0, 20, Me.Width, 15)
            topGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(rect, Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm), Utilities.ColorStringToRGB("219,233,242"), System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            g.FillRectangle(topGradientBrush, rect)
        Catch

        Finally
            rect = Nothing
            If topGradientBrush IsNot Nothing Then topGradientBrush.Dispose()
            topGradientBrush = Nothing
            If g IsNot Nothing Then g.Dispose()
            g = Nothing
        End Try
    End Sub

#End Region

End Class
