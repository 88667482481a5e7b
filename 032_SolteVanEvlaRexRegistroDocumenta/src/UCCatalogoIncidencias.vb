Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports System.Text


''' <summary>
''' Implements IResourceKeys through SetResourceKeys, which the constructor calls to bind the paging
''' buttons and labels to their resource keys.
''' </summary>
Public Class UCCatalogoIncidencias
    Inherits Gui.Forms.WinUserControl
    Implements IResourceKeys

#Region " Constantes "

    ''' <summary>
    ''' Positions of the seven fields in m_dTableIncidencias and in each block of the folded table.
    ''' The grid shows field n of block k at grid column 1 + 7k + n, which is why the handlers test
    ''' (ColIndex - 2) Mod 7 for the Seleccion icon column and (ColIndex - 4) Mod 7 for the
    ''' Incidencia title column.
    ''' </summary>
    Private Enum Columnas
        Retiene = 0
        Seleccion = 1
        Id_Incidencia = 2
        Incidencia = 3
        Id_Grupo = 4
        Orden = 5
        Texto = 6
    End Enum

    ''' <summary>
    ''' Indexes into oArrayRecursosImagenes, so both lists must keep the same order and length; the
    ''' paint handler picks among the four retain/selection images and Vacio.
    ''' </summary>
    Private Enum Imagenes
        Retiene = 0
        NodoSeleccionado = 1
        RetieneMarcada = 2
        RetieneNoMarcada = 3
        NoRetieneMarcada = 4
        NoRetieneNoMarcada = 5
        Vacio = 6
    End Enum

    ''' <summary>
    ''' Fixed group ids used by the folderless load: 0 is loaded first, 1, 2, 3 and 45 are the main
    ''' groups chosen from the work type, and 6 and 7 are loaded under the Edificacion main group.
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
    ''' Values of Id_Tipo_Relacion in Tipos_Incidencias_Relaciones. GetConsultaGrupos intersects the
    ''' groups related to a work type, a title type and, when one is given, a folder type.
    ''' </summary>
    Private Enum Relacion
        TipoTrabajo = 1
        TipoTitulo = 2
        TipoCarpeta = 3
        TipoArchivo = 4
    End Enum

    ''' <summary>
    ''' Values for the Tipo property. Tecnicas and Administrativas make the tree loader add an
    ''' i.Formato condition equal to the chosen value; Todas adds none.
    ''' </summary>
    Public Enum TipoIncidencias
        Tecnicas = 1
        Administrativas = 2
        Todas = 3
    End Enum

    ''' <summary>
    ''' Work type ids read from the document in GetDataSetGrupos. The Select Case blocks map each
    ''' one to its main group in Grupos; an id outside these four leaves the main group at 0.
    ''' </summary>
    Private Enum TipoTrabajo
        Edificacion = 1
        Urbanismo = 2
        OtrosTrabajos = 3
        Ebss = 4
    End Enum
    ''' <summary>
    ''' Values compared against the Retiene field: the first two select the retaining or
    ''' non-retaining icons, and CLAVE_CELDA_GRUPO is written by AñadeTituloGrupo to mark group
    ''' title rows, which paint, hover and search code all treat apart.
    ''' </summary>
    Private Const CLAVE_CELDA_RETIENE As String = "1"
    Private Const CLAVE_CELDA_NO_RETIENE As String = "0"
    Private Const CLAVE_CELDA_GRUPO As String = "grupo"
    ''' <summary>
    ''' Names given to the DataTables that CacheBDCliente.DameTablaSelect fills; later code reads
    ''' them back either by these names or as Tables(0).
    ''' </summary>
    Private Const TABLA_TIPOS_INCIDENCIAS As String = "Tipos_Incidencias_Incidencias"
    Private Const TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS As String = "Tipos_Documentos_Trabajos_Grupos"
    Private Const TABLA_TIPOS_DOCUMENTOS_TITULOS As String = "Tipos_Documentos_Titulos"
    Private Const TABLA_TIPOS_INCIDENCIAS_GRUPOS As String = "Tipos_Incidencias_Grupos_Tmp"
    Private Const TABLA_TIPOS_INCIDENCIAS_RELACIONES As String = "Tipos_Incidencias_Relaciones"
    Private Const TABLA_TIPOS_DOCUMENTACION As String = "TIPOS_Documentacion"

    Private Const TITULO_INCIDENCIAS_COMUNES As String = "TODOS OS DOCUMENTOS"
    Private Const TITULO_INCIDENCIAS_COMUNES_EDIFICACION_DOCUMENTACION As String = "DOCUMENTACIÓN"
    Private Const TITULO_INCIDENCIAS_COMUNES_EDIFICACION_BAREMACION As String = "BAREMACIÓN"
    Private Const TITULO_OTROS_TRABAJOS As String = "OUTROS_TRABALLOS"
    ''' <summary>
    ''' Joins group short names into the breadcrumb titles of group rows, so a main group, a parent
    ''' and a folder group become 'A&gt;&gt;B&gt;&gt;C' before AñadeTituloGrupo upper-cases it.
    ''' </summary>
    Private Const SEPARADOR_GRUPOS As String = ">>"

    ''' <summary>
    ''' Characters per tooltip line; CellMouseHover inserts a line break near each multiple of this
    ''' length.
    ''' </summary>
    Private Const ANCHO_TOOLTIP As Integer = 100

    ''' <summary>
    ''' Grid columns per block, equal to the member count of Columnas. The literal 7 used in the
    ''' grid handlers and in GetDataTableIncidenciasPlegado must stay equal to it.
    ''' </summary>
    Private Const NUMERO_COLUMNAS_POR_GRUPO As Integer = 7

#End Region

#Region " Variables privadas "

    ''' <summary>
    ''' Resource names of the bitmaps, ordered to match Imagenes; ResourcesPool.GetBitmap resolves
    ''' each name when a cell is painted or the image list is filled.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = _
        New String() {"imgIconoDocumentoRetenido", _
                        "ImgIconoGrupoSeleccionado", _
                        "ImgIconoIncidenciaMarcadaRetiene", _
                        "ImgIconoIncidenciaNoMarcadaRetiene", _
                        "ImgIconoIncidenciaMarcadaNoRetiene", _
                        "ImgIconoIncidenciaNoMarcadaNoRetiene", _
                        "ImgIconoVacio"}

    ''' <summary>
    ''' Raw list in load order. Table 0 holds Id_Incidencia, Incidencia, Reten, Id_Grupo and Texto,
    ''' with a title row before each group's incidents. Loaders replace it and searches never touch
    ''' it, which lets QuitarFiltro rebuild an unfiltered list from it.
    ''' </summary>
    Private m_dSetIncidencias As DataSet
    ''' <summary>
    ''' Snapshot of m_dSetIncidencias taken just before switching to the full catalogue;
    ''' QuitarFiltro restores it.
    ''' </summary>
    Private m_dSetIncidenciasCopia As DataSet
    ''' <summary>
    ''' Full catalogue, built once by CargarCatalogoBBDD or CargarCatalogo and reused by later
    ''' catalogue requests instead of querying again.
    ''' </summary>
    Private m_dSetIncidenciasCompleto As DataSet
    ''' <summary>
    ''' Groups related to the current document, filled by GetDataSetGrupos; when it is empty, Carga
    ''' shows the full catalogue instead.
    ''' </summary>
    Private m_dSetGrupos As DataSet
    Private m_dSetGruposPadre As DataSet
    ''' <summary>
    ''' Flattened list, one row per entry, holding the seven Columnas fields as strings. Searches
    ''' delete rows here and renumber Orden, so they narrow each other until the table is rebuilt.
    ''' </summary>
    Private m_dTableIncidencias As DataTable
    ''' <summary>
    ''' Folded copy. For page p, row r and block k, it holds the entry at flattened index (p-1)*R*B
    ''' + (k-1)*R + r, where R is NUMERO_MAXIMO_INCIDENCIAS and B is NUMERO_COLUMNAS_GRID.
    ''' </summary>
    Private m_dTableIncidenciasPlegado As DataTable
    ''' <summary>
    ''' Default view of the folded table with the current page's RowFilter; the grid is bound to it
    ''' and DataViewIncidencias exposes it.
    ''' </summary>
    Private m_dViewIncidencias As DataView
    ''' <summary>
    ''' Ids of incidents already saved for the document; matching rows get ' ' in Seleccion and are
    ''' painted as marked. ArrayList.Contains compares boxed values with Equals, so the list must
    ''' hold Integer ids.
    ''' </summary>
    Private m_oArrayIncidenciasGuardadas As ArrayList
    ''' <summary>
    ''' 1-based current page, or 0 when the list is empty (set by CalculaNumeroTotalPaginas).
    ''' </summary>
    Private m_iPaginaActual As Integer
    ''' <summary>
    ''' Grid cell whose tooltip is currently set, -1 when there is none; CellMouseHover returns
    ''' early while the mouse stays on it, so the tooltip is not rebuilt on every hover event.
    ''' </summary>
    Private m_iHitRow As Integer
    Private m_iHitCol As Integer
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Folder type id; Carga without a folder stores -2, and GetConsultaGrupos adds the folder
    ''' condition only for values above -2.
    ''' </summary>
    Private m_iIdTipoCarpeta As Integer
    ''' <summary>
    ''' Work type of the document, read in GetDataSetGrupos; it picks the main group whose name
    ''' heads every title.
    ''' </summary>
    Private m_iIdTipoTrabajo As Integer
    Private m_sTipoTrabajo As String
    Private m_sTipoTitulo As String
    Private m_sTipoCarpeta As String
    ''' <summary>
    ''' Language the pagination label was last written for; ChangeLanguage compares it with the
    ''' active language.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' Language id passed to every language-aware query. The constructor and ChangeLanguage set it
    ''' from ResourcesPool.ActualLanguage, and Idioma can override it before a load.
    ''' </summary>
    Private m_iIdiomaIncidencias As Integer
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' Count of flattened entries, title rows included. GetDataViewIncidencias uses it for the last
    ''' page's upper bound, and 0 sets the page to 0.
    ''' </summary>
    Private m_iTotalIncidencias As Integer
    ''' <summary>
    ''' Pages, counted from folded rows by CalculaNumeroTotalPaginas.
    ''' </summary>
    Private m_iTotalPaginas As Integer
    ''' <summary>
    ''' True while the loaded data is the full catalogue; QuitarFiltro reads it to decide whether to
    ''' swap m_dSetIncidencias back before rebuilding.
    ''' </summary>
    Private m_bCatalogoCompleto As Boolean = False
    Private m_bFiltrarPorGrupo As Boolean = False
    Private m_bBuscando As Boolean = False
    ''' <summary>
    ''' Set by the catalogue loaders; QuitarFiltro reads it together with m_bBuscando to choose
    ''' between the cached catalogue and the snapshot.
    ''' </summary>
    Private m_bViendoCatalogoCompleto As Boolean = False
    ''' <summary>
    ''' Blocks filled on the current page, rounded up, computed by GetDataViewIncidencias.
    ''' </summary>
    Private m_iIndiceUltimoGrupoColumnas As Integer
    ''' <summary>
    ''' Group highlighted by the paint handler; ActualizaPagina sets it from the selected tree node.
    ''' </summary>
    Private m_iIdGrupoSeleccionado As Integer
    Private m_sTextoBusqueda As String
    ''' <summary>
    ''' Orden of the last entry on the current page, which equals the count of entries up to and
    ''' including it. Cell handlers treat a flattened index below it as a filled cell.
    ''' </summary>
    Private m_iUltimaIncidencia As Integer
    ''' <summary>
    ''' Chooses how ActualizaPagina handles a selected node: narrow the list to the node's group and
    ''' its descendants, or keep the list whole and jump to the page where the group starts.
    ''' </summary>
    Private m_bModoConsultaAbreviado As Boolean = False
    ''' <summary>
    ''' Filter used by the tree loader; values follow TipoIncidencias and default to Todas.
    ''' </summary>
    Private m_iTipoIncidencias As Integer

    ''' <summary>
    ''' Raised after page changes, successful searches and QuitarFiltro so the host can update its
    ''' own paging controls.
    ''' </summary>
    Public Event BotonesPaginacionClick()
    ''' <summary>
    ''' Raised when the user confirms the editor opened from an incident title. It carries the id,
    ''' the title without its shortcut suffix, the edited text, True, and the row's Retiene value.
    ''' </summary>
    Public Event BotonAceptarClick(ByVal iIdIncidencia As Integer, ByVal sTipoIncidencia As String, ByVal sTextoIncidencia As String, ByVal bNueva As Boolean, ByVal iRetiene As Integer)
    Public Event BotonCancelarClick()
    ''' <summary>
    ''' Carries the shortcut keys that the grid and the next-page button forward to the host.
    ''' </summary>
    Public Event KeyClick(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region " Propiedades "

    Public ReadOnly Property DataViewIncidencias() As DataView
        Get
            Return m_dViewIncidencias
        End Get
    End Property

    Public ReadOnly Property PaginaActual() As Integer
        Get
            Return m_iPaginaActual
        End Get
    End Property

    ''' <summary>
    ''' Set by the searches and cleared by QuitarFiltro and the catalogue loaders; QuitarFiltro
    ''' reads it to decide which dataset to restore.
    ''' </summary>
    Public Property Buscando() As Boolean
        Get
            Return m_bBuscando
        End Get
        Set(ByVal Value As Boolean)
            m_bBuscando = Value
        End Set
    End Property

    ''' <summary>
    ''' Rows per block, which is also folded rows per page. ConfiguracionInicialGridIncidencias sets
    ''' it once, to 38 for three blocks and 23 otherwise, and every paging formula divides by it.
    ''' </summary>
    Private NUMERO_MAXIMO_INCIDENCIAS As Integer
    Private ANCHO_COLUMNA_INCIDENCIA As Integer
    ''' <summary>
    ''' Blocks per page, read from the client cache setting at construction; every page holds
    ''' NUMERO_MAXIMO_INCIDENCIAS times this many entries.
    ''' </summary>
    Private NUMERO_COLUMNAS_GRID As Integer

    Public ReadOnly Property NumeroMaximoIncidencias() As Integer
        Get
            Return NUMERO_MAXIMO_INCIDENCIAS
        End Get
    End Property

    Public ReadOnly Property NumeroColumnasGrid() As Integer
        Get
            Return NUMERO_COLUMNAS_GRID
        End Get
    End Property

    Public ReadOnly Property TextoBusqueda() As String
        Get
            Return m_sTextoBusqueda
        End Get
    End Property

    ''' <summary>
    ''' Language of loaded titles and texts; a change takes effect on the next load.
    ''' </summary>
    Public Property Idioma() As Integer
        Get
            Return m_iIdiomaIncidencias
        End Get
        Set(ByVal Value As Integer)
            m_iIdiomaIncidencias = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores a TipoIncidencias value used by GetConsultaIncidenciasGrupo when loading from the
    ''' tree.
    ''' </summary>
    Public Property Tipo() As Integer
        Get
            Return m_iTipoIncidencias
        End Get
        Set(ByVal Value As Integer)
            m_iTipoIncidencias = Value
        End Set
    End Property

#End Region

#Region " Constructores "

    ''' <summary>
    ''' Order matters: ConfiguracionInicialGridIncidencias fixes the block count and rows per block
    ''' before any load divides by them, and the page starts at 1 with an empty saved list so
    ''' nothing shows as selected.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_iIdiomaIncidencias = Generic.Resources.ResourcesPool.ActualLanguage
        m_iTipoIncidencias = TipoIncidencias.Todas
        m_oArrayIncidenciasGuardadas = New ArrayList
        m_iPaginaActual = 1
        ConfiguracionInicialGridIncidencias()
        SetResourceKeys()
    End Sub

#End Region

#Region " Métodos públicos "

    ''' <summary>
    ''' Binds the paging buttons and labels to resource keys. The text of lblPaginacion is later
    ''' overwritten with 'N de M' by GetDataViewIncidencias and ChangeLanguage.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            btnAnterior.ResourceKeyForText = "TextDocumentoAnterior"
            btnSiguiente.ResourceKeyForText = "TextDocumentoSiguiente"
            labelFiltro.ResourceKeyForText = "TextBusquedaIncidencias"
            labelPagina.ResourceKeyForText = "TextPagina"
            lblPaginacion.ResourceKeyForText = "TextVacio"
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it passes through unchanged; any
            ' other exception is written once to the remote log and replaced by a
            ' LogSavedException. Most methods here repeat this, and event handlers that end a user
            ' action show a message box instead.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Runs the base translation first. Then, on the first call or after the active language
    ''' changed, it adopts that language for later incident queries and rewrites the pagination
    ''' label. Incidents already loaded keep their old language until the next load. Errors are
    ''' shown in a message box instead of being rethrown.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                m_iCurrentLanguage = ResourcesPool.ActualLanguage
                m_iIdiomaIncidencias = ResourcesPool.ActualLanguage
                ' The ' de ' is fixed text, not a resource, so the label reads 'N de M' in every
                ' language.
                lblPaginacion.Text = CStr(m_iPaginaActual) + " de " + CStr(m_iTotalPaginas)
                lblPaginacion.Refresh()
                m_bLenguajeCargado = True
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the command for one group's active incidents, with titles and texts from
    ''' Tipos_Incidencias_Incidencias itself. Incidencia is two spaces, then the title, then '
    ''' [shortcut]' when a shortcut exists; GetDataTableIncidencias trims it, and CellClick strips
    ''' the suffix. Callers use only the CommandText.
    ''' </summary>
    Private Function GetConsultaIncidenciasGrupo(ByVal iIdGrupo As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            'Obtengo las incidencias normales primero.
            sbSql.Append("SELECT i.Id_Incidencia, '  ' + i.Titulo + iif(isnull(i.Shortcut),'',' [' + i.Shortcut + ']') AS Incidencia, ")
            sbSql.Append("i.Retiene AS Reten, gi.Id_Grupo, i.Texto ")
            sbSql.Append("FROM Tipos_Incidencias_Incidencias i ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Incidencias gi ")
            sbSql.Append("ON gi.Id_Incidencia = i.Id_Incidencia ")
            ' QueryLiteral.FromNumber writes the id into the SQL text. Fecha_Final IS NULL keeps
            ' only incidents with no end date, and OrdalIncidencia sets their order inside the
            ' group.
            sbSql.Append("WHERE gi.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("AND i.Fecha_Final IS NULL ")
            sbSql.Append("ORDER BY i.OrdenalIncidencia")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    
    ''' <summary>
    ''' Same rows as the overload above, but the title and text come from
    ''' Tipos_Incidencias_Incidencias_Idiomas for iIdioma. The inner join leaves out any incident
    ''' with no row in that language. GetDataSetIncidenciasRecursivoDeBBDD uses this form.
    ''' </summary>
    Public Function GetConsultaIncidenciasGrupo(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            'Obtengo las incidencias normales primero.
            sbSql.Append("SELECT i.Id_Incidencia, '  ' + ii.Titulo + iif(isnull(i.Shortcut),'',' [' + i.Shortcut + ']') AS Incidencia, ")
            sbSql.Append("i.Retiene AS Reten, gi.Id_Grupo, ii.Texto ")
            sbSql.Append("FROM Tipos_Incidencias_Incidencias_Idiomas ii ")
            sbSql.Append("INNER JOIN (Tipos_Incidencias_Incidencias i INNER JOIN Tipos_Incidencias_Grupos_Incidencias gi ON ")
            sbSql.Append("i.Id_Incidencia = gi.Id_Incidencia) ON ii.Id_Incidencia = gi.Id_Incidencia ")
            sbSql.Append("WHERE gi.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("AND i.Fecha_Final IS NULL ")
            sbSql.Append("AND ii.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma) & " ")
            sbSql.Append("ORDER BY i.OrdenalIncidencia")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Adds i.Formato = iFormato only when Tipo is Tecnicas or Administrativas. The tree loader
    ''' passes m_iTipoIncidencias itself as iFormato, so the format compared is 1 or 2, and Todas
    ''' loads every format.
    ''' </summary>
    Public Function GetConsultaIncidenciasGrupo(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer, ByVal iFormato As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            'Obtengo las incidencias normales primero.
            sbSql.Append("SELECT i.Id_Incidencia, '  ' + ii.Titulo + iif(isnull(i.Shortcut),'',' [' + i.Shortcut + ']') AS Incidencia, ")
            sbSql.Append("i.Retiene AS Reten, gi.Id_Grupo, ii.Texto ")
            sbSql.Append("FROM Tipos_Incidencias_Incidencias_Idiomas ii ")
            sbSql.Append("INNER JOIN (Tipos_Incidencias_Incidencias i INNER JOIN Tipos_Incidencias_Grupos_Incidencias gi ON ")
            sbSql.Append("i.Id_Incidencia = gi.Id_Incidencia) ON ii.Id_Incidencia = gi.Id_Incidencia ")
            sbSql.Append("WHERE gi.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("AND i.Fecha_Final IS NULL ")
            sbSql.Append("AND ii.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma) & " ")
            If m_iTipoIncidencias = TipoIncidencias.Tecnicas Or m_iTipoIncidencias = TipoIncidencias.Administrativas Then
                sbSql.Append("AND i.Formato = " & Database.QueryLiteral.FromNumber(iFormato) & " ")
            End If
            sbSql.Append("ORDER BY i.OrdenalIncidencia")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

#End Region

#Region " Métodos privados "

    ''' <summary>
    ''' Returns groups related to the work type (relation 1) that are also related to the title type
    ''' (relation 2) and, when iIdTipoCarpeta is above -2, to the folder type (relation 3).
    ''' Num_Hijos is the constant 1, so the recursive loader always looks up the children of each
    ''' returned group.
    ''' </summary>
    Private Function GetConsultaGrupos(ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoTitulo As Integer, ByVal iIdTipoCarpeta As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT ir.Id_Grupo, Nodo_Titulo, g.Texto, g.Texto_Corto, g.Id_Grupo_Padre, 1 as Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Relaciones ir ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON ir.Id_Grupo = g.Id_Grupo ")
            sbSql.Append("WHERE Id_Tipo_Relacion = " & Database.QueryLiteral.FromNumber(Relacion.TipoTrabajo) & " ")
            sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoTrabajo) & " ")
            sbSql.Append("AND ir.Id_Grupo IN " & _
            "(SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
            sbSql.Append("WHERE Id_Tipo_Relacion = " & Database.QueryLiteral.FromNumber(Relacion.TipoTitulo) & " ")
            sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoTitulo) & ") ")

            If iIdTipoCarpeta > -2 Then 'Hay tipo de carpeta
                sbSql.Append("AND ir.Id_Grupo IN " & _
                    "(SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
                sbSql.Append("WHERE Id_Tipo_Relacion = " & Database.QueryLiteral.FromNumber(Relacion.TipoCarpeta) & " ")
                sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoCarpeta) & ") ")
            End If

            sbSql.Append("ORDER BY ir.Id_Grupo")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Same intersection, with Texto and Texto_Corto from the language table. The folder relation
    ''' is written as the literal 3, which equals Relacion.TipoCarpeta. GetDataSetGrupos uses this
    ''' form, and the inner join drops any group with no text in iIdioma.
    ''' </summary>
    Private Function GetConsultaGrupos(ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoTitulo As Integer, ByVal iIdTipoCarpeta As Integer, _
                                       ByVal iIdioma As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT ir.Id_Grupo, Nodo_Titulo, gi.Texto, gi.Texto_Corto, g.Id_Grupo_Padre, 1 as Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Relaciones ir ")
            sbSql.Append("INNER JOIN (Tipos_Incidencias_Grupos_Tmp g INNER JOIN Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
            sbSql.Append("ON g.Id_Grupo = gi.Id_Grupo) ON ir.Id_Grupo = g.Id_Grupo ")
            sbSql.Append("WHERE Id_Tipo_Relacion = " & Database.QueryLiteral.FromNumber(Relacion.TipoTrabajo) & " ")
            sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoTrabajo) & " ")
            sbSql.Append("AND ir.Id_Grupo IN " & _
            "(SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
            sbSql.Append("WHERE Id_Tipo_Relacion = " & Database.QueryLiteral.FromNumber(Relacion.TipoTitulo) & " ")
            sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoTitulo) & ") ")

            If iIdTipoCarpeta > -2 Then 'Hay tipo de carpeta
                sbSql.Append("AND ir.Id_Grupo IN " & _
                "(SELECT ir.Id_Grupo FROM Tipos_Incidencias_Relaciones ir ")
                sbSql.Append("WHERE Id_Tipo_Relacion = 3 ")
                sbSql.Append("AND Id_Tabla_Relacionada = " & Database.QueryLiteral.FromNumber(iIdTipoCarpeta) & ") ")
            End If

            ' The language condition comes after the optional folder subquery, so it stays part of
            ' the outer WHERE clause.
            sbSql.Append("AND gi.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma) & " ")
            sbSql.Append("ORDER BY ir.Id_Grupo")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns root groups, those with no parent, with their base-table texts; Num_Hijos is 1 so a
    ''' caller walking the tree descends into each one.
    ''' </summary>
    Private Function GetConsultaGruposPadre() As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT Id_Grupo, Id_Grupo_Padre, Texto, Texto_Corto, 1 as Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp ")
            sbSql.Append("WHERE Id_Grupo_Padre IS NULL ")
            sbSql.Append("ORDER BY Id_Grupo")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns root groups in the given language. Num_Hijos is 1 so CargarCatalogoBBDD descends
    ''' into every root to reach its leaves; a root with no text in iIdioma is left out of the
    ''' catalogue.
    ''' </summary>
    Private Function GetConsultaGruposPadre(ByVal iIdioma As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT g.Id_Grupo, g.Id_Grupo_Padre, gi.Texto, gi.Texto_Corto, 1 as Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON gi.Id_Grupo = g.Id_Grupo ")
            sbSql.Append("WHERE g.Id_Grupo_Padre IS NULL ")
            sbSql.Append("AND gi.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma) & " ")
            sbSql.Append("ORDER BY g.Id_Grupo")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns groups whose base-table Texto contains sTexto, with single quotes doubled for the
    ''' SQL literal. Only Id_Grupo is real; the other columns are constants that give the result the
    ''' same five columns as GetConsultaHijosDirectos, so GetDataSetGruposFiltrado can append child
    ''' rows to it.
    ''' </summary>
    Private Function GetConsultaGruposFiltrado(ByVal sTexto As String) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT Id_Grupo, 1 as Id_Grupo_Padre, '2' as Texto, '3' as Texto_Corto, 4 as Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp ")
            sbSql.Append("WHERE Texto like '%" & Replace(sTexto, "'", "''") & "%' ")
            sbSql.Append("ORDER BY Id_Grupo")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns the direct children of iIdGrupo, each with the number of its own children. The left
    ''' join gives one row per grandchild, and COUNT(g2.Id_Grupo) ignores the null of a childless
    ''' group, so leaves get 0, which ends the recursion. Rows come in the group's orden, which sets
    ''' where their incidents appear.
    ''' </summary>
    Private Function GetConsultaHijosDirectos(ByVal iIdGrupo As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT g1.Id_Grupo, g1.Id_Grupo_Padre, g1.Texto, g1.Texto_Corto, COUNT(g2.Id_Grupo) AS Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp g1 ")
            sbSql.Append("LEFT OUTER JOIN Tipos_Incidencias_Grupos_Tmp g2 ON g1.Id_Grupo = g2.Id_Grupo_Padre ")
            sbSql.Append("WHERE g1.Id_Grupo_Padre = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("GROUP BY g1.Id_Grupo, g1.Id_Grupo_Padre ,g1.Texto, g1.Texto_Corto, g1.orden ")
            sbSql.Append("ORDER BY g1.orden")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Localized form used by both recursive loaders; the inner join drops a child with no text in
    ''' iIdioma, and with it that child's whole subtree.
    ''' </summary>
    Private Function GetConsultaHijosDirectos(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT g1.Id_Grupo,g1.Id_Grupo_Padre , gi.Texto, gi.Texto_Corto, COUNT(g2.Id_Grupo) AS Num_Hijos ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
            sbSql.Append("INNER JOIN (Tipos_Incidencias_Grupos_Tmp g1  LEFT OUTER JOIN Tipos_Incidencias_Grupos_Tmp g2 ")
            sbSql.Append("ON g1.Id_Grupo = g2.Id_Grupo_Padre) ON gi.Id_Grupo = g1.Id_Grupo ")
            sbSql.Append("WHERE g1.Id_Grupo_Padre = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("AND gi.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma) & " ")
            sbSql.Append("GROUP BY g1.Id_Grupo, g1.Id_Grupo_Padre ,gi.Texto, gi.Texto_Corto, g1.orden ")
            sbSql.Append("ORDER BY g1.orden")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns the ids of iIdGrupo and its descendants, one UNION branch per depth: the group
    ''' itself, its children, its grandchildren, and two more levels, each nesting one more IN
    ''' subquery. The result covers depths 0 to 4, and UNION removes duplicates.
    ''' </summary>
    Private Function GetConsultaDescencientes(ByVal iIdGrupo As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT Id_Grupo ")
            sbSql.Append("FROM (Tipos_Incidencias_Grupos_Tmp) ")
            sbSql.Append("WHERE (Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & ") ")
            sbSql.Append("UNION ")
            sbSql.Append("SELECT g1.Id_Grupo ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("UNION ")
            sbSql.Append("SELECT g1.Id_Grupo ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & ") ")
            sbSql.Append("UNION ")
            sbSql.Append("SELECT g1.Id_Grupo ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & ")) ")
            sbSql.Append("UNION ")
            sbSql.Append("SELECT g1.Id_Grupo ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo IN (SELECT g1.Id_Grupo FROM Tipos_Incidencias_Grupos_Tmp AS g1 ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp AS g2 ON g1.Id_Grupo_Padre = g2.Id_Grupo ")
            sbSql.Append("WHERE g2.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & ")))")
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Returns the base-table full and short names of one group; the result is empty when the id
    ''' does not exist.
    ''' </summary>
    Private Function GetNombreGrupo(ByVal iIdGrupo As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT Texto, Texto_Corto ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp ")
            sbSql.Append("WHERE Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo))
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Localized names used by DameNombreGrupo; the result is empty when the group has no text in
    ''' iIdioma.
    ''' </summary>
    Private Function GetNombreGrupo(ByVal iIdGrupo As Integer, ByVal iIdioma As Integer) As IDbCommand
        Dim sbSql As New StringBuilder
        Dim dbQuery As IDbCommand = Nothing

        Try
            sbSql.Append("SELECT gi.Texto, gi.Texto_Corto ")
            sbSql.Append("FROM Tipos_Incidencias_Grupos_Tmp_Idiomas gi ")
            sbSql.Append("INNER JOIN Tipos_Incidencias_Grupos_Tmp g ON gi.Id_Grupo = g.Id_Grupo ")
            sbSql.Append("WHERE g.Id_Grupo = " & Database.QueryLiteral.FromNumber(iIdGrupo) & " ")
            sbSql.Append("AND gi.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdioma))
            dbQuery = Database.NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbQuery Is Nothing Then
                dbQuery.Dispose()
                dbQuery = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbQuery
    End Function

    ''' <summary>
    ''' Public so a host can page forward through it; focus goes back to the grid so its KeyDown
    ''' handler keeps forwarding shortcuts.
    ''' </summary>
    Public Sub btnSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSiguiente.Click
        Try
            MostrarPaginaSiguiente()
            gridIncidencias.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Pages back, then gives focus back to the grid for the same reason as the next-page button.
    ''' </summary>
    Private Sub btnAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnterior.Click
        Try
            MostrarPaginaAnterior()
            gridIncidencias.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Paints each visible cell from the flattened table rather than from the bound view. The
    ''' Seleccion column shows an icon for the row's retain and selection state, and the title
    ''' column of group rows is shaded. The header row, and cells past the last entry of the page,
    ''' are left as the grid draws them.
    ''' </summary>
    Private Sub gridIncidencias_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles gridIncidencias.PrepareViewStyleInfo
        Try
            Dim oGridActual As Gui.Forms.WinDataGrid = CType(sender, Gui.Forms.WinDataGrid)
            ' Entries on earlier pages. On page 2, with 38 rows and 3 blocks, this is 114, so grid
            ' row 1 of the first block reads flattened index 114.
            Dim iIncidenciasVistas As Integer = (m_iPaginaActual - 1) * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID
            Dim iIncidenciasVistasPorColumna As Integer = e.ColIndex \ 7 * NUMERO_MAXIMO_INCIDENCIAS

            ' Row 0 is the hidden caption row. The upper test keeps the lookup below
            ' m_iUltimaIncidencia, so blank cells of a short last page are never read.
            If e.RowIndex > oGridActual.Model.Rows.HeaderCount And (e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna) < m_iUltimaIncidencia Then

                ' Seleccion icon column of a block: the text is cleared, and the background image
                ' alone shows the state.
                If (e.ColIndex - 2) Mod 7 = 0 Then 'Columna de incidencias
                    e.Style.BackColor = Color.FromArgb(244, 245, 240)
                    e.Style.CellValue = ""

                    ' ' ' in Seleccion marks a saved incident and shows the marked icon.
                    ' Otherwise, rows of the highlighted group show the unmarked icon, so the user
                    ' sees which entries belong to it, and all other rows show the blank image.
                    If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0) = CLAVE_CELDA_RETIENE Then
                        'Es una incidencia que Retiene
                        If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(1) = " " Then
                            'Es una incidencia seleccionada
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.RetieneMarcada))
                        ElseIf m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(4) = m_iIdGrupoSeleccionado Then
                            'El grupo es el que tiene ultimo focus
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.RetieneNoMarcada))
                        Else
                            'No es nada
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))
                        End If
                    ElseIf m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0) = CLAVE_CELDA_NO_RETIENE Then
                        'Es una incidencia que no retiene
                        If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(1) = " " Then
                            'Es una incidencia seleccionada
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.NoRetieneMarcada))
                        ElseIf m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(4) = m_iIdGrupoSeleccionado Then
                            'El grupo es el que tiene ultimo focus
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.NoRetieneNoMarcada))
                        Else
                            'No es nada
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))
                        End If
                    Else
                        ' Group title rows: a gray square when this is the highlighted group,
                        ' otherwise the blank image.
                        If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(4) = m_iIdGrupoSeleccionado Then
                            'El grupo es el que tiene ultimo focus
                            e.Style.BackColor = Color.FromArgb(160, 160, 160)
                        Else
                            e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(Imagenes.Vacio))
                        End If
                    End If

                End If

                ' Title column of group rows: darker gray for the highlighted group and light gray
                ' for the others, so group headings stand apart from incident lines.
                If (e.ColIndex - 4) Mod 7 = 0 Then 'Columna para comentarios
                    If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0) = CLAVE_CELDA_GRUPO Then
                        If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(4) = m_iIdGrupoSeleccionado Then
                            'El grupo es el que tiene ultimo focus
                            e.Style.BackColor = Color.FromArgb(160, 160, 160)
                        Else
                            e.Style.BackColor = Color.FromArgb(230, 230, 230)
                        End If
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
    ''' Opens the editor only for a click on the title cell of a real incident. Group title rows
    ''' carry negative ids (-1000 minus the group id) and fail the &gt; 0 test. The editor starts
    ''' from the incident's Texto.
    ''' </summary>
    Private Sub gridIncidencias_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles gridIncidencias.CellClick
        Try
            Dim oGridActual As Gui.Forms.WinDataGrid = CType(sender, Gui.Forms.WinDataGrid)
            Dim iIncidenciasVistas As Integer = (m_iPaginaActual - 1) * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID
            Dim iIncidenciasVistasPorColumna As Integer = e.ColIndex \ 7 * NUMERO_MAXIMO_INCIDENCIAS

            ' Block cells that folding left unset hold DBNull and are ignored.
            If Not oGridActual.Item(e.RowIndex, e.ColIndex).CellValue Is System.DBNull.Value Then
                If (e.ColIndex - 4) Mod 7 = 0 Then
                    If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(2) > 0 Then

                        Dim sTextoTitulo As String
                        ' Strips the ' [shortcut]' suffix added by the query. ' Falta firma [FF]'
                        ' has ' [' at index 12, which gives ' Falta firma', keeping the leading
                        ' space from GetDataTableIncidencias. When ' [' is absent, or found only
                        ' at index 0, the whole title is kept.
                        If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(3).ToString.LastIndexOf(" [") > 0 Then
                            sTextoTitulo = m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(3).ToString.Substring(0, m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(3).ToString.LastIndexOf(" ["))
                        Else
                            sTextoTitulo = m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(3).ToString
                        End If
                        frmEditorIncidencias = New FormEditorIncidencias(CStr(m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(6)), True, False)

                        ' OK raises BotonAceptarClick with True as bNueva and the row's Retiene
                        ' value as iRetiene; any other result raises BotonCancelarClick.
                        If frmEditorIncidencias.ShowDialog = DialogResult.OK Then
                            RaiseEvent BotonAceptarClick(m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(2), sTextoTitulo, frmEditorIncidencias.TextoIncidencia, True, m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0))
                        Else
                            RaiseEvent BotonCancelarClick()
                        End If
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
    ''' Shows the incident's full text as a tooltip over title cells, and a retains or
    ''' does-not-retain hint over icon cells. It remembers the hovered cell so that repeated hover
    ''' events on it do nothing. Any other cell clears the tooltip and the hand cursor.
    ''' </summary>
    Private Sub gridIncidencias_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs) Handles gridIncidencias.CellMouseHover
        Dim oGridActual As Gui.Forms.WinDataGrid
        Dim sTexto As String = ""
        Try
            oGridActual = CType(sender, Gui.Forms.WinDataGrid)

            ' Empty cells clear the tooltip and forget the last cell, so moving back onto a filled
            ' cell rebuilds its tooltip.
            If oGridActual.Item(e.RowIndex, e.ColIndex).CellValue Is System.DBNull.Value Then
                m_iHitRow = -1
                m_iHitCol = -1
                ToolTipIncidenciaAux.Active = False
                gridIncidencias.ShowHandCursor = False
                Exit Sub
            End If

            If e.RowIndex = m_iHitRow And e.ColIndex = m_iHitCol Then Exit Sub

            Dim iIncidenciasVistas As Integer
            Dim iIncidenciasVistasPorColumna As Integer

            If (e.ColIndex - 4) Mod 7 = 0 Then
                ' Three columns right of the title is the same block's hidden Texto column.
                sTexto = gridIncidencias.Item(e.RowIndex, e.ColIndex + 3).Text
                If sTexto <> "" Then
                    gridIncidencias.ShowHandCursor = True
                    m_iHitRow = e.RowIndex
                    m_iHitCol = e.ColIndex

                    'Si el texto de la incidencia es muy grande saco varios tooltips (en vez de no poder visualizar demasiado texto
                    '100 caracteres por tooltip
                    Dim iNumeroToolTips As Integer = sTexto.Length \ ANCHO_TOOLTIP
                    Dim iToolTip As Integer
                    Dim iPosicionEspacio As Integer
                    ' Adds one break for each full 100 characters. For k = 0, 1, and so on, the
                    ' break goes after the first space at or beyond position (k+1)*100 of the text
                    ' as already broken, or at exactly that position if no space follows. A
                    ' 250-character text gets two breaks and so three lines.
                    For iToolTip = 0 To iNumeroToolTips - 1
                        iPosicionEspacio = sTexto.IndexOf(" ", (iToolTip * ANCHO_TOOLTIP) + ANCHO_TOOLTIP)
                        If iPosicionEspacio <> -1 Then
                            sTexto = sTexto.Insert(iPosicionEspacio + 1, vbCrLf)
                        Else
                            sTexto = sTexto.Insert((iToolTip * ANCHO_TOOLTIP) + ANCHO_TOOLTIP, vbCrLf)
                        End If
                    Next
                    ToolTipIncidenciaAux.Active = True
                    ' The display time grows with the text: two breaks give 5000 * 3 = 15000 ms,
                    ' and more than five breaks, which means 600 characters or more, are capped.
                    If iNumeroToolTips > 5 Then
                        ToolTipIncidenciaAux.AutoPopDelay = 30000 'Se le ponen 30 segundos.
                    Else
                        ToolTipIncidenciaAux.AutoPopDelay = 5000 * (iNumeroToolTips + 1)
                    End If
                    ToolTipIncidenciaAux.SetToolTip(gridIncidencias, sTexto)
                    ToolTipIncidenciaAux.Active = True
                Else
                    m_iHitRow = -1
                    m_iHitCol = -1
                    ToolTipIncidenciaAux.Active = False
                    gridIncidencias.ShowHandCursor = False
                End If
            ElseIf (e.ColIndex - 2) Mod 7 = 0 Then
                gridIncidencias.ShowHandCursor = False
                m_iHitRow = e.RowIndex
                m_iHitCol = e.ColIndex
                iIncidenciasVistas = (m_iPaginaActual - 1) * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID
                iIncidenciasVistasPorColumna = e.ColIndex \ 7 * NUMERO_MAXIMO_INCIDENCIAS
                If m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0) = CLAVE_CELDA_RETIENE Then
                    ToolTipIncidenciaAux.SetToolTip(gridIncidencias, ResourcesPool.GetString("TextRetiene"))
                    ToolTipIncidenciaAux.Active = True
                ElseIf m_dTableIncidencias.Rows(e.RowIndex - 1 + iIncidenciasVistas + iIncidenciasVistasPorColumna).Item(0) = CLAVE_CELDA_NO_RETIENE Then
                    ToolTipIncidenciaAux.SetToolTip(gridIncidencias, ResourcesPool.GetString("TextNoRetiene"))
                    ToolTipIncidenciaAux.Active = True
                Else
                    m_iHitRow = -1
                    m_iHitCol = -1
                    ToolTipIncidenciaAux.Active = False
                End If
            Else
                m_iHitRow = -1
                m_iHitCol = -1
                ToolTipIncidenciaAux.Active = False
                gridIncidencias.ShowHandCursor = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Forwards F1 to F5, F7, Ctrl+G and Ctrl+V to the host through KeyClick; other keys stay with
    ''' the grid. The function keys are matched on KeyCode, so they are forwarded with any modifier,
    ''' while the letters need exactly Ctrl and no other modifier.
    ''' </summary>
    Friend Sub keyGrid_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridIncidencias.KeyDown
        Try
            If e.KeyCode = Keys.F1 Or _
                    e.KeyCode = Keys.F2 Or _
                    e.KeyCode = Keys.F3 Or _
                    e.KeyCode = Keys.F4 Or _
                    e.KeyCode = Keys.F5 Or _
                    e.KeyCode = Keys.F7 Or _
                    e.KeyData = (Keys.G Or Keys.Control) Or _
                    e.KeyData = (Keys.V Or Keys.Control) Then
                RaiseEvent KeyClick(sender, e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same key forwarding while the next-page button has focus, so shortcuts keep working right
    ''' after paging with the keyboard.
    ''' </summary>
    Friend Sub keyBtnSiguiente_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSiguiente.KeyDown
        Try
            If e.KeyCode = Keys.F1 Or _
                    e.KeyCode = Keys.F2 Or _
                    e.KeyCode = Keys.F3 Or _
                    e.KeyCode = Keys.F4 Or _
                    e.KeyCode = Keys.F5 Or _
                    e.KeyCode = Keys.F7 Or _
                    e.KeyData = (Keys.G Or Keys.Control) Or _
                    e.KeyData = (Keys.V Or Keys.Control) Then
                RaiseEvent KeyClick(sender, e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the control's own background moves focus to the grid, where the shortcut handler
    ''' lives.
    ''' </summary>
    Private Sub Formulario_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Try
            gridIncidencias.Focus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the grid and the control, and then gives the grid focus, after every load or filter
    ''' change.
    ''' </summary>
    Public Sub Refresca()
        Try
            gridIncidencias.Refresh()
            MyClass.Refresh()
            gridIncidencias.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the incidents for a document opened from a folder: the groups related to its work
    ''' type, title type and iIdCarpeta, each titled main group &gt;&gt; parent &gt;&gt; folder
    ''' group. When no group matches, the full catalogue is shown instead. In that case
    ''' m_bViendoCatalogoCompleto is cleared but m_bCatalogoCompleto stays True, and QuitarFiltro
    ''' reads both.
    ''' </summary>
    Public Sub Carga(ByVal iIdExpediente As Integer, _
                     ByVal iIdDocumento As Integer, _
                     ByVal iIdCarpeta As Integer, _
                     ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdTipoCarpeta = iIdCarpeta
            ' The clone means later changes to the caller's own list do not alter the marks shown
            ' here.
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)
            ' The page and the hovered cell both referred to the previous list, so they are reset.
            m_iPaginaActual = 1
            m_iHitRow = -1
            m_iHitCol = -1
            ' This step must come first: it stores m_iIdTipoTrabajo, which the incident loader
            ' uses to choose the main group and its title.
            GetDataSetGrupos()
            If m_dSetGrupos.Tables(0).Rows.Count > 0 Then
                GetDataSetIncidenciasDeCarpetaDeBBDD()
                If Not m_dSetIncidencias Is Nothing Then
                    GetDataTableIncidencias()
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                    GetDataViewIncidencias()
                    ConfiguraColumnasGridIncidencias()
                Else
                    'Carga la totalidad del catalogo.
                    CargarCatalogoBBDD(oArrayIncidenciasGuardadas)
                    m_bViendoCatalogoCompleto = False
                End If
            Else
                CargarCatalogoBBDD(oArrayIncidenciasGuardadas)
                m_bViendoCatalogoCompleto = False
            End If
            m_bLenguajeCargado = True
            Refresca()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Works like the folder overload, but with m_iIdTipoCarpeta = -2, so groups match on work type
    ''' and title type only. The incidents come from GetDataSetIncidenciasDeBBDD. Both catalogue
    ''' flags are cleared at the end, even after falling back to the full catalogue.
    ''' </summary>
    Public Sub Carga(ByVal iIdExpediente As Integer, _
                    ByVal iIdDocumento As Integer, _
                    ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try

            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

            m_iIdTipoCarpeta = -2
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)
            m_iPaginaActual = 1
            m_iHitRow = -1
            m_iHitCol = -1
            GetDataSetGrupos()
            If m_dSetGrupos.Tables(0).Rows.Count > 0 Then
                GetDataSetIncidenciasDeBBDD()
                If Not m_dSetIncidencias Is Nothing Then
                    GetDataTableIncidencias()
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                    GetDataViewIncidencias()
                    ConfiguraColumnasGridIncidencias()
                Else
                    'Carga la totalidad del catalogo.
                    CargarCatalogoBBDD(oArrayIncidenciasGuardadas)
                    m_bViendoCatalogoCompleto = False
                End If
            Else
                CargarCatalogoBBDD(oArrayIncidenciasGuardadas)
                m_bViendoCatalogoCompleto = False
            End If
            m_bLenguajeCargado = True
            m_bViendoCatalogoCompleto = False
            m_bCatalogoCompleto = False
            Refresca()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads from the tree: the subtree of tNodeSeleccionado, then every node after it in tree
    ''' order, with each leaf's incidents filtered by Tipo. Catalogue and search flags are cleared.
    ''' </summary>
    Public Sub CargaDeArbol(ByVal tNodeSeleccionado As TreeNode, ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)
            m_iPaginaActual = 1
            m_iHitRow = -1
            m_iHitCol = -1
            GetDataSetIncidenciasDeArbol(tNodeSeleccionado)
            GetDataTableIncidencias()
            GetDataTableIncidenciasPlegado()
            CalculaNumeroTotalPaginas()
            GetDataViewIncidencias()
            ConfiguraColumnasGridIncidencias()
            m_bLenguajeCargado = True
            m_bViendoCatalogoCompleto = False
            m_bCatalogoCompleto = False
            Refresca()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only the Seleccion marks for a new saved list and keeps the current rows and page.
    ''' No rows are added or removed, so the page count stays valid and CalculaNumeroTotalPaginas is
    ''' skipped.
    ''' </summary>
    Public Sub MarcarIncidencias(ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)
            Dim i As Integer

            For i = 0 To m_dTableIncidencias.Rows.Count - 1
                ' ' ' marks a saved incident and '' marks an unsaved one; the paint handler
                ' compares Seleccion with ' '.
                If m_oArrayIncidenciasGuardadas.Contains(CInt(m_dTableIncidencias.Rows(i).Item(2))) Then
                    m_dTableIncidencias.Rows(i).Item(1) = " "
                Else
                    m_dTableIncidencias.Rows(i).Item(1) = ""
                End If
            Next
            GetDataTableIncidenciasPlegado()
            GetDataViewIncidencias()
            ConfiguraColumnasGridIncidencias()
            Refresca()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a tree selection. In the abbreviated mode, the list is cut down to the node's
    ''' group and its descendants and restarts at page 1. Otherwise the list stays whole and the
    ''' view jumps to the page where the node's first leaf group begins. In both cases the group
    ''' becomes the one the paint handler highlights.
    ''' </summary>
    Public Sub ActualizaPagina(ByVal tNodeSeleccionado As TreeNode)
        Dim i As Integer
        Dim sKey As String
        Dim iIdGrupo As Integer
        Dim dSetDescendientes As DataSet = New DataSet

        Try
            If m_dSetIncidencias.Tables.Count > 0 Then
                If m_bModoConsultaAbreviado Then
                    sKey = tNodeSeleccionado.Tag
                    ' The Tag holds 'title@id', and the text after the last '@' is the group id;
                    ' 'EDIF>>PLANOS@57' gives 57.
                    iIdGrupo = sKey.Substring(sKey.LastIndexOf("@") + 1)
                    m_iIdGrupoSeleccionado = iIdGrupo
                    dSetDescendientes = getDataSetDescencientes(iIdGrupo)
                    m_iPaginaActual = 1
                    m_iHitRow = -1
                    m_iHitCol = -1
                    ' Rebuilds from m_dSetIncidencias, not from the current flattened table, so
                    ' any earlier search is dropped.
                    GetDataTableIncidenciasAbreviado(dSetDescendientes)
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                Else
                    ' Descends through first children to the first leaf, since only leaf groups
                    ' have title and incident rows in the list.
                    While tNodeSeleccionado.GetNodeCount(False) > 0
                        tNodeSeleccionado = tNodeSeleccionado.FirstNode
                    End While
                    sKey = tNodeSeleccionado.Tag
                    iIdGrupo = sKey.Substring(sKey.LastIndexOf("@") + 1)
                    m_iIdGrupoSeleccionado = iIdGrupo
                    For i = 0 To m_dTableIncidencias.Rows.Count - 1
                        If CInt(m_dTableIncidencias.Rows(i).Item(4)) = iIdGrupo Then
                            ' Page of the group's first row: with 38 rows and 3 blocks, flattened
                            ' index 230 gives 230 \ 114 + 1 = 3. When the group has no row, the
                            ' page stays as it was.
                            m_iPaginaActual = i \ (NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID) + 1
                            Exit For
                        End If
                    Next
                End If
            Else
                m_dViewIncidencias = New DataView
            End If
            GetDataViewIncidencias()
            ConfiguraColumnasGridIncidencias()
            Refresca()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a text, removes acute accents from it, and filters the current flattened list in
    ''' place. An empty text, a cancelled dialog, or a text containing '[', ']' or a single quote
    ''' returns False with nothing changed. A search with no match refreshes the grid and returns
    ''' False.
    ''' </summary>
    Public Function BuscarIncidencias() As Boolean
        Try

            m_sTextoBusqueda = QuitarAcentos(PedirTextoBusqueda()).Trim

            ' Brackets and single quotes are refused because the words are placed inside a
            ' RowFilter LIKE expression; IndexOfAny returns -1 when none of them is present.
            If m_sTextoBusqueda <> "" And m_sTextoBusqueda.IndexOfAny("[]'").CompareTo(-1) = 0 Then
                ' The filter deletes rows from m_dTableIncidencias itself, so a second search
                ' narrows the result of the first until QuitarFiltro rebuilds the table.
                If GetDataTableIncidenciasFiltrado(m_sTextoBusqueda) Then
                    m_iPaginaActual = 1
                    m_iHitRow = -1
                    m_iHitCol = -1
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                    GetDataViewIncidencias()
                    ConfiguraColumnasGridIncidencias()
                    ' Buscando tells QuitarFiltro that a search is active.
                    m_bBuscando = True
                    m_bFiltrarPorGrupo = False
                    RaiseEvent BotonesPaginacionClick()
                    Return True
                Else
                    Refresca()
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Group search: finds the groups whose text contains the input, adds all their descendant
    ''' groups, and keeps every row of those groups. Unlike BuscarIncidencias, the input keeps its
    ''' accents, because the database compares it with group texts.
    ''' </summary>
    Public Function BuscarIncidenciasPorGrupo() As Boolean
        Dim dSetGrupos As New DataSet

        Try

            m_sTextoBusqueda = PedirTextoBusqueda().Trim

            If m_sTextoBusqueda <> "" And m_sTextoBusqueda.IndexOfAny("[]'").CompareTo(-1) = 0 Then
                dSetGrupos = GetDataSetGruposFiltrado(m_sTextoBusqueda)
                If GetDataTableIncidenciasFiltradoPorGrupo(dSetGrupos) Then
                    m_iPaginaActual = 1
                    m_iHitRow = -1
                    m_iHitCol = -1
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                    GetDataViewIncidencias()
                    ConfiguraColumnasGridIncidencias()
                    m_bBuscando = True
                    m_bFiltrarPorGrupo = False
                    RaiseEvent BotonesPaginacionClick()
                    Return True
                Else
                    Refresca()
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Drops any search and returns to page 1. If the full catalogue is loaded, m_dSetIncidencias
    ''' is replaced first: by the cached catalogue while searching outside the catalogue view,
    ''' otherwise by the pre-catalogue snapshot, or by the catalogue when no snapshot exists. The
    ''' list is then rebuilt from m_dSetIncidencias, which searches never change, and all mode flags
    ''' are cleared.
    ''' </summary>
    Public Sub QuitarFiltro()
        Try
            m_iPaginaActual = 1
            m_iHitRow = -1
            m_iHitCol = -1
            If m_bCatalogoCompleto Then
                m_dSetIncidencias = New DataSet
                If m_bBuscando And Not m_bViendoCatalogoCompleto Then
                    ' Copies are taken so that later disposing or refilling of m_dSetIncidencias
                    ' leaves the cache and the snapshot intact.
                    m_dSetIncidencias = m_dSetIncidenciasCompleto.Copy
                Else
                    If Not m_dSetIncidenciasCopia Is Nothing Then
                        m_dSetIncidencias = m_dSetIncidenciasCopia.Copy
                    Else
                        If Not m_dSetIncidenciasCompleto Is Nothing Then
                            m_dSetIncidencias = m_dSetIncidenciasCompleto.Copy
                        End If
                    End If
                    m_bCatalogoCompleto = False
                End If
            End If
            GetDataTableIncidencias()
            GetDataTableIncidenciasPlegado()
            CalculaNumeroTotalPaginas()
            GetDataViewIncidencias()
            ConfiguraColumnasGridIncidencias()
            m_bBuscando = False
            m_bViendoCatalogoCompleto = False
            m_bFiltrarPorGrupo = False
            m_bCatalogoCompleto = False
            Refresca()
            RaiseEvent BotonesPaginacionClick()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the full catalogue built from the tree. It first snapshots the current dataset
    ''' for QuitarFiltro, then reuses the cached catalogue if there is one, or else loads it with
    ''' CargaDeArbol from tNodeSeleccionado and caches a copy. m_dSetIncidencias must already exist,
    ''' since Copy is called on it first.
    ''' </summary>
    Public Sub CargarCatalogo(ByVal tNodeSeleccionado As TreeNode, ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try
            m_dSetIncidenciasCopia = New DataSet
            m_dSetIncidenciasCopia = m_dSetIncidencias.Copy
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)

            If Not m_dSetIncidenciasCompleto Is Nothing Then
                ' A plain assignment, so while the cached catalogue is shown both fields refer to
                ' the same DataSet.
                m_dSetIncidencias = m_dSetIncidenciasCompleto
                GetDataTableIncidencias()
                GetDataTableIncidenciasPlegado()
                CalculaNumeroTotalPaginas()
                GetDataViewIncidencias()
                ConfiguraColumnasGridIncidencias()
            Else
                ' CargaDeArbol clears the catalogue flags, and the lines below set them again.
                CargaDeArbol(tNodeSeleccionado, oArrayIncidenciasGuardadas)
                m_dSetIncidenciasCompleto = m_dSetIncidencias.Copy
            End If
            m_bBuscando = False
            m_bViendoCatalogoCompleto = True
            m_bCatalogoCompleto = True
            Refresca()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the whole catalogue from the database: every root group is walked down to its leaves,
    ''' and each leaf adds a title row and its incidents. The result is cached in
    ''' m_dSetIncidenciasCompleto, so later calls only copy it. The previous dataset is copied into
    ''' the snapshot before it is disposed, so QuitarFiltro can return to it.
    ''' </summary>
    Public Sub CargarCatalogoBBDD(ByVal oArrayIncidenciasGuardadas As ArrayList)
        Try
            m_bCatalogoCompleto = True
            m_oArrayIncidenciasGuardadas = DirectCast(oArrayIncidenciasGuardadas.Clone(), ArrayList)
            m_iPaginaActual = 1
            m_iHitRow = -1
            m_iHitCol = -1
            m_dSetIncidenciasCopia = New DataSet
            If Not m_dSetIncidencias Is Nothing Then
                m_dSetIncidenciasCopia = m_dSetIncidencias.Copy
                m_dSetIncidencias.Dispose()
            End If
            m_dSetIncidencias = New DataSet
            If Not m_dSetIncidenciasCompleto Is Nothing Then
                m_dSetIncidencias = m_dSetIncidenciasCompleto.Copy
            Else
                GetDataSetGruposPadre()
                Dim i As Integer
                Dim sTituloGrupo As String

                Dim dataRowGruposPadre() As DataRow = m_dSetGruposPadre.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)
                For i = 0 To dataRowGruposPadre.Length - 1
                    ' Roots are titled with their short text alone; each deeper level adds '>>'
                    ' and its own short text during the recursion.
                    sTituloGrupo = dataRowGruposPadre(i)("Texto_Corto").ToString
                    GetDataSetIncidenciasRecursivoDeBBDD(dataRowGruposPadre(i)("Id_Grupo"), sTituloGrupo, dataRowGruposPadre(i)("Num_Hijos"))
                Next
                m_dSetIncidenciasCompleto = m_dSetIncidencias.Copy
            End If
            GetDataTableIncidencias()
            GetDataTableIncidenciasPlegado()
            CalculaNumeroTotalPaginas()
            GetDataViewIncidencias()
            ConfiguraColumnasGridIncidencias()
            m_bBuscando = False
            m_bViendoCatalogoCompleto = True
            Refresca()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the button's Enabled state, set by GetDataViewIncidencias, as the bound check, so the
    ''' page never passes m_iTotalPaginas even when a host calls this directly. Only the page window
    ''' changes, so the tables and the page count are reused.
    ''' </summary>
    Public Sub MostrarPaginaSiguiente()
        Try
            If btnSiguiente.Enabled Then
                m_iPaginaActual += 1
                GetDataViewIncidencias()
                ConfiguraColumnasGridIncidencias()
                RaiseEvent BotonesPaginacionClick()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same guard the other way: the previous button is disabled on pages 0 and 1, so the page
    ''' never drops below 1.
    ''' </summary>
    Public Sub MostrarPaginaAnterior()
        Try
            If btnAnterior.Enabled Then
                m_iPaginaActual -= 1
                GetDataViewIncidencias()
                ConfiguraColumnasGridIncidencias()
                RaiseEvent BotonesPaginacionClick()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same accent-free text search as BuscarIncidencias, with the same return values and
    ''' flags.
    ''' </summary>
    Public Function FiltrarFormato() As Boolean
        Try

            m_sTextoBusqueda = QuitarAcentos(PedirTextoBusqueda()).Trim

            If m_sTextoBusqueda <> "" And m_sTextoBusqueda.IndexOfAny("[]'").CompareTo(-1) = 0 Then
                If GetDataTableIncidenciasFiltrado(m_sTextoBusqueda) Then
                    m_iPaginaActual = 1
                    m_iHitRow = -1
                    m_iHitCol = -1
                    GetDataTableIncidenciasPlegado()
                    CalculaNumeroTotalPaginas()
                    GetDataViewIncidencias()
                    ConfiguraColumnasGridIncidencias()
                    m_bBuscando = True
                    m_bFiltrarPorGrupo = False
                    RaiseEvent BotonesPaginacionClick()
                    Return True
                Else
                    Refresca()
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Fills the image list with the bitmaps in Imagenes order, at 16 by 16 pixels, which matches
    ''' the 16-pixel icon column.
    ''' </summary>
    Private Sub InicializarImageList()
        Dim iIndice As Integer
        Dim image As Image

        Try
            With ImageListIncidencias
                .Images.Clear()
                .ImageSize = New Size(16, 16)
                For iIndice = 0 To oArrayRecursosImagenes.Length - 1
                    image = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iIndice))
                    .Images.Add(image)
                Next
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the block count from the client cache setting 'ColumnasIncidencias'. A missing or
    ''' non-numeric value becomes 0, which is replaced by 3 and written back. Three blocks use 38
    ''' rows each, for 114 entries per page; any other count uses 23 rows, so 2 blocks show 46.
    ''' </summary>
    Private Sub ConfiguracionInicialGridIncidencias()
        Try
            Dim cache As New CacheBDCliente

            Try
                ' A value CInt cannot convert throws here and is treated as 0.
                NUMERO_COLUMNAS_GRID = CInt(cache.DameValorDeAtributo("ColumnasIncidencias"))
            Catch
                NUMERO_COLUMNAS_GRID = 0
            End Try

            If NUMERO_COLUMNAS_GRID = 0 Then
                cache.ActualizaValorDeAtributo("ColumnasIncidencias", CStr(3))
                NUMERO_COLUMNAS_GRID = 3
            End If

            If NUMERO_COLUMNAS_GRID = 3 Then
                NUMERO_MAXIMO_INCIDENCIAS = 38
                ANCHO_COLUMNA_INCIDENCIA = 238
            Else
                NUMERO_MAXIMO_INCIDENCIAS = 23
                ANCHO_COLUMNA_INCIDENCIA = 238
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the grid to the current page view and lays out NUMERO_COLUMNAS_GRID blocks of seven
    ''' columns. In each block, only the 16-pixel icon column and the title column of
    ''' ANCHO_COLUMNA_INCIDENCIA pixels keep a width; the Id, group, order and text columns are also
    ''' hidden. Layout is suspended while rebinding so the grid repaints once.
    ''' </summary>
    Private Sub ConfiguraColumnasGridIncidencias()
        Try
            With gridIncidencias
                Dim iColumna As Integer

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                gridIncidencias.SuspendLayout()

                gridIncidencias.Bind(m_dViewIncidencias)
                ' 7 times the block count, for example 21 with three blocks, matching the columns
                ' of the folded table.
                .Model.ColCount = NUMERO_COLUMNAS_POR_GRUPO * NUMERO_COLUMNAS_GRID

                For iColumna = 0 To NUMERO_COLUMNAS_GRID - 1
                    .SetColumnCellType(1 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(2 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(3 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(0 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(4 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(5 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .SetColumnCellType(6 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, Gui.Forms.WinDataGrid.CellTypes.Header)
                    .Model.ColWidths(2 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 16
                    .Model.ColStyles.Item(2 + NUMERO_COLUMNAS_POR_GRUPO * iColumna).ReadOnly = True
                    .Model.ColWidths(3 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 0
                    .Model.ColWidths(4 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = ANCHO_COLUMNA_INCIDENCIA
                    .Model.ColWidths(1 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 0
                    .Model.ColWidths(5 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 0
                    .Model.ColWidths(6 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 0
                    .Model.ColWidths(7 + NUMERO_COLUMNAS_POR_GRUPO * iColumna) = 0

                    'Ocultar Columnas y Filas
                    .SetColHidden(0, 1, True)
                    .SetColHidden(3 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, 3 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, True)
                    .SetColHidden(5 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, 7 + NUMERO_COLUMNAS_POR_GRUPO * iColumna, True)
                    ' Row 0 holds the column captions and is hidden; data starts at grid row 1,
                    ' which the handlers turn into an index with RowIndex - 1.
                    .SetRowHidden(0, 0, True)
                Next

                gridIncidencias.BorderStyle = BorderStyle.FixedSingle
                gridIncidencias.ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Must run after both tables are built. Pages are counted from folded rows, because each page
    ''' shows NUMERO_MAXIMO_INCIDENCIAS of them: 98 folded rows at 38 per page give 98 \ 38 = 2,
    ''' plus 1 for the remainder, so 3 pages. An empty list sets the current page to 0.
    ''' </summary>
    Private Sub CalculaNumeroTotalPaginas()
        Dim iNumeroRegistros As Integer
        Try
            m_iTotalIncidencias = m_dTableIncidencias.Rows.Count
            iNumeroRegistros = m_dTableIncidenciasPlegado.Rows.Count
            m_iTotalPaginas = iNumeroRegistros \ NUMERO_MAXIMO_INCIDENCIAS
            If iNumeroRegistros Mod NUMERO_MAXIMO_INCIDENCIAS <> 0 Then
                m_iTotalPaginas += 1
            End If
            If m_iTotalIncidencias = 0 Then
                m_iPaginaActual = 0
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts a fresh dataset and loads the selected node's subtree. It then walks forward: to the
    ''' next sibling when there is one, loading it, otherwise up to the parent, whose own subtree is
    ''' not loaded again. The walk ends on a root with no next sibling. With roots A and B, where A
    ''' has children A1 and A2, selecting A1 loads A1, A2 and B.
    ''' </summary>
    Private Sub GetDataSetIncidenciasDeArbol(ByVal tNodeSeleccionado As TreeNode)
        Try
            If Not m_dSetIncidencias Is Nothing Then
                m_dSetIncidencias.Dispose()
            End If
            m_dSetIncidencias = New DataSet
            GetDataSetIncidenciasRecursivoDeArbol(tNodeSeleccionado)
            While Not tNodeSeleccionado.Parent Is Nothing Or Not tNodeSeleccionado.NextNode Is Nothing
                If Not tNodeSeleccionado.NextNode Is Nothing Then
                    tNodeSeleccionado = tNodeSeleccionado.NextNode
                    GetDataSetIncidenciasRecursivoDeArbol(tNodeSeleccionado)
                Else
                    tNodeSeleccionado = tNodeSeleccionado.Parent
                End If
            End While
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Builds the list for a document with no folder: group 0 first, then the main group of the
    ''' work type, then (for Edificacion only) groups 6 and 7, then each related group flagged
    ''' Nodo_Titulo under the main group's title. Each group named here must have a name in the
    ''' current language, since DameNombreGrupo reads row 0 of its result.
    ''' </summary>
    Private Sub GetDataSetIncidenciasDeBBDD()
        Try
            Dim dataRowGrupos() As DataRow
            Dim i As Integer
            Dim iIdTipoGrupoPrincipal As Integer
            Dim sTitulo As String = ""
            Dim sTituloGrupo As String = ""
            Dim sNombre As String
            Dim sNombreCorto As String

            If Not m_dSetIncidencias Is Nothing Then
                m_dSetIncidencias.Dispose()
            End If
            m_dSetIncidencias = New DataSet
            dataRowGrupos = m_dSetGrupos.Tables(TABLA_TIPOS_INCIDENCIAS_RELACIONES).Select(True)

            DameNombreGrupo(0, sNombre, sNombreCorto)
            ' The last argument only needs to be positive, so the recursion looks up the children
            ' of group 0 instead of treating it as a leaf.
            GetDataSetIncidenciasRecursivoDeBBDD(0, sNombreCorto, 2)

            'El primer grupo es del tipo de trabajo
            'Me guardo el titulo
            Select Case m_iIdTipoTrabajo
                Case TipoTrabajo.Edificacion
                    iIdTipoGrupoPrincipal = Grupos.Edificacion
                Case TipoTrabajo.Urbanismo
                    iIdTipoGrupoPrincipal = Grupos.Urbanismo
                Case TipoTrabajo.OtrosTrabajos
                    iIdTipoGrupoPrincipal = Grupos.OtrosTrabajos
                Case TipoTrabajo.Ebss
                    iIdTipoGrupoPrincipal = Grupos.Ebss
            End Select
            DameNombreGrupo(iIdTipoGrupoPrincipal, sNombre, sNombreCorto)
            sTitulo = sNombreCorto

            'Las incidencias de Documentación anidadas 
            Dim sTituloDocumentacion As String
            Dim sTituloBaremacion As String
            ' Grupos.Edificacion and TipoTrabajo.Edificacion both equal 1, so this holds exactly
            ' when the work type is Edificacion; the counts 6 and 3 below only need to be
            ' positive.
            If iIdTipoGrupoPrincipal = TipoTrabajo.Edificacion Then
                DameNombreGrupo(Grupos.Edificacion_Documentacion, sNombre, sNombreCorto)
                sTituloDocumentacion = sTitulo & SEPARADOR_GRUPOS & sNombreCorto
                GetDataSetIncidenciasRecursivoDeBBDD(Grupos.Edificacion_Documentacion, sTituloDocumentacion, 6)
                DameNombreGrupo(Grupos.Edificacion_Baremacion, sNombre, sNombreCorto)
                sTituloBaremacion = sTitulo & SEPARADOR_GRUPOS & sNombreCorto
                GetDataSetIncidenciasRecursivoDeBBDD(Grupos.Edificacion_Baremacion, sTituloBaremacion, 3)
            End If

            'El segundo gupo es del tipo de titulo
            For i = 0 To dataRowGrupos.Length - 1
                ' Nodo_Titulo picks the related groups that are loaded; each is titled main group
                ' >> its short text, and related groups without the flag are skipped here.
                If CBool(dataRowGrupos(i).Item("Nodo_Titulo")) Then
                    sTituloGrupo = sTitulo & SEPARADOR_GRUPOS & dataRowGrupos(i)("Texto_Corto").ToString
                    GetDataSetIncidenciasRecursivoDeBBDD(CInt(dataRowGrupos(i)("Id_Grupo")), sTituloGrupo, CInt(dataRowGrupos(i)("Num_Hijos")))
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
    ''' Folder variant: group 0 and groups 6 and 7 are not loaded, and every related group is loaded
    ''' under 'main &gt;&gt; parent &gt;&gt; group'. Each group therefore needs an Id_Grupo_Padre,
    ''' because CInt of a null parent throws and the load ends in LogSavedException.
    ''' </summary>
    Private Sub GetDataSetIncidenciasDeCarpetaDeBBDD()
        Try
            Dim dataRowGrupos() As DataRow
            Dim i As Integer
            Dim iIdTipoGrupoPrincipal As Integer
            Dim sTitulo As String = ""
            Dim sTituloGrupo As String = ""
            Dim sNombre As String
            Dim sNombreCorto As String

            If Not m_dSetIncidencias Is Nothing Then
                m_dSetIncidencias.Dispose()
            End If
            m_dSetIncidencias = New DataSet
            dataRowGrupos = m_dSetGrupos.Tables(TABLA_TIPOS_INCIDENCIAS_RELACIONES).Select(True)

            'El primer grupo es del tipo de trabajo
            'Me guardo el titulo
            Select Case m_iIdTipoTrabajo
                Case TipoTrabajo.Edificacion
                    iIdTipoGrupoPrincipal = Grupos.Edificacion
                Case TipoTrabajo.Urbanismo
                    iIdTipoGrupoPrincipal = Grupos.Urbanismo
                Case TipoTrabajo.OtrosTrabajos
                    iIdTipoGrupoPrincipal = Grupos.OtrosTrabajos
                Case TipoTrabajo.Ebss
                    iIdTipoGrupoPrincipal = Grupos.Ebss
            End Select
            DameNombreGrupo(iIdTipoGrupoPrincipal, sNombre, sNombreCorto)
            sTitulo = sNombreCorto

            For i = 0 To dataRowGrupos.Length - 1
                'Es una carpeta
                DameNombreGrupo(CInt(dataRowGrupos(i)("Id_Grupo_Padre")), sNombre, sNombreCorto)
                sTituloGrupo = sTitulo & SEPARADOR_GRUPOS & sNombreCorto & SEPARADOR_GRUPOS & dataRowGrupos(i)("Texto_Corto").ToString
                GetDataSetIncidenciasRecursivoDeBBDD(CInt(dataRowGrupos(i)("Id_Grupo")), sTituloGrupo, CInt(dataRowGrupos(i)("Num_Hijos")))
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Walks the group tree depth-first. A group with iNumHijos &gt; 0 adds nothing itself and
    ''' recurses into its direct children in orden, each titled parent title &gt;&gt; child short
    ''' text. A group with no children adds its title row, then its active incidents in the current
    ''' language. For EDIF, then DOC, then PLANOS, the leaf's title row reads
    ''' 'EDIF&gt;&gt;DOC&gt;&gt;PLANOS'.
    ''' </summary>
    Private Sub GetDataSetIncidenciasRecursivoDeBBDD(ByVal iIdGrupo As Integer, ByVal sTituloGrupo As String, ByVal iNumHijos As Integer)
        Try
            Dim dSetHijosDirectos As DataSet = New DataSet
            Dim dataRowHijosDirectos() As DataRow
            Dim i As Integer
            Dim sTituloHijo As String
            Dim dbQuery As IDbCommand
            Dim dSetCopia As New DataSet
            Dim oCacheDocumental As CacheBDCliente

            If iNumHijos > 0 Then
                dSetHijosDirectos = getDataSetHijosDirectos(iIdGrupo)
                dataRowHijosDirectos = dSetHijosDirectos.Tables(TABLA_TIPOS_INCIDENCIAS_GRUPOS).Select(True)
                For i = 0 To dataRowHijosDirectos.Length - 1
                    sTituloHijo = sTituloGrupo & SEPARADOR_GRUPOS & dataRowHijosDirectos(i)("Texto_Corto").ToString
                    GetDataSetIncidenciasRecursivoDeBBDD(dataRowHijosDirectos(i)("Id_Grupo"), sTituloHijo, dataRowHijosDirectos(i)("Num_Hijos"))
                Next
            Else
                oCacheDocumental = New CacheBDCliente
                ' The title row comes first: on the first call it also creates table 0, which the
                ' incident rows are appended to a few lines below.
                AñadeTituloGrupo(iIdGrupo, sTituloGrupo)
                dbQuery = GetConsultaIncidenciasGrupo(iIdGrupo, m_iIdiomaIncidencias)
                oCacheDocumental.DameTablaSelect(dSetCopia, TABLA_TIPOS_INCIDENCIAS, dbQuery.CommandText)
                Utilities.AppendRowsToDataTable(m_dSetIncidencias.Tables(0), dSetCopia.Tables(0))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Tree leaves carry 'title@id' in their Tag. The text before the last '@' becomes the title
    ''' row, and the id selects the incidents, filtered by Formato when Tipo is Tecnicas or
    ''' Administrativas. Inner nodes only recurse into their children, in order.
    ''' </summary>
    Private Sub GetDataSetIncidenciasRecursivoDeArbol(ByVal tNodeRaiz As TreeNode)
        Try
            Dim dbQuery As IDbCommand
            Dim dSetCopia As New DataSet
            Dim oCacheDocumental As CacheBDCliente
            Dim i As Integer
            Dim iIdGrupo As Integer
            Dim sTexto As String
            Dim sKey As String

            If tNodeRaiz.Nodes.Count > 0 Then
                For i = 0 To tNodeRaiz.Nodes.Count - 1
                    GetDataSetIncidenciasRecursivoDeArbol(tNodeRaiz.Nodes.Item(i))
                Next
            Else
                oCacheDocumental = New CacheBDCliente
                sKey = tNodeRaiz.Tag.ToString
                sTexto = sKey.Substring(0, sKey.LastIndexOf("@"))
                iIdGrupo = sKey.Substring(sKey.LastIndexOf("@") + 1)
                AñadeTituloGrupo(iIdGrupo, sTexto)
                dbQuery = GetConsultaIncidenciasGrupo(iIdGrupo, m_iIdiomaIncidencias, m_iTipoIncidencias)
                oCacheDocumental.DameTablaSelect(dSetCopia, TABLA_TIPOS_INCIDENCIAS, dbQuery.CommandText)
                Utilities.AppendRowsToDataTable(m_dSetIncidencias.Tables(0), dSetCopia.Tables(0))
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds a group title row. On the first call, the five string columns are created with the same
    ''' names the incident queries return. The row id is -1000 - iIdGrupo (for example -1057 for
    ''' group 57), so CellClick's &gt; 0 test skips it. Reten is 'grupo', which the paint, hover and
    ''' search code recognise.
    ''' </summary>
    Private Sub AñadeTituloGrupo(ByVal iIdGrupo As Integer, ByVal sTitulo As String)
        Dim dataRow As DataRow
        Dim datTable As New DataTable(TABLA_TIPOS_INCIDENCIAS)
        Try
            If m_dSetIncidencias.Tables.Count = 0 Then
                datTable.Columns.Add("Id_Incidencia")
                datTable.Columns.Add("Incidencia")
                datTable.Columns.Add("Reten")
                datTable.Columns.Add("Id_Grupo")
                datTable.Columns.Add("Texto")
                m_dSetIncidencias.Tables.Add(datTable)
            End If

            dataRow = m_dSetIncidencias.Tables(0).NewRow
            dataRow.Item("Id_Incidencia") = -1000 - iIdGrupo
            dataRow.Item("Incidencia") = sTitulo.ToUpper
            dataRow.Item("Reten") = CLAVE_CELDA_GRUPO
            dataRow.Item("Id_Grupo") = iIdGrupo
            dataRow.Item("Texto") = ""

            m_dSetIncidencias.Tables(0).Rows.Add(dataRow)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the five acute vowels, in both cases, with plain letters; other accented letters
    ''' and ñ stay as they are. It is applied both to the search text and to the copied titles and
    ''' texts being searched, so 'cimentación' and 'cimentacion' match.
    ''' </summary>
    Private Function QuitarAcentos(ByVal sTexto As String) As String
        Try

            sTexto = Replace(sTexto, "á", "a")
            sTexto = Replace(sTexto, "Á", "A")
            sTexto = Replace(sTexto, "é", "e")
            sTexto = Replace(sTexto, "É", "E")
            sTexto = Replace(sTexto, "í", "i")
            sTexto = Replace(sTexto, "Í", "I")
            sTexto = Replace(sTexto, "ó", "o")
            sTexto = Replace(sTexto, "Ó", "O")
            sTexto = Replace(sTexto, "ú", "u")
            sTexto = Replace(sTexto, "Ú", "U")

            If sTexto Is Nothing Then
                sTexto = ""
            End If
            Return sTexto

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Limits the folded table's default view to the current page and updates the paging controls.
    ''' Page p starts after entry (p-1)*R*B and ends at p*R*B, or at the total on the last page.
    ''' With 250 entries, 38 rows and 3 blocks, page 3 covers Orden 229 to 250.
    ''' </summary>
    Private Sub GetDataViewIncidencias()
        Try
            m_dViewIncidencias = m_dTableIncidenciasPlegado.DefaultView
            Dim iOrdenPrimeraIncidencia As Integer = (m_iPaginaActual - 1) * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID
            Dim iOrdenUltimaIncidencia As Integer

            If m_iTotalPaginas = m_iPaginaActual Then
                If m_iTotalIncidencias Mod (NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID) = 0 Then
                    'Pagina anterior llena
                    iOrdenUltimaIncidencia = m_iTotalIncidencias
                Else
                    'Pagina anterior no llena
                    iOrdenUltimaIncidencia = m_iTotalIncidencias Mod (NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID) + ((m_iPaginaActual - 1) * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID)
                End If
            Else
                'Paginas que no sea la ultima
                iOrdenUltimaIncidencia = m_iPaginaActual * NUMERO_MAXIMO_INCIDENCIAS * NUMERO_COLUMNAS_GRID
            End If

            m_iUltimaIncidencia = iOrdenUltimaIncidencia
            Dim iResto As Integer = iOrdenUltimaIncidencia - iOrdenPrimeraIncidencia

            ' Blocks filled on this page, rounded up: 22 entries with 38 rows fill 1 block.
            m_iIndiceUltimoGrupoColumnas = iResto \ NUMERO_MAXIMO_INCIDENCIAS
            If iResto Mod NUMERO_MAXIMO_INCIDENCIAS <> 0 Then
                m_iIndiceUltimoGrupoColumnas += 1
            End If

            ' Orden_1 of a folded row is the 1-based position of its block-1 entry, so this keeps
            ' the rows whose first entry lies on this page. With no entries, page and total are
            ' both 0, first becomes -114 in the 3-block layout, last becomes 0, and the range is
            ' empty.
            m_dViewIncidencias.RowFilter = "(Orden_1 > " & Database.QueryLiteral.FromNumber(iOrdenPrimeraIncidencia) & ") AND " & _
                                            "(Orden_1 < " & Database.QueryLiteral.FromNumber(iOrdenUltimaIncidencia + 1) & ")"

            'Control botones paginación.
            If m_iTotalPaginas = m_iPaginaActual Then
                ' Next is disabled on the last page, and also when the list is empty, because the
                ' page and the total are then both 0.
                btnSiguiente.Enabled = False
            Else
                btnSiguiente.Enabled = True
            End If

            If m_iPaginaActual = 1 Or m_iPaginaActual = 0 Then
                btnAnterior.Enabled = False
            Else
                btnAnterior.Enabled = True
            End If
            lblPaginacion.Text = CStr(m_iPaginaActual) + " de " + CStr(m_iTotalPaginas)
            lblPaginacion.Refresh()
            btnSiguiente.Refresh()
            btnAnterior.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Flattens m_dSetIncidencias into the seven Columnas fields, all stored as strings. Titles are
    ''' trimmed, and incident titles get one leading space so they sit indented under group titles.
    ''' Orden is the 1-based position that paging depends on, and Seleccion is ' ' for ids in the
    ''' saved list.
    ''' </summary>
    Private Sub GetDataTableIncidencias()
        Try
            m_dTableIncidencias = New DataTable(TABLA_TIPOS_INCIDENCIAS)
            m_dTableIncidencias.Columns.Add("Retiene_1")
            m_dTableIncidencias.Columns.Add("Seleccion_1")
            m_dTableIncidencias.Columns.Add("Id_Incidencia_1")
            m_dTableIncidencias.Columns.Add("Incidencia_1")
            m_dTableIncidencias.Columns.Add("Id_Grupo_1")
            m_dTableIncidencias.Columns.Add("Orden_1")
            m_dTableIncidencias.Columns.Add("Texto_1")
            Dim i As Integer
            Dim dataRow As DataRow
            For i = 0 To m_dSetIncidencias.Tables(0).Rows.Count - 1
                dataRow = m_dTableIncidencias.NewRow
                dataRow.Item(Columnas.Retiene) = m_dSetIncidencias.Tables(0).Rows(i).Item("Reten")
                dataRow.Item(Columnas.Id_Incidencia) = m_dSetIncidencias.Tables(0).Rows(i).Item("Id_Incidencia")
                dataRow.Item(Columnas.Incidencia) = m_dSetIncidencias.Tables(0).Rows(i).Item("Incidencia").ToString.Trim
                If dataRow.Item(Columnas.Retiene) <> CLAVE_CELDA_GRUPO Then
                    dataRow.Item(Columnas.Incidencia) = " " & dataRow.Item(Columnas.Incidencia)
                End If
                dataRow.Item(Columnas.Id_Grupo) = m_dSetIncidencias.Tables(0).Rows(i).Item("Id_Grupo")
                dataRow.Item(Columnas.Orden) = i + 1
                dataRow.Item(Columnas.Texto) = m_dSetIncidencias.Tables(0).Rows(i).Item("Texto").ToString.Trim
                If m_oArrayIncidenciasGuardadas.Contains(CInt(dataRow.Item(Columnas.Id_Incidencia))) Then
                    dataRow.Item(Columnas.Seleccion) = " "
                Else
                    dataRow.Item(Columnas.Seleccion) = ""
                End If

                m_dTableIncidencias.Rows.Add(dataRow)
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Folds the flattened list into pages of R rows with B blocks each. Entries fill block 1 of R
    ''' new rows, then block 2 of the same rows, and so on; after block B, a new page starts with
    ''' new rows. With R = 38 and B = 3, entries 0-37 create rows 0-37, entries 38-75 fill block 2,
    ''' entries 76-113 fill block 3, and entry 114 creates row 38.
    ''' </summary>
    Private Sub GetDataTableIncidenciasPlegado()
        Try
            Dim iIndice As Integer
            Dim iColumna As Integer
            Dim iFila As Integer = 1
            Dim iIndiceGuardado As Integer = 0
            Dim iDatosAColocar As Integer
            Dim dataRow As DataRow

            m_dTableIncidenciasPlegado = m_dTableIncidencias.Clone
            For iColumna = 2 To NUMERO_COLUMNAS_GRID
                m_dTableIncidenciasPlegado.Columns.Add("Retiene_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Seleccion_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Id_Incidencia_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Incidencia_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Id_Grupo_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Orden_" & CStr(iColumna))
                m_dTableIncidenciasPlegado.Columns.Add("Texto_" & CStr(iColumna))
            Next

            For iIndice = 0 To m_dTableIncidencias.Rows.Count - 1
                ' At each multiple of R, the next block begins and the target row steps back by R;
                ' after the last block, new rows are started instead.
                If iIndice Mod NUMERO_MAXIMO_INCIDENCIAS = 0 And Not iIndice = 0 Then
                    If iFila < NUMERO_COLUMNAS_GRID Then
                        iFila += 1
                        iIndiceGuardado -= NUMERO_MAXIMO_INCIDENCIAS
                    Else
                        iFila = 1
                    End If
                End If
                If iFila = 1 Then
                    dataRow = m_dTableIncidenciasPlegado.NewRow
                    dataRow.Item(0) = m_dTableIncidencias.Rows(iIndice).Item(0)
                    dataRow.Item(2) = m_dTableIncidencias.Rows(iIndice).Item(2)
                    dataRow.Item(3) = m_dTableIncidencias.Rows(iIndice).Item(3)
                    dataRow.Item(4) = m_dTableIncidencias.Rows(iIndice).Item(4)
                    dataRow.Item(5) = m_dTableIncidencias.Rows(iIndice).Item(5)
                    dataRow.Item(6) = m_dTableIncidencias.Rows(iIndice).Item(6)
                    dataRow.Item(1) = m_dTableIncidencias.Rows(iIndice).Item(1)
                    m_dTableIncidenciasPlegado.Rows.Add(dataRow)
                Else
                    ' Block k's fields start at column 7*(k-1), in the same order as block 1.
                    iDatosAColocar = 7 * (iFila - 1)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(0 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(0)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(2 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(2)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(3 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(3)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(4 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(4)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(6 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(6)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(5 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(5)
                    m_dTableIncidenciasPlegado.Rows(iIndiceGuardado).Item(1 + iDatosAColocar) = m_dTableIncidencias.Rows(iIndice).Item(1)
                End If
                iIndiceGuardado += 1
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Works like GetDataTableIncidencias, but keeps only rows whose group is in dSetGrupos,
    ''' numbering Orden 1, 2, and so on over the kept rows so paging still works.
    ''' </summary>
    Private Sub GetDataTableIncidenciasAbreviado(ByVal dSetGrupos As DataSet)
        Dim i As Integer
        Dim dataRow As DataRow
        Dim iNumeroIncidencia As Integer = 0
        Dim arrayDataSet As New ArrayList

        Try
            For i = 0 To dSetGrupos.Tables(0).Rows.Count - 1
                arrayDataSet.Add(CInt(dSetGrupos.Tables(0).Rows(i).Item("Id_Grupo")))
            Next

            m_dTableIncidencias = New DataTable(TABLA_TIPOS_INCIDENCIAS)
            m_dTableIncidencias.Columns.Add("Retiene_1")
            m_dTableIncidencias.Columns.Add("Seleccion_1")
            m_dTableIncidencias.Columns.Add("Id_Incidencia_1")
            m_dTableIncidencias.Columns.Add("Incidencia_1")
            m_dTableIncidencias.Columns.Add("Id_Grupo_1")
            m_dTableIncidencias.Columns.Add("Orden_1")
            m_dTableIncidencias.Columns.Add("Texto_1")

            For i = 0 To m_dSetIncidencias.Tables(0).Rows.Count - 1
                If arrayDataSet.Contains(CInt(m_dSetIncidencias.Tables(0).Rows(i).Item("Id_Grupo"))) Then
                    dataRow = m_dTableIncidencias.NewRow
                    dataRow.Item(Columnas.Retiene) = m_dSetIncidencias.Tables(0).Rows(i).Item("Reten")
                    dataRow.Item(Columnas.Id_Incidencia) = m_dSetIncidencias.Tables(0).Rows(i).Item("Id_Incidencia")
                    dataRow.Item(Columnas.Incidencia) = m_dSetIncidencias.Tables(0).Rows(i).Item("Incidencia").ToString.Trim
                    If dataRow.Item(Columnas.Retiene) <> CLAVE_CELDA_GRUPO Then
                        dataRow.Item(Columnas.Incidencia) = " " & dataRow.Item(Columnas.Incidencia)
                    End If
                    dataRow.Item(Columnas.Id_Grupo) = m_dSetIncidencias.Tables(0).Rows(i).Item("Id_Grupo")
                    dataRow.Item(Columnas.Orden) = iNumeroIncidencia + 1
                    dataRow.Item(Columnas.Texto) = m_dSetIncidencias.Tables(0).Rows(i).Item("Texto").ToString.Trim
                    If m_oArrayIncidenciasGuardadas.Contains(CInt(dataRow.Item(Columnas.Id_Incidencia))) Then
                        dataRow.Item(Columnas.Seleccion) = " "
                    Else
                        dataRow.Item(Columnas.Seleccion) = ""
                    End If
                    m_dTableIncidencias.Rows.Add(dataRow)
                    iNumeroIncidencia += 1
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
    ''' Builds a RowFilter that ORs, for each word of the search, a LIKE on the title or the text,
    ''' and applies it to an accent-free copy. From the matches it gathers the groups whose title
    ''' matched, the groups with any match, and the ids that matched. It then deletes from the live
    ''' table title rows of unmatched groups, and incidents that neither matched nor sit under a
    ''' matched title, renumbering Orden. With no match it returns False and leaves the table
    ''' unchanged.
    ''' </summary>
    Private Function GetDataTableIncidenciasFiltrado(ByVal sTextoBusqueda As String) As Boolean
        Dim dView As DataView
        Dim dTable As DataTable
        Dim arrayDataTable As New ArrayList
        Dim arrayDataTable_1 As New ArrayList
        Dim arrayDataTableAux As New ArrayList
        Dim iIndice As Integer
        Dim i As Integer
        Dim arrayTexto() As String
        Dim sFiltro As String

        Try
            ' 'muro  hormigon' splits into 'muro', '' and 'hormigon'; the empty word is skipped,
            ' which leaves two LIKE pairs joined by OR.
            arrayTexto = Trim(sTextoBusqueda).Split(" ")
            For i = 0 To arrayTexto.Length - 1
                If arrayTexto(i) <> "" Then
                    If i > 0 Then
                        sFiltro &= " OR "
                    End If
                    sFiltro &= "(Incidencia_1 LIKE '%" & arrayTexto(i) & "%') OR (Texto_1 LIKE '%" & arrayTexto(i) & "%')"

                End If
            Next

            ' Accents are removed only in a copy, so the displayed table keeps its original
            ' spelling; matches are tied back to it through group ids and incident ids.
            dTable = m_dTableIncidencias.Copy
            dView = dTable.DefaultView

            If dView.Count > 0 Then
                For iIndice = 0 To dView.Count - 1
                    dView.Item(iIndice).Item(3) = QuitarAcentos(dView.Item(iIndice).Item(3))
                    dView.Item(iIndice).Item(6) = QuitarAcentos(dView.Item(iIndice).Item(6))
                Next
            End If

            dView.RowFilter = sFiltro

            If dView.Count > 0 Then
                For iIndice = 0 To dView.Count - 1
                    If dView.Item(iIndice).Item(0) = CLAVE_CELDA_GRUPO Then
                        arrayDataTableAux.Add(dView.Item(iIndice).Item(4))
                    End If
                    If Not arrayDataTable.Contains(dView.Item(iIndice).Item(4)) Then
                        arrayDataTable.Add(dView.Item(iIndice).Item(4))
                    End If
                    If Not arrayDataTable_1.Contains(dView.Item(iIndice).Item(2)) Then
                        arrayDataTable_1.Add(dView.Item(iIndice).Item(2))
                    End If
                Next

                'Borro los grupos sin hijos
                iIndice = 0
                ' Walks the live table by index and steps back after each removal so the next row
                ' is not skipped; Orden becomes each kept row's new 1-based position.
                While iIndice < m_dTableIncidencias.Rows.Count
                    If m_dTableIncidencias.Rows(iIndice).Item(0) = CLAVE_CELDA_GRUPO Then
                        If Not arrayDataTable.Contains(m_dTableIncidencias.Rows(iIndice).Item(4)) Then
                            m_dTableIncidencias.Rows.Remove(m_dTableIncidencias.Rows(iIndice))
                            iIndice -= 1
                        Else
                            m_dTableIncidencias.Rows(iIndice).Item(5) = iIndice + 1
                        End If
                    Else
                        If arrayDataTableAux.Contains(m_dTableIncidencias.Rows(iIndice).Item(4)) Then
                            m_dTableIncidencias.Rows(iIndice).Item(5) = iIndice + 1
                        Else
                            If Not arrayDataTable_1.Contains(m_dTableIncidencias.Rows(iIndice).Item(2)) Then
                                m_dTableIncidencias.Rows.Remove(m_dTableIncidencias.Rows(iIndice))
                                iIndice -= 1
                            Else
                                m_dTableIncidencias.Rows(iIndice).Item(5) = iIndice + 1
                            End If
                        End If
                    End If
                    iIndice += 1
                End While
                Return True
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Keeps every row, title or incident, whose Id_Grupo_1 is among the given groups, using a
    ''' filter such as 'Id_Grupo_1 IN (12,57)'. It returns False, with nothing changed, when no
    ''' group was found or no row belongs to those groups. Otherwise it deletes the other rows from
    ''' the live table and renumbers Orden.
    ''' </summary>
    Private Function GetDataTableIncidenciasFiltradoPorGrupo(ByVal dSetGrupos As DataSet) As Boolean
        Dim dView As DataView
        Dim dTable As DataTable
        Dim arrayDataTable As New ArrayList
        Dim iIndice As Integer
        Dim i As Integer
        Dim sFiltro As String = "("

        Try
            If dSetGrupos.Tables(0).Rows.Count = 0 Then
                Return False
            End If
            For i = 0 To dSetGrupos.Tables(0).Rows.Count - 1
                If sFiltro <> "(" Then
                    sFiltro &= ","
                End If
                sFiltro &= dSetGrupos.Tables(0).Rows(i).Item("Id_Grupo")
            Next
            sFiltro = "Id_Grupo_1 IN " & sFiltro & ")"
            dTable = m_dTableIncidencias.Copy
            dView = dTable.DefaultView
            If dView.Count > 0 Then
                For iIndice = 0 To dView.Count - 1
                    dView.Item(iIndice).Item(3) = QuitarAcentos(dView.Item(iIndice).Item(3))
                    dView.Item(iIndice).Item(6) = QuitarAcentos(dView.Item(iIndice).Item(6))
                Next
            End If

            dView.RowFilter = "(" & sFiltro & ")"

            If dView.Count > 0 Then
                For iIndice = 0 To dView.Count - 1
                    If Not arrayDataTable.Contains(dView.Item(iIndice).Item(4)) Then
                        arrayDataTable.Add(dView.Item(iIndice).Item(4))
                    End If
                Next
                'Borro los grupos sin hijos
                iIndice = 0
                While iIndice < m_dTableIncidencias.Rows.Count
                    If Not arrayDataTable.Contains(m_dTableIncidencias.Rows(iIndice).Item(4)) Then
                        m_dTableIncidencias.Rows.Remove(m_dTableIncidencias.Rows(iIndice))
                        iIndice -= 1
                    Else
                        m_dTableIncidencias.Rows(iIndice).Item(5) = iIndice + 1
                    End If
                    iIndice += 1
                End While
                Return True
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the document's work type and title type, storing the work type id and both names, then
    ''' fills m_dSetGrupos with the related groups in the current language. Each of the two lookup
    ''' tables must contain at least one row, because row 0 is read directly.
    ''' </summary>
    Private Sub GetDataSetGrupos()
        Dim dbQuery As IDbCommand
        Dim oCacheDocumental As CacheBDCliente
        Dim dSet As New DataSet
        Dim iIdTipoTitulo As Integer
        Dim oDocumento As Documento

        Try
            oCacheDocumental = New CacheBDCliente
            oDocumento = New Documento
            If Not m_dSetGrupos Is Nothing Then
                m_dSetGrupos.Dispose()
            End If
            m_dSetGrupos = New DataSet

            dSet = oDocumento.GetTipoTrabajoTipoTituloDeDocumento(m_iIdExpediente, m_iIdDocumento, m_iIdiomaIncidencias)
            m_sTipoTrabajo = dSet.Tables(TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS).Rows(0)("Nombre").ToString
            m_iIdTipoTrabajo = CInt(dSet.Tables(TABLA_TIPOS_DOCUMENTOS_TRABAJOS_GRUPOS).Rows(0)("Id_Tipo_Trabajo_Grupo").ToString)
            m_sTipoTitulo = dSet.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Nombre").ToString
            iIdTipoTitulo = CInt(dSet.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Id_Tipo_Documento_Titulo").ToString)
            ' m_iIdTipoCarpeta is -2 after the folderless Carga, which leaves out the folder
            ' condition.
            dbQuery = GetConsultaGrupos(m_iIdTipoTrabajo, iIdTipoTitulo, m_iIdTipoCarpeta, m_iIdiomaIncidencias)
            oCacheDocumental.DameTablaSelect(m_dSetGrupos, TABLA_TIPOS_INCIDENCIAS_RELACIONES, dbQuery.CommandText)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub GetDataSetGruposPadre()
        Dim dbQuery As IDbCommand
        Dim oCacheDocumental As CacheBDCliente

        Try
            oCacheDocumental = New CacheBDCliente

            If Not m_dSetGruposPadre Is Nothing Then
                m_dSetGruposPadre.Dispose()
            End If
            m_dSetGruposPadre = New DataSet

            dbQuery = GetConsultaGruposPadre(m_iIdiomaIncidencias)
            oCacheDocumental.DameTablaSelect(m_dSetGruposPadre, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the groups whose text contains sTexto and appends, for each one, all the
    ''' descendants found by getDataSetHijosRecursivo. A group found both directly and as a
    ''' descendant appears twice, which the IN list built from this result tolerates.
    ''' </summary>
    Private Function GetDataSetGruposFiltrado(ByVal sTexto As String) As DataSet
        Dim dbQuery As IDbCommand
        Dim dSetCopia As New DataSet
        Dim dSetResult As New DataSet
        Dim dSetAux As New DataSet
        Dim oCacheDocumental As CacheBDCliente
        Dim iIndice As Integer

        Try
            oCacheDocumental = New CacheBDCliente

            dbQuery = GetConsultaGruposFiltrado(sTexto)
            oCacheDocumental.DameTablaSelect(dSetCopia, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)

            dSetResult = dSetCopia.Copy

            For iIndice = 0 To dSetCopia.Tables(0).Rows.Count - 1
                dSetAux = New DataSet
                ' A fresh empty table with the result's columns collects one group's descendants
                ' before they are appended.
                dSetAux.Tables.Add(dSetResult.Tables(0).Clone)
                getDataSetHijosRecursivo(dSetCopia.Tables(0).Rows(iIndice).Item("Id_Grupo"), dSetAux)
                Utilities.AppendRowsToDataTable(dSetResult.Tables(0), dSetAux.Tables(0))
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dSetResult
    End Function

    ''' <summary>
    ''' Returns the direct children of a group in the current language, each with its own child
    ''' count.
    ''' </summary>
    Private Function getDataSetHijosDirectos(ByVal iIdGrupo As Integer) As DataSet
        Dim dbQuery As IDbCommand
        Dim dSetResult As New DataSet
        Dim oCacheDocumental As CacheBDCliente

        Try
            oCacheDocumental = New CacheBDCliente

            dbQuery = GetConsultaHijosDirectos(iIdGrupo, m_iIdiomaIncidencias)
            oCacheDocumental.DameTablaSelect(dSetResult, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dSetResult
    End Function

    ''' <summary>
    ''' Returns the ids of a group and its descendants down to four levels, used by the abbreviated
    ''' mode of ActualizaPagina.
    ''' </summary>
    Private Function getDataSetDescencientes(ByVal iIdGrupo As Integer) As DataSet
        Dim dbQuery As IDbCommand
        Dim dSetResult As New DataSet
        Dim oCacheDocumental As CacheBDCliente

        Try
            oCacheDocumental = New CacheBDCliente

            dbQuery = GetConsultaDescencientes(iIdGrupo)
            oCacheDocumental.DameTablaSelect(dSetResult, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dSetResult
    End Function

    ''' <summary>
    ''' Appends all of iIdGrupo's direct children to dSetResult, then recurses into each child whose
    ''' Num_Hijos count is positive, so the whole subtree ends up in dSetResult. Recursion ends only
    ''' if the Id_Grupo_Padre links contain no cycle.
    ''' </summary>
    Private Sub getDataSetHijosRecursivo(ByVal iIdGrupo As Integer, ByRef dSetResult As DataSet)
        Dim dbQuery As IDbCommand
        Dim dSetHijosDirectos As New DataSet
        Dim oCacheDocumental As CacheBDCliente
        Dim iIndice As Integer

        Try
            oCacheDocumental = New CacheBDCliente

            dbQuery = GetConsultaHijosDirectos(iIdGrupo, m_iIdiomaIncidencias)
            oCacheDocumental.DameTablaSelect(dSetHijosDirectos, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)
            Utilities.AppendRowsToDataTable(dSetResult.Tables(0), dSetHijosDirectos.Tables(0))
            For iIndice = 0 To dSetHijosDirectos.Tables(0).Rows.Count - 1
                If dSetHijosDirectos.Tables(0).Rows(iIndice).Item("Num_Hijos") > 0 Then
                    getDataSetHijosRecursivo(dSetHijosDirectos.Tables(0).Rows(iIndice).Item("Id_Grupo"), dSetResult)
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
    ''' Shows the styled, translated input box modally and returns its answer, or an empty string
    ''' when it is not confirmed with OK; the search methods treat an empty string as nothing to do.
    ''' The form is disposed in every case.
    ''' </summary>
    Private Function PedirTextoBusqueda()
        Dim frmBuscar As FormInputBox = Nothing
        Dim sFiltro As String = ""
        Try
            frmBuscar = New FormInputBox
            frmBuscar.ResourceKeyForText = "TextBusquedaIncidencias"
            frmBuscar.ResourceKeyForQuestion = "TextBuscarIncidencias"
            frmBuscar.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            frmBuscar.ApplyStyle(Constantes.oEstilo)
            frmBuscar.ChangeLanguage(ResourcesPool.Manager)
            frmBuscar.Respuesta = ""

            If frmBuscar.ShowDialog() = DialogResult.OK Then
                sFiltro = frmBuscar.Respuesta.ToString
            End If
            Return sFiltro
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not frmBuscar Is Nothing Then
                frmBuscar.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns a group's full and short names in the current language through the ByRef arguments.
    ''' A group with no row in that language makes Rows(0) throw, so the calling load fails with
    ''' LogSavedException.
    ''' </summary>
    Private Sub DameNombreGrupo(ByVal iIdgrupo As Integer, ByRef sNombre As String, ByRef sNombreCorto As String)
        Dim oCacheDocumental As CacheBDCliente
        Dim dbQuery As IDbCommand
        Dim dSet As DataSet = New DataSet
        Try
            oCacheDocumental = New CacheBDCliente
            dbQuery = GetNombreGrupo(iIdgrupo, m_iIdiomaIncidencias)
            oCacheDocumental.DameTablaSelect(dSet, TABLA_TIPOS_INCIDENCIAS_GRUPOS, dbQuery.CommandText)
            sNombre = dSet.Tables(0).Rows(0).Item("Texto")
            sNombreCorto = dSet.Tables(0).Rows(0).Item("Texto_Corto")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
