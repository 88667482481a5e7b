' Drives a form for entering incidences against one document of an expediente. It builds a tree of
' incidence groups from cached database queries, hands the selected node to the catalog control,
' and relays saves, filters, language switches and navigation to the form's two user controls. The
' constructor picks the catalog language and type. The form's Load handler then calls OnLoad,
' which fills the icons, loads the document's incidences, builds the tree and selects its first
' root. Each node's Tag holds a path of short names joined by ">>", then "@" and the group id, and
' later code parses it. m_bEjecutaAfter gates TreeGrupos_AfterSelect so that selections made by
' code during rebuilds do not reload catalog pages.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes

Imports System.Text


''' <summary>
''' Every handler passes an existing LogSavedException through untouched. It logs any other
''' exception remotely and replaces it with a new LogSavedException, so each failure is logged once
''' inside this class.
''' </summary>
Class FormIncidenciasDocumentoNuevoCode

  ''' <summary>
  ''' These are values of Id_Tipo_Relacion in Tipos_Incidencias_Relaciones. GetConsultaGrupos uses
  ''' TipoTrabajo and TipoTitulo to keep only groups linked both to the document's work type and to
  ''' its title type.
  ''' </summary>
  Private Enum Relacion
    TipoTrabajo = 1
    TipoTitulo = 2
    TipoCarpeta = 3
    TipoArchivo = 4
  End Enum

  Private Enum TipoTrabajo
    Edificacion = 1
    Urbanismo = 2
    OtrosTrabajos = 3
    Ebss = 4
  End Enum

  ''' <summary>
  ''' Fixed group ids in Tipos_Incidencias_Grupos_Tmp. Comunes heads the common branch of the
  ''' filtered tree, and Edificacion_Documentacion and Edificacion_Baremacion are hung under the
  ''' Edificacion root by AñadeNodosIncidenciasComunesEdificacion.
  ''' </summary>
  Private Enum Grupos
    Comunes = 0
    Edificacion = 1
    Urbanismo = 2
    OtrosTrabajos = 3
    Ebss = 45
    Edificacion_Documentacion = 6
    Edificacion_Baremacion = 7
  End Enum

  ''' <summary>
  ''' These language ids are passed as gi.Id_Idioma in the localized queries and held in
  ''' m_iIdiomaIncidencias. MenuCambiarLenguaCatalogo flips between exactly these two values.
  ''' </summary>
  Private Enum Idiomas
    Castellano = 1
    Gallego = 2
  End Enum

  ''' <summary>
  ''' Indexes into ImageListIconosGrupos. They are valid only because InicializarImageList adds the
  ''' bitmaps in the order of oArrayRecursosImagenes.
  ''' </summary>
  Private Enum Imagenes
    Nodo_Collapse = 0
    Nodo_Expand = 1
    Retiene = 2
  End Enum

  ''' <summary>
  ''' Names given to the DataTables filled in local DataSets. TABLA_TIPOS_INCIDENCIAS_GRUPOS is also
  ''' the table name for every group query result, including child lists and single group names.
  ''' </summary>
  Private Const TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS As String = "Tipos_Documentos_Trabajos_Grupos"
  Private Const TABLA_TIPOS_DOCUMENTOS_TITULOS As String = "Tipos_Documentos_Titulos"
  Private Const TABLA_TIPOS_INCIDENCIAS_GRUPOS As String = "Tipos_Incidencias_Grupos_Tmp"
  Private Const TABLA_TIPOS_INCIDENCIAS_RELACIONES As String = "Tipos_Incidencias_Relaciones"

  Private Const VALOR_NO_VALIDO As Integer = -1
  ''' <summary>
  ''' Stored in m_iIdTipoTitulo when the document has no title row. RellenarTreeGruposIncidencias
  ''' then switches to the full catalog.
  ''' </summary>
  Private Const ID_DOCUMENTO_ANTIGUO As Integer = -99
  ''' <summary>
  ''' Joins path segments in node Tags. ExpandirTresNiveles splits on its first character only, so
  ''' each "&gt;&gt;" produces an empty piece between two names.
  ''' </summary>
  Private Const SEPARADOR_GRUPOS As String = ">>"

  ''' <summary>
  ''' The position of each key here is the image index used for nodes.
  ''' </summary>
  Private oArrayRecursosImagenes() As String = {"imgIconoCarpeta", "imgcarpetaabierta", "imgIconoDocumentoRetenido"}

  ''' <summary>
  ''' The form whose controls every member reads and writes; it is set once in the constructor.
  ''' </summary>
  Private m_frm As FormIncidenciasDocumentoNuevo
  ''' <summary>
  ''' Holds the groups related to the document's work type and title. GetDataSetGrupos disposes and
  ''' replaces it on each filtered tree fill.
  ''' </summary>
  Private m_dSetGrupos As DataSet
  ''' <summary>
  ''' Holds the top-level groups for the full catalog, replaced by GetDataSetGruposPadre on each
  ''' full fill.
  ''' </summary>
  Private m_dSetGruposPadre As DataSet

  Private m_iIdExpediente As Integer
  Private m_iIdDocumento As Integer
  ''' <summary>
  ''' The last UI language applied by ChangeLanguage. Comparing it with ResourcesPool.ActualLanguage
  ''' avoids rebuilding the tree when nothing changed.
  ''' </summary>
  Private m_iCurrentLanguage As Integer
  ''' <summary>
  ''' The language of the incidence catalog, which can differ from the UI language. For example, the
  ''' constructor forces Castellano when the document has enabled entries.
  ''' </summary>
  Private m_iIdiomaIncidencias As Integer
  Private m_bLenguajeCargado As Boolean
  ''' <summary>
  ''' Gate for TreeGrupos_AfterSelect. It is cleared around selections made by code so that
  ''' rebuilding or resetting the tree neither reloads a catalog page nor swaps node icons.
  ''' </summary>
  Private m_bEjecutaAfter As Boolean
  ''' <summary>
  ''' Filled by GetDataSetGrupos from the document. RellenarTreeGruposIncidencias uses it to choose
  ''' which root group to add.
  ''' </summary>
  Private m_iIdTipoTrabajo As Integer
  Private m_sTipoTrabajo As String
  ''' <summary>
  ''' The document's title type, or ID_DOCUMENTO_ANTIGUO when it has none. It is also passed to
  ''' GuardarIncidencias and ComprobarMarcadoDocumento.
  ''' </summary>
  Private m_iIdTipoTitulo As Integer
  Private m_sTipoTitulo As String
  ''' <summary>
  ''' True while the tree shows every top-level group rather than the tree filtered for the
  ''' document. QuitarFiltro and ChangeLanguage decide which tree to rebuild from it.
  ''' </summary>
  Private m_bCatalogoCompleto As Boolean = False
  ''' <summary>
  ''' Set at the end of OnLoad. Before that, ChangeLanguage only records the language and does not
  ''' touch the tree.
  ''' </summary>
  Private m_bFormLoad As Boolean
  ''' <summary>
  ''' State of the F8 toggle: True after ExpandirContraerArbol left the whole tree expanded, and
  ''' False once it has been cut back by ExpandirTresNiveles.
  ''' </summary>
  Private m_bArbolExpandido As Boolean
  ''' <summary>
  ''' The node currently showing the open icon. AfterSelect resets its icon before marking the new
  ''' node, so it must never be Nothing once the gate is open.
  ''' </summary>
  Private m_tNodeAnterior As TreeNode
  ''' <summary>
  ''' Set after the administrative review is stored, so later ConfirmarRevAdm calls on this form do
  ''' nothing.
  ''' </summary>
  Private m_bRevisadoAdministrativo As Boolean

  ''' <summary>
  ''' Raised with a newly built form for the host to display; this class never shows those forms
  ''' itself. Every call here passes True as bTieneHijos.
  ''' </summary>
  Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

  ''' <summary>
  ''' Binds form controls to resource keys instead of literal texts. The tree and the reviewer label
  ''' start with the TextVacio key.
  ''' </summary>
  Friend Sub SetResourceKeys()
    Try
      m_frm.ResourceKeyForText = "TextDocIncidencias"

      m_frm.treeGrupos.ResourceKeyForText = "TextVacio"
      m_frm.btnAceptar.ResourceKeyForText = "TextAceptar"
      m_frm.btnCancelar.ResourceKeyForText = "TextCancelar"
      m_frm.pictureConfirmacionAdm.ResourceKeyForImage = "ImgConfirmado"
      m_frm.labelUsuarioRevisorAdm.ResourceKeyForText = "TextVacio"

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub 'SetResourceKeys

  ''' <summary>
  ''' Runs only when the UI language differs from the last one applied, or when m_bLenguajeCargado
  ''' is False. After load, node texts come from language-specific queries, so it rebuilds whichever
  ''' tree is showing, full or filtered. It reapplies the three-level view unless the user had
  ''' expanded everything, then aligns the catalog language.
  ''' </summary>
  Friend Sub ChangeLanguage()
    Dim tNode_Grupo As TreeNode

    Try
      If m_iCurrentLanguage <> ResourcesPool.ActualLanguage Or m_bLenguajeCargado = False Then
        m_iCurrentLanguage = ResourcesPool.ActualLanguage

        If m_bFormLoad Then

          m_frm.treeGrupos.BeginUpdate()
          If m_bCatalogoCompleto Then
            RellenarTreeGruposIncidenciasCompleto()
          Else
            RellenarTreeGruposIncidencias()
          End If
          m_frm.treeGrupos.ExpandAll()
          If m_bArbolExpandido = False Then
            ExpandirTresNiveles(m_frm.treeGrupos.Nodes.Item(0))
          End If
          m_frm.treeGrupos.EndUpdate()

          m_frm.UcIncidenciasDocumento.ListViewIncidencias.SuspendLayout()
          ' MenuCambiarLenguaCatalogo flips the catalog language only when this UI language
          ' differs from it. For example, catalog 1 with UI now 2 becomes 2, while catalog 2 with
          ' UI 2 stays as it is.
          MenuCambiarLenguaCatalogo(ResourcesPool.ActualLanguage)
          m_frm.UcIncidenciasDocumento.ListViewIncidencias.ResumeLayout()
        End If

        m_bLenguajeCargado = True
      End If

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub 'ChangeLanguage

  ''' <summary>
  ''' Runs before the form loads and fixes only the catalog language and the incidence type. The
  ''' tree and catalog are built later by OnLoad.
  ''' </summary>
  Friend Sub New(ByVal frm As FormIncidenciasDocumentoNuevo, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
    Try
      m_frm = frm
      m_iIdExpediente = iIdExpediente
      m_iIdDocumento = iIdDocumento
      m_bLenguajeCargado = True

      ' When the document has enabled entries, the catalog starts in Castellano whatever the UI
      ' language. Otherwise it follows ResourcesPool.ActualLanguage. A language outside the two
      ' Idiomas values still reaches the catalog but ticks neither menu item.
      If HayHabilitadosEnDocumento() Then
        m_iIdiomaIncidencias = Idiomas.Castellano
        m_frm.WinMenuCastellano.PictureVisible = True
        m_frm.UcCatalogoIncidencias.Idioma = 1
      Else
        m_iIdiomaIncidencias = ResourcesPool.ActualLanguage
        Select Case m_iIdiomaIncidencias
          Case Idiomas.Castellano
            m_frm.WinMenuCastellano.PictureVisible = True
          Case Idiomas.Gallego
            m_frm.WinMenuGallego.PictureVisible = True
        End Select
        m_frm.UcCatalogoIncidencias.Idioma = ResourcesPool.ActualLanguage
      End If


      ' Outside TORNERA mode, a user without either Visado or VisadoADM starts on type 2, the
      ' value MenuCambiarTipoIncidencias pairs with WinMenuTipoAdministrativas. Everyone else, and
      ' every TORNERA session, starts on type 3, which is paired with WinMenuTipoTodas.
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
        Dim oPermisos As New SolteVan.EvlaRex.Seguridad.Permisos(EstadoDeUsuario.UsuarioConectado)

        If Not oPermisos.TienePermisosPara(Permisos.Funcionalidades.Visado) AndAlso _
                Not (oPermisos.TienePermisosPara(Permisos.Funcionalidades.VisadoADM)) Then

          m_frm.UcCatalogoIncidencias.Tipo = 2
          m_frm.WinMenuTipoAdministrativas.PictureVisible = True
          m_frm.WinMenuTipoTecnicas.PictureVisible = False
          m_frm.WinMenuTipoTodas.PictureVisible = False
        Else
          m_frm.UcCatalogoIncidencias.Tipo = 3
        End If

      Else
        m_frm.UcCatalogoIncidencias.Tipo = 3
      End If


    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub 'New

  ''' <summary>
  ''' Shared by the first load and MenuRefrescar, so it rebuilds the icons, the document list, the
  ''' tree and the catalog from scratch. The image list is filled before the tree is bound to it.
  ''' The document's incidences are loaded before CargarCatalogoIncidencias reads
  ''' IncidenciasGuardadasActivas to mark catalog entries.
  ''' </summary>
  Private Sub OnLoad()
    Dim tNode_Grupo As TreeNode
    Dim dtDireccion As DataTable

    Try
      InicializarImageList()

      ' Drops any per-node images so the tree uses only the freshly filled image list.
      m_frm.treeGrupos.NodeImages = Nothing
      m_frm.treeGrupos.ImageList = m_frm.ImageListIconosGrupos

      m_frm.UcIncidenciasDocumento.Carga(m_iIdExpediente, m_iIdDocumento)

      m_frm.treeGrupos.BeginUpdate()
      RellenarTreeGruposIncidencias()
      ' In TORNERA mode the tree is left as built, without ExpandAll and without the three-level
      ' cut.
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then m_frm.treeGrupos.ExpandAll()
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then ExpandirTresNiveles(m_frm.treeGrupos.Nodes.Item(0))

      CargarCatalogoIncidencias()
      ' m_tNodeAnterior is primed with the first root before that root is selected with the gate
      ' open, so TreeGrupos_AfterSelect has a previous node whose icon it can reset.
      m_frm.treeGrupos.SelectedNode = Nothing
      m_bEjecutaAfter = True
      m_tNodeAnterior = m_frm.treeGrupos.Nodes(0)
      m_frm.treeGrupos.SelectedNode = m_frm.treeGrupos.Nodes(0)

      m_frm.treeGrupos.EndUpdate()

      ' TORNERA mode skips the processing-state query and disables both buttons instead.
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
        DameInfoControlesTramitacion()
      Else
        m_frm.btnAceptar.Enabled = False
        m_frm.btnCancelar.Enabled = False
      End If
      m_bFormLoad = True

      'Deshabilitamos los controles en caso de que no tenga permisos
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
        ' Accept is also disabled when the user may not edit the delegation handling the
        ' procedure. key_Click repeats this check because Ctrl+G bypasses the button.
        If Not (Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frm.m_iIdDelegacionTramite)) Then m_frm.btnAceptar.Enabled = False
      End If

      m_frm.treeGrupos.Refresh()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    Finally
      dtDireccion = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Handler for the form's Load. After OnLoad it records the language as applied and the tree as
  ''' not fully expanded, so the first F8 press expands everything.
  ''' </summary>
  Friend Sub FormIncidenciasDocumentoNuevo_Load()
    Try
      OnLoad()
      m_bLenguajeCargado = True
      m_bArbolExpandido = False
      m_frm.treeGrupos.Refresh()
      m_frm.Refresh()
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Does nothing while m_bEjecutaAfter is False. Otherwise it drops any active search filter, but
  ''' only in the filtered view, because with the full catalog QuitarFiltro would rebuild the tree.
  ''' It then moves the open icon from the previous node to the selected one and loads that node's
  ''' catalog page.
  ''' </summary>
  Friend Sub TreeGrupos_AfterSelect()

    Try
      If m_bEjecutaAfter Then
        ' An enabled WinMenuDesactivarFiltro is the only record of an active search filter or full
        ' catalog.
        If m_frm.WinMenuDesactivarFiltro.Enabled And Not (m_bCatalogoCompleto) Then QuitarFiltro()

        m_tNodeAnterior.ImageIndex = Imagenes.Nodo_Collapse
        m_tNodeAnterior.SelectedImageIndex = Imagenes.Nodo_Collapse

        Dim tNode_Grupo As TreeNode = m_frm.treeGrupos.SelectedNode
        tNode_Grupo.ImageIndex = Imagenes.Nodo_Expand
        tNode_Grupo.SelectedImageIndex = Imagenes.Nodo_Expand

        m_tNodeAnterior = tNode_Grupo
        m_frm.UcCatalogoIncidencias.ActualizaPagina(tNode_Grupo)
        m_frm.UcIncidenciasDocumento.HabilitarBotones(False)

      End If

      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Saves the document's incidences under the current title type. It then re-marks the catalog
  ''' with the resulting active set so both panels show the same state.
  ''' </summary>
  Friend Sub btnAceptar_Click()
    Try
      m_frm.UcIncidenciasDocumento.GuardarIncidencias(m_iIdTipoTitulo)
      m_frm.UcCatalogoIncidencias.MarcarIncidencias(m_frm.UcIncidenciasDocumento.IncidenciasGuardadasActivas)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Only repaints the tree and disables the document list buttons; no data is reloaded.
  ''' </summary>
  Friend Sub btnIncidencias_Click()
    Dim tNode_Grupo As TreeNode

    Try
      m_frm.treeGrupos.Refresh()
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Forwards the editor's values unchanged to the document list. bNueva and iRetiene are
  ''' interpreted there, not here.
  ''' </summary>
  Friend Sub btnEditorIncidenciasAceptar_Click(ByVal iIdIncidencia As Integer, ByVal sTipoIncidencia As String, ByVal sTextoIncidencia As String, ByVal bNueva As Boolean, ByVal iRetiene As Integer)

    Try

      m_frm.UcIncidenciasDocumento.AñadirIncidencia(iIdIncidencia, sTipoIncidencia, sTextoIncidencia, bNueva, iRetiene)
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  Friend Sub btnEditorIncidenciasCancelar_Click()
    Try
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Flags the form as closing through this handler before Close runs. With unsaved changes the
  ''' user may save first; answering No closes without saving and without ComprobarMarcadoDocumento.
  ''' With no changes, the document's marking is checked against the title type. The form closes in
  ''' every branch.
  ''' </summary>
  Friend Sub btnCancelar_Click()
    Try
      m_frm.m_bCierraDirectamente = True

      If (m_frm.UcIncidenciasDocumento.HayCambiosSenGardar) Then
        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextIncidenciasSinGrabar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then btnAceptar_Click()
      Else
        m_frm.UcIncidenciasDocumento.ComprobarMarcadoDocumento(m_iIdTipoTitulo)
      End If
      m_frm.Close()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Offers to save pending changes. It then resets the menus and m_bCatalogoCompleto to the
  ''' filtered default before OnLoad rebuilds the tree, so RellenarTreeGruposIncidencias is used
  ''' even if the full catalog was showing.
  ''' </summary>
  Friend Sub MenuRefrescar()
    Try
      If m_frm.UcIncidenciasDocumento.HayCambiosSenGardar Then
        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextIncidenciasSinGrabar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then btnAceptar_Click()
      End If

      m_frm.WinMenuActivarFiltro.Enabled = True
      m_frm.WinMenuActivarFiltroPorGrupo.Enabled = True
      m_frm.WinMenuDesactivarFiltro.Enabled = False
      m_frm.WinMenuVerCatalogoCompleto.Enabled = True
      m_bCatalogoCompleto = False

      OnLoad()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' When the catalog search finds results, only the remove-filter menu stays enabled. With no
  ''' results, a message quoting the search text appears, but only if text was entered, and the
  ''' menus are left unchanged.
  ''' </summary>
  Friend Sub BuscarIncidencias()
    Try
      If m_frm.UcCatalogoIncidencias.BuscarIncidencias Then
        m_frm.WinMenuDesactivarFiltro.Enabled = True
        m_frm.WinMenuActivarFiltro.Enabled = False
        m_frm.WinMenuActivarFiltroPorGrupo.Enabled = False
      Else
        If m_frm.UcCatalogoIncidencias.TextoBusqueda <> "" Then WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBusquedaSinResultados") + "  """ + m_frm.UcCatalogoIncidencias.TextoBusqueda + """")
      End If
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Same menu handling as BuscarIncidencias, but driven by the catalog control's
  ''' BuscarIncidenciasPorGrupo.
  ''' </summary>
  Friend Sub BuscarIncidenciasPorGrupo()
    Try
      If m_frm.UcCatalogoIncidencias.BuscarIncidenciasPorGrupo Then
        m_frm.WinMenuDesactivarFiltro.Enabled = True
        m_frm.WinMenuActivarFiltro.Enabled = False
        m_frm.WinMenuActivarFiltroPorGrupo.Enabled = False
      Else
        If m_frm.UcCatalogoIncidencias.TextoBusqueda <> "" Then WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBusquedaSinResultados") + "  """ + m_frm.UcCatalogoIncidencias.TextoBusqueda + """")
      End If
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Returns to the filtered default view. If the full catalog is showing, the filtered tree is
  ''' rebuilt with the AfterSelect gate closed, so selection changes during the rebuild load no
  ''' catalog page, and the three-level cut is reapplied. In both cases the catalog filter is then
  ''' cleared and the search menus are re-enabled.
  ''' </summary>
  Friend Sub QuitarFiltro()

    Try
      If m_bCatalogoCompleto Then
        m_bEjecutaAfter = False

        RellenarTreeGruposIncidencias()
        m_frm.treeGrupos.ExpandAll()

        ExpandirTresNiveles(m_frm.treeGrupos.Nodes.Item(0))
        m_bEjecutaAfter = True
        m_bCatalogoCompleto = False
        m_frm.treeGrupos.Refresh()
      End If

      m_frm.UcCatalogoIncidencias.QuitarFiltro()

      m_frm.WinMenuDesactivarFiltro.Enabled = False
      m_frm.WinMenuVerCatalogoCompleto.Enabled = True
      m_frm.WinMenuActivarFiltro.Enabled = True
      m_frm.WinMenuActivarFiltroPorGrupo.Enabled = True
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' The full-catalog flag is set before filling, so ChangeLanguage and AfterSelect see the new
  ''' state. The root is selected with the gate closed, and the catalog is loaded directly through
  ''' CargarCatalogo with the saved active incidences instead of through AfterSelect. The
  ''' remove-filter menu stays enabled as the way back, handled by QuitarFiltro through
  ''' m_bCatalogoCompleto.
  ''' </summary>
  Friend Sub VerCatalogoCompleto()
    Dim aIdGrupos As New ArrayList

    Try
      m_bCatalogoCompleto = True
      RellenarTreeGruposIncidenciasCompleto()
      m_bEjecutaAfter = False
      m_frm.treeGrupos.SelectedNode = m_frm.treeGrupos.Nodes(0)
      m_bEjecutaAfter = True

      m_frm.UcCatalogoIncidencias.CargarCatalogo(m_frm.treeGrupos.SelectedNode, m_frm.UcIncidenciasDocumento.IncidenciasGuardadasActivas)

      m_frm.treeGrupos.ExpandAll()
      ExpandirTresNiveles(m_frm.treeGrupos.Nodes.Item(0))

      m_frm.WinMenuDesactivarFiltro.Enabled = True
      m_frm.WinMenuVerCatalogoCompleto.Enabled = False
      m_frm.WinMenuActivarFiltro.Enabled = True
      m_frm.WinMenuActivarFiltroPorGrupo.Enabled = True
      m_bArbolExpandido = False
      m_frm.treeGrupos.Refresh()
      m_frm.Refresh()
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Runs the document list's shortcut entry. key_Click reaches it through F4, outside TORNERA mode
  ''' only.
  ''' </summary>
  Friend Sub GuardarRapido()
    Try
      m_frm.UcIncidenciasDocumento.IntroducirShortcut()
      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Ctrl+F3 must be tested before F3 because KeyCode ignores modifiers, so Ctrl+F3 would otherwise
  ''' run the search instead of clearing the filter. Ctrl+G and Ctrl+V compare the full KeyData, so
  ''' a plain G or V falls through. F4, Ctrl+G and Ctrl+V do nothing in TORNERA mode, and Ctrl+G
  ''' also needs edit permission on the delegation.
  ''' </summary>
  Friend Sub key_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Try
      If e.KeyData = (Keys.Control Or Keys.F3) Then
        QuitarFiltro()
      ElseIf e.KeyCode = Keys.F3 Then
        BuscarIncidencias()
      ElseIf e.KeyCode = Keys.F4 Then
        If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then GuardarRapido()
      ElseIf e.KeyCode = Keys.F6 Then
        m_frm.UcCatalogoIncidencias.MostrarPaginaAnterior()
      ElseIf e.KeyCode = Keys.F7 Then
        m_frm.UcCatalogoIncidencias.MostrarPaginaSiguiente()
      ElseIf e.KeyCode = Keys.F1 Then
        m_frm.UcIncidenciasDocumento.ZoomListView()
      ElseIf e.KeyData = (Keys.Control Or Keys.G) Then
        If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) AndAlso Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frm.m_iIdDelegacionTramite) Then btnAceptar_Click()
      ElseIf e.KeyData = (Keys.Control Or Keys.V) Then
        If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then MenuVisar()
      ElseIf e.KeyCode = Keys.F8 Then
        ExpandirContraerArbol()
      End If
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Builds the manual notices form for this document with the Incidencia series and the Colegiados
  ''' receivers, and hands it to the host through FormShow.
  ''' </summary>
  Friend Sub GestionarAvisosManuales()
    Try

      Dim frm As WinForm = New FormAvisosManuales(m_frm.CodigoDocumento, m_iIdExpediente, m_iIdDocumento, ETipoSerie.Incidencia, EReceptoresAvisosManuales.Colegiados, m_frm.m_oTipoFormato, m_frm.m_iIdTipoDocumentoTitulo, m_frm.m_iIdDelegacionTramite)
      RaiseEvent FormShow(frm, True)

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Navigation menus build the target form from the stored expediente and document ids and hand it
  ''' to the host rather than opening it.
  ''' </summary>
  Friend Sub MenuIrAExpediente()
    Try

      Dim frm As FormExpediente = New FormExpediente(m_iIdExpediente)
      RaiseEvent FormShow(frm, True)

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  Friend Sub MenuIrADocumento()
    Try

      Dim frm As FormDocumentos = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
      RaiseEvent FormShow(frm, True)

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' The format decides the screen. A PDF document opens FormVisado only when
  ''' Utilidades.MostrarPantallaVisado allows it for this title type. A Digital document opens
  ''' FormEstructuraDocumental for the expediente. Any other format does nothing.
  ''' </summary>
  Friend Sub MenuVisar()
    Dim frm As FormVisado
    Dim frmE As FormEstructuraDocumental
    Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

    Try
      If m_frm.m_oTipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.PDF Then

        oDocumento = New Documento

        If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_frm.m_iIdTipoDocumentoTitulo) Then
          frm = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_frm.m_sCodigoDocumento, True, m_frm.m_oTipoFormato, m_frm.m_iIdTipoDocumentoTitulo, m_frm.m_iIdDelegacionTramite)
          RaiseEvent FormShow(frm, True)

        Else

        End If

      ElseIf m_frm.m_oTipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Digital Then

        frmE = New FormEstructuraDocumental(m_iIdExpediente)
        RaiseEvent FormShow(frmE, True)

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
  ''' Toggles rather than assigns: whenever iIdiomaActual differs from the catalog language, the
  ''' catalog switches to the other Idiomas value and reloads from the first root. The menu ticks
  ''' and the control's Idioma are kept in step with m_iIdiomaIncidencias.
  ''' </summary>
  Friend Sub MenuCambiarLenguaCatalogo(ByVal iIdiomaActual As Integer)
    Dim tNode_Grupo As TreeNode

    Try
      If iIdiomaActual <> m_iIdiomaIncidencias Then
        Select Case m_iIdiomaIncidencias
          Case Idiomas.Castellano
            m_iIdiomaIncidencias = Idiomas.Gallego
            m_frm.UcCatalogoIncidencias.Idioma = 2
            m_frm.WinMenuCastellano.PictureVisible = False
            m_frm.WinMenuGallego.PictureVisible = True

          Case Idiomas.Gallego
            m_iIdiomaIncidencias = Idiomas.Castellano
            m_frm.UcCatalogoIncidencias.Idioma = 1
            m_frm.WinMenuCastellano.PictureVisible = True
            m_frm.WinMenuGallego.PictureVisible = False

        End Select

        CargarCatalogoIncidencias()
      End If

      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Builds, without running it, a command that lists the active children of a group in orden
  ''' order, each with a count of its own children taken from the base group texts. Ids are inlined
  ''' through QueryLiteral.FromNumber rather than bound as parameters.
  ''' </summary>
  Private Function GetConsultaHijosDirectos(ByVal iIdGrupo As Integer) As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT g1.Id_Grupo,g1.Id_Grupo_Padre , g1.Texto, g1.Texto_Corto, COUNT(g2.Id_Grupo) AS Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp g1 ")
      sb.Append("LEFT OUTER JOIN Tipos_Incidencias_Grupos_Tmp g2 ON g1.Id_Grupo = g2.Id_Grupo_Padre ")
      sb.Append("WHERE g1.Id_Grupo_Padre = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdGrupo)) & " ")
      sb.Append("AND g1.Fecha_Final IS NULL ")
      sb.Append("AND g2.Fecha_Final IS NULL ")
      sb.Append("GROUP BY g1.Id_Grupo, g1.Id_Grupo_Padre ,g1.Texto, g1.Texto_Corto, g1.orden ")
      sb.Append("ORDER BY g1.orden")

      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)

    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Localized variant used by getDataSetHijosDirectos. Ended groups are removed in the subquery
  ''' before the LEFT JOIN, so a group with no active children still appears with Num_Hijos 0, and
  ''' that count decides whether AñadeNodosGruposRecursivo recurses. A child without a text row in
  ''' iIdioma is left out together with its whole subtree.
  ''' </summary>
  Private Function GetConsultaHijosDirectos(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer) As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT g1.Id_Grupo,g1.Id_Grupo_Padre , gi.Texto, gi.Texto_Corto, COUNT(g2.Id_Grupo) AS Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
      sb.Append("INNER JOIN (Tipos_Incidencias_Grupos_Tmp g1  LEFT OUTER JOIN (SELECT Id_Grupo, Id_Grupo_Padre FROM Tipos_Incidencias_Grupos_Tmp WHERE Fecha_Final IS NULL) AS g2 ")
      sb.Append("ON g1.Id_Grupo = g2.Id_Grupo_Padre) ON gi.Id_Grupo = g1.Id_Grupo ")
      sb.Append("WHERE g1.Id_Grupo_Padre = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdGrupo)) & " ")
      sb.Append("AND gi.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdioma)) & " ")
      sb.Append("AND g1.Fecha_Final IS NULL ")
      sb.Append("GROUP BY g1.Id_Grupo, g1.Id_Grupo_Padre ,gi.Texto, gi.Texto_Corto, g1.orden ")
      sb.Append("ORDER BY g1.orden")

      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)

    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Selects groups related to the given work type that also appear, through the IN subquery, among
  ''' groups related to the given title type. For example, a group linked to work type 1 but not to
  ''' the title is dropped. Num_Hijos is fixed at 1, so the tree builder always queries each
  ''' returned group's children.
  ''' </summary>
  Private Function GetConsultaGrupos(ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoTitulo As Integer) As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT ir.Id_Grupo, Nodo_Titulo, g.Texto, g.Texto_Corto, 1 as Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Relaciones ir ")
      sb.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON ir.Id_Grupo = g.Id_Grupo ")
      sb.Append("WHERE Id_Tipo_Relacion = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(Relacion.TipoTrabajo)) & " ")
      sb.Append("AND Id_Tabla_Relacionada = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdTipoTrabajo)) & " ")
      sb.Append("AND ir.Id_Grupo IN (SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
      sb.Append("WHERE Id_Tipo_Relacion = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(Relacion.TipoTitulo)) & " ")
      sb.Append("AND Id_Tabla_Relacionada = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdTipoTitulo)) & ") ")
      sb.Append("AND g.Fecha_Final IS NULL ")
      sb.Append("ORDER BY ir.Id_Grupo")
      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)

    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Localized variant used by GetDataSetGrupos. It applies the same double relation filter plus
  ''' gi.Id_Idioma, so a group without texts in that language is missing from the tree. Nodo_Titulo
  ''' is returned for RellenarTreeGruposIncidencias, which only builds branches from rows where it
  ''' is true.
  ''' </summary>
  Private Function GetConsultaGrupos(ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoTitulo As Integer, ByVal iIdioma As Integer) As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT ir.Id_Grupo, Nodo_Titulo, gi.Texto, gi.Texto_Corto, 1 as Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Relaciones ir ")
      sb.Append("INNER JOIN (Tipos_Incidencias_Grupos_Tmp g INNER JOIN Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
      sb.Append("ON g.Id_Grupo = gi.Id_Grupo) ON ir.Id_Grupo = g.Id_Grupo ")
      sb.Append("WHERE Id_Tipo_Relacion = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(Relacion.TipoTrabajo)) & " ")
      sb.Append("AND Id_Tabla_Relacionada = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdTipoTrabajo)) & " ")
      sb.Append("AND ir.Id_Grupo IN (SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
      sb.Append("WHERE Id_Tipo_Relacion = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(Relacion.TipoTitulo)) & " ")
      sb.Append("AND Id_Tabla_Relacionada = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdTipoTitulo)) & ") ")
      sb.Append("AND gi.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdioma)) & " ")
      sb.Append("AND g.Fecha_Final IS NULL ")
      sb.Append("ORDER BY ir.Id_Grupo")
      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)

    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Lists groups with no parent in id order, with Num_Hijos fixed at 1 so each root's children are
  ''' always queried.
  ''' </summary>
  Private Function GetConsultaGruposPadre() As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT Id_Grupo, Id_Grupo_Padre, Texto, Texto_Corto, 1 as Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp ")
      sb.Append("WHERE Id_Grupo_Padre IS NULL ")
      sb.Append("ORDER BY Id_Grupo")
      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)

    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Localized variant used by GetDataSetGruposPadre to build the full catalog roots.
  ''' </summary>
  Private Function GetConsultaGruposPadre(ByVal iIdioma As Integer) As IDbCommand
    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT g.Id_Grupo, g.Id_Grupo_Padre, gi.Texto, gi.Texto_Corto, 1 as Num_Hijos ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
      sb.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON gi.Id_Grupo = g.Id_Grupo ")
      sb.Append("WHERE g.Id_Grupo_Padre IS NULL ")
      sb.Append("AND gi.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdioma)) & " ")
      sb.Append("ORDER BY g.Id_Grupo")

      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)
    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Command for the base texts of a single group, matched by id.
  ''' </summary>
  Private Function GetNombreGrupo(ByVal iIdGrupo As Integer) As IDbCommand

    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT Texto, Texto_Corto ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp ")
      sb.Append("WHERE Id_Grupo = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdGrupo)) & "")

      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)
    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Localized variant used by DameNombreGrupo. It returns no row when the group has no text in
  ''' iIdioma.
  ''' </summary>
  Private Function GetNombreGrupo(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer) As IDbCommand

    Dim sb As New StringBuilder
    Dim oCmd As IDbCommand

    Try
      sb.Append("SELECT gi.Texto, gi.Texto_Corto ")
      sb.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
      sb.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON gi.Id_Grupo = g.Id_Grupo ")
      sb.Append("WHERE g.Id_Grupo = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdGrupo)) & " ")
      sb.Append("AND gi.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CDbl(iIdioma)) & "")

      oCmd = Database.Item("DBCache").NewCommand(sb.ToString)
    Catch ex As Exception
      If Not oCmd Is Nothing Then
        oCmd.Dispose()
        oCmd = Nothing
      End If
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sb = Nothing
    End Try

    Return oCmd
  End Function

  ''' <summary>
  ''' Shows the picture on WinMenuVisar when the first processing-state row has aprobadotecnico
  ''' true. It runs on load and again after an administrative confirmation. An empty result makes
  ''' Rows(0) throw, and the failure reaches the caller as LogSavedException.
  ''' </summary>
  Friend Sub DameInfoControlesTramitacion()
    Try
      Dim oDocumento As New Documento
      Dim dtInfo As DataTable

      dtInfo = oDocumento.CompruebaEstadosTramitacion(m_iIdExpediente, m_iIdDocumento)


      If CType(dtInfo.Rows(0).Item("aprobadotecnico"), Boolean) Then
        m_frm.WinMenuVisar.PictureVisible = True
      Else
        m_frm.WinMenuVisar.PictureVisible = False
      End If
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Clearing before adding keeps the image indexes aligned with Imagenes when OnLoad runs again
  ''' through MenuRefrescar, instead of appending a second set.
  ''' </summary>
  Private Sub InicializarImageList()
    Dim oBMap As Bitmap
    Dim iCont As Integer

    Try
      Dim oImageList As ImageList = m_frm.ImageListIconosGrupos
      oImageList.Images.Clear()
      oImageList.ImageSize = New Size(16, 16)


      For iCont = 0 To oArrayRecursosImagenes.Length - 1
        oBMap = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iCont))
        oImageList.Images.Add(oBMap)
      Next
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Builds the filtered tree: the common groups root first, then one root for the document's work
  ''' type whose branches are the related groups flagged Nodo_Titulo. GetDataSetGrupos also sets
  ''' m_iIdTipoTrabajo and m_iIdTipoTitulo, so it has to run before both the fallback check and the
  ''' Select Case.
  ''' </summary>
  Private Sub RellenarTreeGruposIncidencias()
    Dim iCont, iIdPadre As Integer
    Dim tNodeRoot As TreeNode
    Dim oDataRow() As DataRow


    Dim sNombreGrupo As String
    Dim sNombreCorto As String
    Try
      m_frm.treeGrupos.SuspendLayout()
      m_frm.treeGrupos.Nodes.Clear()

      GetDataSetGrupos()

      oDataRow = m_dSetGrupos.Tables(TABLA_TIPOS_INCIDENCIAS_RELACIONES).Select(True)
      If oDataRow.Length = 0 Or (m_iIdTipoTitulo = ID_DOCUMENTO_ANTIGUO) Then
        RellenarTreeGruposIncidenciasCompleto()
        ' The fallback fills the full tree but leaves m_bCatalogoCompleto False, so menus and
        ' AfterSelect still treat it as the filtered view.
        m_frm.treeGrupos.ResumeLayout()
        Exit Sub
      End If

      AñadeNodoIncidenciasComunes(Me.m_frm.treeGrupos)

      ' Work types 1 to 3 reuse their number as the root group id, and 4 maps to Grupos.Ebss. Any
      ' other value leaves iIdPadre at its default of 0, the Comunes id.
      Select Case m_iIdTipoTrabajo
        Case 3
          iIdPadre = 3
        Case 1
          iIdPadre = 1
        Case 2
          iIdPadre = 2
        Case 4
          iIdPadre = Grupos.Ebss
      End Select

      DameNombreGrupo(iIdPadre, sNombreGrupo, sNombreCorto)
      tNodeRoot = Me.m_frm.treeGrupos.Nodes.Add(sNombreGrupo.ToUpper)
      ' Unlike the common root, this short name is not upper-cased. For a short text S and work
      ' type 2 the Tag is "S@2".
      tNodeRoot.Tag = sNombreCorto & "@" & iIdPadre.ToString

      ' Only the Edificacion root receives the two fixed sub-branches, and they go before the
      ' related groups.
      If iIdPadre = Grupos.Edificacion Then AñadeNodosIncidenciasComunesEdificacion(tNodeRoot)

      Me.m_frm.treeGrupos.ExpandAll()

      ' Rows arrive ordered by Id_Grupo, so branches appear in id order. Related groups whose
      ' Nodo_Titulo is false are not added as branches.
      For iCont = 0 To oDataRow.Length - 1
        If CType(oDataRow(iCont).Item("Nodo_Titulo"), Boolean) Then
          AñadeNodosGruposRecursivo(tNodeRoot, oDataRow(iCont))
        End If
      Next iCont
      m_frm.treeGrupos.ResumeLayout()
      m_frm.treeGrupos.Refresh()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Every top-level group becomes a root together with its active subtree. This uses the TreeView
  ''' overload of AñadeNodosGruposRecursivo because roots have no parent Tag to extend.
  ''' </summary>
  Private Sub RellenarTreeGruposIncidenciasCompleto()
    Dim iCont As Integer
    Dim oDataRow() As DataRow
    Try
      m_frm.treeGrupos.SuspendLayout()
      m_frm.treeGrupos.Nodes.Clear()

      GetDataSetGruposPadre()

      oDataRow = m_dSetGruposPadre.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

      For iCont = 0 To oDataRow.Length - 1
        AñadeNodosGruposRecursivo(Me.m_frm.treeGrupos, oDataRow(iCont))
      Next iCont

      m_frm.treeGrupos.ResumeLayout()
      m_frm.treeGrupos.Refresh()
      m_frm.Refresh()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

  End Sub

  ''' <summary>
  ''' Reads the document's work type and title from the server component, then loads the related
  ''' groups into m_dSetGrupos. Only the first row of each table is used. An empty work-type table,
  ''' or an id whose text does not convert through CInt, throws and surfaces as LogSavedException.
  ''' In TORNERA mode the same ids are read from columns with prefixed names.
  ''' </summary>
  Private Sub GetDataSetGrupos()
    Dim oCmd As IDbCommand
    Dim oCacheBdClient As CacheBDCliente
    Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
    Dim dSetInfoDoc As New DataSet

    Try
      oCacheBdClient = New CacheBDCliente
      oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

      If Not (m_dSetGrupos Is Nothing) Then m_dSetGrupos.Dispose()
      m_dSetGrupos = New DataSet

      dSetInfoDoc = oDocumento.GetTipoTrabajoTipoTituloDeDocumento(m_iIdExpediente, m_iIdDocumento, ResourcesPool.ActualLanguage)

      m_sTipoTrabajo = dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS).Rows(0).Item("Nombre").ToString
      If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
        m_iIdTipoTrabajo = CInt(dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS).Rows(0).Item("Id_Tipo_Trabajo_Grupo").ToString)
      Else
        m_iIdTipoTrabajo = CInt(dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS).Rows(0).Item("dtp.Id_Tipo_Trabajo_Grupo").ToString)
      End If

      If dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows.Count > 0 Then
        'Esta comprobación se hace por que los documentos antiguos tenderán a no tener título
        m_sTipoTitulo = dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Nombre").ToString
        If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
          m_iIdTipoTitulo = CInt(dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Id_Tipo_Documento_Titulo").ToString)
        Else
          m_iIdTipoTitulo = CInt(dSetInfoDoc.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("dt.Id_Tipo_Documento_Titulo").ToString)
        End If

      Else
        'Documento antiguo,no coge ningún identificador 
        m_iIdTipoTitulo = ID_DOCUMENTO_ANTIGUO
        m_sTipoTitulo = ""
      End If

      'Obtenemos las Relaciones
      oCmd = GetConsultaGrupos(m_iIdTipoTrabajo, m_iIdTipoTitulo, ResourcesPool.ActualLanguage)
      ' Only the command text is used. It goes to CacheBDCliente.DameTablaSelect, which fills
      ' m_dSetGrupos under the table name RellenarTreeGruposIncidencias reads.
      oCacheBdClient.DameTablaSelect(m_dSetGrupos, TABLA_TIPOS_INCIDENCIAS_RELACIONES, oCmd.CommandText)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  Private Sub GetDataSetGruposPadre()
    Dim oCmd As IDbCommand
    Dim oCacheBdClient As CacheBDCliente

    Try
      oCacheBdClient = New CacheBDCliente

      ' The previous DataSet is disposed before being replaced, as in GetDataSetGrupos.
      If Not (m_dSetGruposPadre Is Nothing) Then m_dSetGruposPadre.Dispose()
      m_dSetGruposPadre = New DataSet

      oCmd = GetConsultaGruposPadre(ResourcesPool.ActualLanguage)
      oCacheBdClient.DameTablaSelect(m_dSetGruposPadre, TABLA_TIPOS_INCIDENCIAS_GRUPOS, oCmd.CommandText)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub


  ''' <summary>
  ''' Adds the Comunes root with an upper-cased Tag such as "NAME@0", followed by all its active
  ''' descendants. In the filtered tree it is the first root, which is where ExpandirTresNiveles
  ''' starts.
  ''' </summary>
  Private Sub AñadeNodoIncidenciasComunes(ByRef oTree As TreeView)
    Dim dSetHijosGrupo As New DataSet
    Dim oDataRow() As DataRow
    Dim tNodeGrupo As TreeNode

    Dim iCont As Integer
    Dim sNombreGrupo As String
    Dim sNombreCorto As String

    Try
      DameNombreGrupo(Grupos.Comunes, sNombreGrupo, sNombreCorto)
      tNodeGrupo = oTree.Nodes.Add(sNombreGrupo.ToUpper)
      tNodeGrupo.Tag = sNombreCorto.ToUpper & "@" & CType(Grupos.Comunes, Integer).ToString

      'obtenemos los nodos hijos y añadimos
      dSetHijosGrupo = getDataSetHijosDirectos(Grupos.Comunes)
      oDataRow = dSetHijosGrupo.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

      For iCont = 0 To oDataRow.Length - 1
        AñadeNodosGruposRecursivo(tNodeGrupo, oDataRow(iCont))
      Next iCont


    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Adds the two fixed Edificacion sub-branches under the work-type root, each with its
  ''' descendants. Their Tags extend the parent path: with parent Tag "E@1" and short text "D", the
  ''' Documentacion child gets "E&gt;&gt;D@6". The short text is not upper-cased here.
  ''' </summary>
  Private Sub AñadeNodosIncidenciasComunesEdificacion(ByRef tNodeGrupo As TreeNode)
    Dim dSetHijosGrupo As New DataSet
    Dim oDataRow() As DataRow
    Dim tNodeHijo As TreeNode

    Dim iCont As Integer
    Dim sNombreGrupo As String
    Dim sNombreCorto As String
    Dim sNameSubparent As String

    Try
      'En documentación
      DameNombreGrupo(Grupos.Edificacion_Documentacion, sNombreGrupo, sNombreCorto)
      tNodeHijo = tNodeGrupo.Nodes.Add(sNombreGrupo)
      sNameSubparent = tNodeHijo.Parent.Tag
      tNodeHijo.Tag = sNameSubparent.Substring(0, sNameSubparent.LastIndexOf("@")) & SEPARADOR_GRUPOS & sNombreCorto & "@" & CType(Grupos.Edificacion_Documentacion, Integer).ToString

      'obtenemos los nodos hijos y añadimos
      dSetHijosGrupo = getDataSetHijosDirectos(Grupos.Edificacion_Documentacion)
      oDataRow = dSetHijosGrupo.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

      For iCont = 0 To oDataRow.Length - 1
        AñadeNodosGruposRecursivo(tNodeHijo, oDataRow(iCont))
      Next iCont

      If Not (dSetHijosGrupo Is Nothing) Then dSetHijosGrupo.Dispose()
      dSetHijosGrupo = New DataSet


      'En baremación
      DameNombreGrupo(Grupos.Edificacion_Baremacion, sNombreGrupo, sNombreCorto)
      tNodeHijo = tNodeGrupo.Nodes.Add(sNombreGrupo)
      sNameSubparent = tNodeHijo.Parent.Tag
      tNodeHijo.Tag = sNameSubparent.Substring(0, sNameSubparent.LastIndexOf("@")) & SEPARADOR_GRUPOS & sNombreCorto & "@" & CType(Grupos.Edificacion_Baremacion, Integer).ToString
      'obtenemos los nodos hijos y añadimos
      dSetHijosGrupo = getDataSetHijosDirectos(Grupos.Edificacion_Baremacion)

      oDataRow = dSetHijosGrupo.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

      For iCont = 0 To oDataRow.Length - 1
        AñadeNodosGruposRecursivo(tNodeHijo, oDataRow(iCont))
      Next iCont

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  Private Sub AñadeNodosGruposRecursivo(ByRef oTree As TreeNode, ByVal dRowHijosGrupo As DataRow)
    Dim tNodeGrupo As TreeNode
    Dim dSetHijosGrupo As New DataSet
    Dim oDataRow() As DataRow
    Dim iCont As Integer
    Dim sNombre As String
    Dim sNodoPadre As String

    Try
      tNodeGrupo = oTree.Nodes.Add(dRowHijosGrupo.Item("Texto"))
      sNombre = dRowHijosGrupo.Item("Texto_Corto").ToString
      sNodoPadre = tNodeGrupo.Parent.Tag
      tNodeGrupo.Tag = sNodoPadre.Substring(0, sNodoPadre.LastIndexOf("@")) & SEPARADOR_GRUPOS & sNombre.ToUpper & "@" & dRowHijosGrupo.Item("Id_Grupo")

      If dRowHijosGrupo.Item("Num_Hijos") > 0 Then
        dSetHijosGrupo = getDataSetHijosDirectos(dRowHijosGrupo.Item("Id_Grupo"))

        oDataRow = dSetHijosGrupo.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

        For iCont = 0 To oDataRow.Length - 1
          AñadeNodosGruposRecursivo(tNodeGrupo, oDataRow(iCont))
        Next iCont
      End If

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

  End Sub

  ''' <summary>
  ''' Overload that adds straight to the TreeView, used for full-catalog roots. A top-level node has
  ''' no Parent, so its Tag starts a new path: short text "a" with id 3 gives "A@3".
  ''' </summary>
  Private Sub AñadeNodosGruposRecursivo(ByRef oTree As TreeView, ByVal dRowHijosGrupo As DataRow)
    Dim tNodeGrupo As TreeNode
    Dim dSetHijosGrupo As New DataSet
    Dim oDataRow() As DataRow
    Dim iCont As Integer
    Dim sNombre As String
    Dim sNodoPadre As String

    Try
      tNodeGrupo = oTree.Nodes.Add(dRowHijosGrupo.Item("Texto"))
      sNombre = dRowHijosGrupo.Item("Texto_Corto").ToString

      If tNodeGrupo.Parent IsNot Nothing Then

        sNodoPadre = tNodeGrupo.Parent.Tag
        tNodeGrupo.Tag = sNodoPadre.Substring(0, sNodoPadre.LastIndexOf("@")) & SEPARADOR_GRUPOS & sNombre.ToUpper & "@" & dRowHijosGrupo.Item("Id_Grupo")
      Else
        tNodeGrupo.Tag = sNombre.ToUpper & "@" & dRowHijosGrupo.Item("Id_Grupo")
      End If

      If dRowHijosGrupo.Item("Num_Hijos") > 0 Then
        dSetHijosGrupo = getDataSetHijosDirectos(dRowHijosGrupo.Item("Id_Grupo"))

        oDataRow = dSetHijosGrupo.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)

        For iCont = 0 To oDataRow.Length - 1
          AñadeNodosGruposRecursivo(tNodeGrupo, oDataRow(iCont))
        Next iCont
      End If

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

  End Sub

  ''' <summary>
  ''' Returns a new DataSet with the active children of iIdGrupo in the UI language. They are placed
  ''' under the table name every caller selects from.
  ''' </summary>
  Private Function getDataSetHijosDirectos(ByVal iIdGrupo As Integer) As DataSet
    Dim oCmd As IDbCommand
    Dim oCacheBdClient As CacheBDCliente
    Dim dSetHijosGrupo As New DataSet

    Try
      oCacheBdClient = New CacheBDCliente
      oCmd = GetConsultaHijosDirectos(iIdGrupo, ResourcesPool.ActualLanguage)

      oCacheBdClient.DameTablaSelect(dSetHijosGrupo, TABLA_TIPOS_INCIDENCIAS_GRUPOS, oCmd.CommandText)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

    Return dSetHijosGrupo
  End Function

  ''' <summary>
  ''' Collects the distinct group ids that catalog rows on the current page reference in columns
  ''' Id_Grupo_1 to Id_Grupo_N, then gives the open icon to every tree path that leads to one of
  ''' them. The first row index is (page - 1) × page size, so page 3 with 20 per page starts at row
  ''' 40.
  ''' </summary>
  Private Sub ExpandirNodosTreeGrupos()
    Dim iIndexFila, iIndexcolumna As Integer
    Dim dTableIncidencias As New DataTable
    Dim aIdGrupos As New ArrayList

    Try
      dTableIncidencias = m_frm.UcCatalogoIncidencias.DataViewIncidencias.Table

      Dim iValorFila As Integer = (m_frm.UcCatalogoIncidencias.PaginaActual - 1) * m_frm.UcCatalogoIncidencias.NumeroMaximoIncidencias

      For iIndexFila = iValorFila To iValorFila + m_frm.UcCatalogoIncidencias.DataViewIncidencias.Count - 1
        For iIndexcolumna = 1 To m_frm.UcCatalogoIncidencias.NumeroColumnasGrid

          ' DBNull cells are skipped, and ArrayList.Contains keeps each id only once.
          If Not dTableIncidencias.Rows(iIndexFila).Item("Id_Grupo_" & iIndexcolumna) Is System.DBNull.Value Then
            If Not aIdGrupos.Contains(CInt(dTableIncidencias.Rows(iIndexFila).Item("Id_Grupo_" & iIndexcolumna))) Then aIdGrupos.Add(CInt(dTableIncidencias.Rows(iIndexFila).Item("Id_Grupo_" & iIndexcolumna)))
          End If
        Next iIndexcolumna
      Next iIndexFila

      ' Roots get the open icon when anything beneath them matched, and the closed icon otherwise.
      For iIndexFila = 0 To m_frm.treeGrupos.Nodes.Count - 1

        If ExpandeNodosRecursivo(m_frm.treeGrupos.Nodes.Item(iIndexFila), aIdGrupos) Then
          m_frm.treeGrupos.Nodes.Item(iIndexFila).ImageIndex = Imagenes.Nodo_Expand
          m_frm.treeGrupos.Nodes.Item(iIndexFila).SelectedImageIndex = Imagenes.Nodo_Expand
        Else
          m_frm.treeGrupos.Nodes.Item(iIndexFila).ImageIndex = Imagenes.Nodo_Collapse
          m_frm.treeGrupos.Nodes.Item(iIndexFila).SelectedImageIndex = Imagenes.Nodo_Collapse
        End If
      Next iIndexFila

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Post-order walk. A leaf is marked open when the id after the last "@" in its Tag is in
  ''' aIdGrupos. An inner node turns open as soon as any child returns True, and bMarcado stops
  ''' later unmatched children from resetting it. Every child is still visited, so all leaves get an
  ''' icon. Returns whether anything beneath matched.
  ''' </summary>
  Private Function ExpandeNodosRecursivo(ByVal tNode As TreeNode, ByVal aIdGrupos As ArrayList) As Boolean
    Dim iIndexHijos, iIdGrupo As Integer
    Dim bMarcado As Boolean = False
    Dim sTagId As String

    Try

      If tNode.Nodes.Count > 0 Then

        For iIndexHijos = 0 To tNode.Nodes.Count - 1

          If ExpandeNodosRecursivo(tNode.Nodes.Item(iIndexHijos), aIdGrupos) Then
            tNode.ImageIndex = Imagenes.Nodo_Expand
            tNode.SelectedImageIndex = Imagenes.Nodo_Expand
            bMarcado = True
          Else
            If Not bMarcado Then
              tNode.ImageIndex = Imagenes.Nodo_Collapse
              tNode.SelectedImageIndex = Imagenes.Nodo_Collapse
            End If

          End If
        Next iIndexHijos

      Else
        sTagId = tNode.Tag.ToString
        ' The id is converted to Integer before Contains because the list holds boxed Integers,
        ' and a String would never equal them.
        iIdGrupo = sTagId.Substring(sTagId.LastIndexOf("@") + 1)

        If aIdGrupos.Contains(iIdGrupo) Then
          'Expande
          tNode.ImageIndex = Imagenes.Nodo_Expand
          tNode.SelectedImageIndex = Imagenes.Nodo_Expand
          bMarcado = True
        Else
          tNode.ImageIndex = Imagenes.Nodo_Collapse
          tNode.SelectedImageIndex = Imagenes.Nodo_Collapse
          bMarcado = False
        End If
      End If

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

    Return bMarcado
  End Function


  ''' <summary>
  ''' Collapses nodes whose Tag path is too deep and recurses into the children of shallower ones.
  ''' Depth is measured by splitting on "&gt;", the first character of SEPARADOR_GRUPOS: "A@0" gives
  ''' 1 piece, "A&gt;&gt;B@5" gives 3 and "A&gt;&gt;B&gt;&gt;C@9" gives 5. Only nodes with more than
  ''' 3 pieces are collapsed, so after the callers' ExpandAll three levels stay visible.
  ''' </summary>
  Friend Sub ExpandirTresNiveles(ByVal tNodeSeleccionado As TreeNode)
    Try
      Dim tNode As TreeNode

      tNode = tNodeSeleccionado

      If CType(tNode.Tag.ToString.Split(CType(SEPARADOR_GRUPOS, Char)).Length, Integer) > 3 Then
        tNode.Collapse()
      Else
        If (tNode.GetNodeCount(False) > 0) Then
          tNodeSeleccionado = tNode.FirstNode
          ExpandirTresNiveles(tNodeSeleccionado)
        End If
      End If
      ' Each step moves to the next sibling or, at the end of a run of siblings, to the parent's
      ' next sibling. The walk ends when neither exists, so it climbs at most one level per step.
      While (Not (tNode.Parent Is Nothing) Or Not (tNode.NextNode Is Nothing))
        If Not tNode.NextNode Is Nothing Then
          tNode = tNode.NextNode
        Else
          tNode = tNode.Parent
          If Not tNode.NextNode Is Nothing Then
            tNode = tNode.NextNode
          Else
            Exit While
          End If
        End If
        If CType(tNode.Tag.ToString.Split(CType(SEPARADOR_GRUPOS, Char)).Length, Integer) > 3 Then
          tNode.Collapse()
        Else
          If (tNode.GetNodeCount(False) > 0) Then
            tNodeSeleccionado = tNode.FirstNode
            ExpandirTresNiveles(tNodeSeleccionado)
          End If
        End If
      End While
      ' Whatever ExpandAll did before, the F8 toggle now counts the tree as not fully expanded.
      m_bArbolExpandido = False


    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Returns one group's texts in the UI language through the ByRef arguments. It reads the first
  ''' row of the first table, so a group without a text in that language makes Rows(0) throw, and
  ''' the failure surfaces as LogSavedException.
  ''' </summary>
  Private Sub DameNombreGrupo(ByVal iIdgrupo As Integer, ByRef sNombre As String, ByRef sNombreCorto As String)
    Dim oCacheBdClient As CacheBDCliente
    Dim oCmd As IDbCommand
    Dim dsInfoGrupo As New DataSet

    Try
      oCacheBdClient = New CacheBDCliente
      oCmd = GetNombreGrupo(iIdgrupo, ResourcesPool.ActualLanguage)

      oCacheBdClient.DameTablaSelect(dsInfoGrupo, TABLA_TIPOS_INCIDENCIAS_GRUPOS, oCmd.CommandText)
      sNombre = dsInfoGrupo.Tables(0).Rows(0).Item("Texto")
      sNombreCorto = dsInfoGrupo.Tables(0).Rows(0).Item("Texto_Corto")

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

  End Sub

  ''' <summary>
  ''' Always expands everything first. If the tree was already fully expanded it is cut back to
  ''' three levels, so successive F8 presses alternate between the full tree and the three-level
  ''' view.
  ''' </summary>
  Friend Sub ExpandirContraerArbol()
    Try
      m_frm.treeGrupos.ExpandAll()
      If m_bArbolExpandido Then
        ExpandirTresNiveles(m_frm.treeGrupos.Nodes.Item(0))
        m_bArbolExpandido = False
      Else
        m_bArbolExpandido = True
      End If

      m_frm.UcIncidenciasDocumento.HabilitarBotones(False)
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Asked only by the constructor, to decide whether the catalog must start in Castellano.
  ''' </summary>
  Private Function HayHabilitadosEnDocumento() As Boolean
    Try
      Dim oDocumento As New Documento
      Return oDocumento.HayHabilitadosEnDocumento(m_iIdExpediente, m_iIdDocumento)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Function

  ''' <summary>
  ''' Selects the first root with the AfterSelect gate closed and loads the catalog directly from
  ''' it, marking the saved active incidences. With an empty tree nothing is loaded. m_tNodeAnterior
  ''' is not changed here, so the next AfterSelect resets the icon of the node it already held.
  ''' </summary>
  Private Sub CargarCatalogoIncidencias()

    Try
      m_bEjecutaAfter = False
      If m_frm.treeGrupos.Nodes.Count > 0 Then
        m_frm.treeGrupos.SelectedNode = m_frm.treeGrupos.Nodes(0)
        Dim tNode As TreeNode = m_frm.treeGrupos.SelectedNode
        m_frm.UcCatalogoIncidencias.CargaDeArbol(tNode, m_frm.UcIncidenciasDocumento.IncidenciasGuardadasActivas)
      End If
      m_bEjecutaAfter = True
      m_frm.treeGrupos.Focus()
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub


  ''' <summary>
  ''' Value 1 ticks WinMenuTipoTecnicas, 2 ticks WinMenuTipoAdministrativas and 3 ticks
  ''' WinMenuTipoTodas. Any other value leaves the ticks as they are but still reaches the catalog,
  ''' which is then reloaded from the first root.
  ''' </summary>
  Friend Sub MenuCambiarTipoIncidencias(ByVal iTipo As Integer)
    Try
      Select Case iTipo
        Case 2
          m_frm.WinMenuTipoAdministrativas.PictureVisible = True
          m_frm.WinMenuTipoTecnicas.PictureVisible = False
          m_frm.WinMenuTipoTodas.PictureVisible = False
        Case 1
          m_frm.WinMenuTipoAdministrativas.PictureVisible = False
          m_frm.WinMenuTipoTecnicas.PictureVisible = True
          m_frm.WinMenuTipoTodas.PictureVisible = False
        Case 3
          m_frm.WinMenuTipoAdministrativas.PictureVisible = False
          m_frm.WinMenuTipoTecnicas.PictureVisible = False
          m_frm.WinMenuTipoTodas.PictureVisible = True
      End Select

      m_frm.UcCatalogoIncidencias.Tipo = iTipo
      CargarCatalogoIncidencias()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try

  End Sub

  ''' <summary>
  ''' Opens FormLibroDeOrdenesNuevo for this document, passing the code with every space removed:
  ''' "AB 12 3" becomes "AB123".
  ''' </summary>
  Friend Sub MenuVerEditarOrdenes()
    Try
      Dim frm As WinForm
      frm = New FormLibroDeOrdenesNuevo(m_iIdExpediente, m_iIdDocumento, Replace(m_frm.CodigoDocumento, " ", ""))

      RaiseEvent FormShow(frm, True)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub


  ''' <summary>
  ''' Does nothing once m_bRevisadoAdministrativo is set. When ComprobarAprobadoAdministrativo
  ''' returns 1, title types 124 and 225 open FormLibroDeOrdenesNuevo without storing anything or
  ''' setting the flag, so the next call opens it again. Other titles ask for confirmation and,
  ''' after OK, store the AprobadoAdministrativo state. Codes 0, -1 and -2 each show their own
  ''' message, and any other value does nothing.
  ''' </summary>
  Friend Sub ConfirmarRevAdm()
    Dim oDocumento As Documento

    Try
      If Not (m_bRevisadoAdministrativo) Then
        oDocumento = New Documento
        Dim i As Integer = oDocumento.ComprobarAprobadoAdministrativo(m_iIdExpediente, m_iIdDocumento)
        If i = 1 Then
          If m_bRevisadoAdministrativo = False AndAlso (m_frm.m_iIdTipoDocumentoTitulo = 124 Or m_frm.m_iIdTipoDocumentoTitulo = 225) Then
            MenuVerEditarOrdenes()
          Else
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), MessageBoxButtons.OKCancel) = DialogResult.OK Then
              oDocumento = New Documento
              ' The state is stored with the connected user as its extra argument.
              oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {EstadoDeUsuario.UsuarioConectado})
              ' Refreshes the WinMenuVisar picture from the processing state just changed.
              DameInfoControlesTramitacion()
              m_bRevisadoAdministrativo = True
            End If
          End If

        Else
          If i = 0 Then
            'i = 0 -> Sin datos técnicos o económicos
            WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
          ElseIf i = -1 Then
            'i = -1 -> Antiguo que requiere carta renuncia o cese o de otros técnicos
            WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenunciaOtrosTecnicos"))
          ElseIf i = -2 Then
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaFuncionesCese"))
          End If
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

End Class
