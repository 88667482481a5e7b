' Loads the notes attached to one document of a case file from the ComRegDoc.Documento server
' component and shows them in a list view. Each row gets an icon for a retaining or non-retaining
' note, and several collections are kept in step with the rows by index: a working DataTable, the
' note texts, the saved note-type ids, the active ids and the numbers of deleted notes. Carga
' fills all of them. AñadirIncidencia, the double-click editor, IntroducirShortcut and Eliminar
' change only local state and raise the unsaved flag. GuardarIncidencias then sends inserts,
' updates and deletions, reloads, and, for users with the Visado permission, marks the document as
' held back or as fit. Activar and Desactivar write to the server at once and set
' m_bComprobarMarcado, so a later ComprobarMarcadoDocumento call works out the marking again.
Imports System.Resources
Imports System.Text

Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports ComRegDoc = SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor

Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Gui

''' <summary>
''' Clase UCIncidenciasDocumento. Muestra las incidencias que tiene un documento
''' </summary>
Public Class UCIncidenciasDocumento
    Inherits WinUserControl
    Implements IResourceKeys

#Region "Delegates"

    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    Public Delegate Sub KeyClickEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Event FormShow As FormShowEventHandler
    ''' <summary>
    ''' Raised by key_Click to pass F1 to F5, F7, Ctrl+V and Ctrl+G from the list on to the host,
    ''' which decides what each key does.
    ''' </summary>
    Public Event KeyClick As KeyClickEventHandler

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Column positions in m_dTableIncidenciasDocumento, which is read and written by index. The
    ''' table returned by DameIncidenciasDocumento must keep this order, and AñadirIncidencia fills
    ''' new rows through these positions. Usuario_Alta is only written when TORNERA is False.
    ''' </summary>
    Private Enum Columnas As Integer
        NumIncidencia = 0
        IdIncidencia = 1
        FechaAltaIncidencia = 2
        FechaBajaIncidencia = 3
        TipoIncidencia = 4
        TextoIncidencia = 5
        Retiene = 6
        Usuario = 7
        Usuario_Alta = 8
    End Enum

    ''' <summary>
    ''' Positions of the list view subitems and columns, used for widths and for writing cells.
    ''' AñadirIncidencia adds subitems in this order: start date, empty end date, type, retains
    ''' flag, user, and one more user column when TORNERA is False. That extra column is index 5 in
    ''' EstablecerAnchoColumnas.
    ''' </summary>
    Private Enum ColumnasListView As Integer
        FechaAltaIncidencia = 0
        FechaBajaIncidencia = 1
        TipoIncidencia = 2
        Retiene = 3
        Usuario = 4
    End Enum

    ''' <summary>
    ''' Indexes into ImageListIncidencias. They match the order of oArrayRecursosImagenes as
    ''' InicializarImageList loads it: 0 is the held-back document icon, 1 a retaining note, 2 a
    ''' non-retaining note. The literals 1 and 2 used for ImageIndex elsewhere mean Incidencia and
    ''' Observacion.
    ''' </summary>
    Private Enum Imagenes As Integer
        DocumentoRetenido
        Incidencia
        Observacion
    End Enum

    Private Const RETIENE As Integer = 0
    ''' <summary>
    ''' Passed as -1 for each numeric argument of ActualizarCFODiligencia that
    ''' MarcarDocumentoRetenido has no value for.
    ''' </summary>
    Private Const VALOR_NO_VALIDO As Integer = -1
    ''' <summary>
    ''' Number of characters per tooltip line when ListViewIncidencias_MouseMove wraps a note text.
    ''' </summary>
    Private Const ANCHO_TOOLTIP As Integer = 100

#End Region

#Region "Atributos"

    ''' <summary>
    ''' Name of the table that CacheBDCliente fills with the shortcut query result in
    ''' GetDataSetIncidencias.
    ''' </summary>
    Private Const TABLA_TIPOS_INCIDENCIAS = "Tipos_Incidencias_Incidencias"

    ''' <summary>
    ''' Image resource keys. Their order sets the image indexes named by Imagenes, and the first key
    ''' is also the picture shown next to the held-back label.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgIconoDocumentoRetenido", "ImgIconoIncidenciaMarcadaRetiene", _
    "ImgIconoIncidenciaMarcadaNoRetiene"}

    ''' <summary>
    ''' Last dataset returned by DameIncidenciasDocumento. The code reads its "Incidencias" table
    ''' and its "PendienteModificacionTecnica" table.
    ''' </summary>
    Private m_dSetIncidenciasDocumento As DataSet
    ''' <summary>
    ''' Working table whose row i stands for list item i. A new row holds NumIncidencia 0 until
    ''' GuardarIncidencias inserts it and writes back the number the server returns.
    ''' </summary>
    Private m_dTableIncidenciasDocumento As DataTable
    ''' <summary>
    ''' Note texts, one per row and in the same order. Tooltips and the insert and update calls read
    ''' the text from here, not from the table.
    ''' </summary>
    Private m_oArrayTextosIncidencias As ArrayList
    ''' <summary>
    ''' NumIncidencia values of rows removed with btnEliminar. Each one is sent to
    ''' BorrarIncidenciaDocumento on the next save, then the list is cleared.
    ''' </summary>
    Private m_oArrayIncidenciasBorradas As ArrayList
    ''' <summary>
    ''' Note-type ids (id_incidencia), one per row and in row order. AñadirIncidencia checks it with
    ''' Contains to choose between adding a row and editing the selected one.
    ''' </summary>
    Private m_oArrayIncidenciasGuardadas As ArrayList
    ''' <summary>
    ''' Note-type ids of the rows that have no Fecha_Baja. Rows are added and removed by value
    ''' rather than by index.
    ''' </summary>
    Private m_oArrayIncidenciasGuardadasActivas As ArrayList
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' Language id passed to DameIncidenciasDocumento and to the shortcut query, so note titles and
    ''' texts come back in this language.
    ''' </summary>
    Private m_iIdiomaIncidencias As Integer
    ''' <summary>
    ''' Index of the row whose tooltip is showing, or -1 for none. Moving the mouse within the same
    ''' row does not rebuild the tooltip.
    ''' </summary>
    Private m_iHitRow As Integer
    ''' <summary>
    ''' Whether the document is currently marked as held back. Set from PendienteModificacionTecnica
    ''' on load, and changed by the two marking methods. It decides which of MarcarDocumentoRetenido
    ''' or MarcarDocumentoApto does anything.
    ''' </summary>
    Private m_bDocumentoRetenido As Boolean

    Private m_bControlCambios As Boolean
    ''' <summary>
    ''' Set once Carga or ChangeLanguage has run, so the first ChangeLanguage call always records
    ''' the language.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean
    Private m_bHayCambiosSinGuardar As Boolean
    ''' <summary>
    ''' Set by btnActivar and btnDesactivar after their direct server writes, and cleared by
    ''' GuardarIncidencias. ComprobarMarcadoDocumento does nothing while it is False.
    ''' </summary>
    Private m_bComprobarMarcado As Boolean
    Private m_bMarcarDocumentoRetenido As Boolean
    Private m_posMouse As Point
    Private oImageList As ImageList

    Friend WithEvents frmEditorIncidencias As FormEditorIncidencias

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Returns the field itself, so callers see later changes to it. Carga puts a new ArrayList in
    ''' place, so a reference taken before Carga keeps pointing at the old list.
    ''' </summary>
    Public ReadOnly Property IncidenciasGuardadas() As ArrayList
        Get
            Return m_oArrayIncidenciasGuardadas
        End Get
    End Property

    Public ReadOnly Property IncidenciasGuardadasActivas() As ArrayList
        Get
            Return m_oArrayIncidenciasGuardadasActivas
        End Get
    End Property


    ''' <summary>
    ''' True after any add, edit or delete that is still waiting for GuardarIncidencias, and False
    ''' after a save. Activar and Desactivar do not set it, because they write to the server at
    ''' once.
    ''' </summary>
    Public ReadOnly Property HayCambiosSenGardar() As Boolean
        Get
            Return m_bHayCambiosSinGuardar
        End Get
    End Property

    ''' <summary>
    ''' Language used on the next load. ChangeLanguage overwrites it with the current UI language
    ''' whenever that language changes.
    ''' </summary>
    Public Property Idioma() As Integer
        Get
            Return m_iIdiomaIncidencias
        End Get
        Set(ByVal Value As Integer)
            m_iIdiomaIncidencias = Value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The lists start empty here. m_oArrayIncidenciasGuardadasActivas and
    ''' m_dTableIncidenciasDocumento stay Nothing until Carga, so Carga has to run before
    ''' AñadirIncidencia or GuardarIncidencias.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        m_iIdiomaIncidencias = CInt(ResourcesPool.ActualLanguage)
        m_oArrayTextosIncidencias = New ArrayList
        m_oArrayIncidenciasBorradas = New ArrayList
        m_oArrayIncidenciasGuardadas = New ArrayList
        ListViewIncidencias.Focus()
        m_bControlCambios = True
        m_bHayCambiosSinGuardar = False
        m_bComprobarMarcado = False
        SetResourceKeys()
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Only assigns resource keys; the texts and image are applied when the base class changes
    ''' language. As in the rest of the class, a LogSavedException is rethrown as it is, and any
    ''' other exception is first logged remotely and then replaced by a LogSavedException.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.PictureDocumentoRetenido.ResourceKeyForImage = oArrayRecursosImagenes(0)
            Me.LabelDocumentoRetenido.ResourceKeyForText = "TextPendienteModificacionesTecnicas"
            Me.btnActivar.ResourceKeyForText = "TextActivar"
            Me.btnDesactivar.ResourceKeyForText = "TextDesactivar"
            Me.btnEliminar.ResourceKeyForText = "TextEliminar"
            Me.btnZoom.ResourceKeyForText = "TextZoomIncidencias"
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Records the new UI language only when it differs from the last one seen, or on the first
    ''' call. It does not reload the notes, so notes show in the new language only after the next
    ''' Carga or save. As a UI entry point it shows errors instead of rethrowing them.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            If m_iCurrentLanguage <> CInt(ResourcesPool.ActualLanguage) Or Not m_bLenguajeCargado Then
                m_iCurrentLanguage = CInt(ResourcesPool.ActualLanguage)
                m_iIdiomaIncidencias = CInt(ResourcesPool.ActualLanguage)
                m_bLenguajeCargado = True
            End If

            ' Buttons stay disabled until the user clicks a row again.
            HabilitarBotones(False)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Column widths are applied again on each refresh, because binding rebuilds the columns.
    ''' </summary>
    Public Sub Refresca()
        Try
            ListViewIncidencias.Refresh()
            LabelDocumentoRetenido.Refresh()
            PictureDocumentoRetenido.Refresh()
            EstablecerAnchoColumnas()
            Me.Refresh()
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Carga la primera vez que se llama sin actualizar el refresh. Será el objeto que lo contiene
    ''' el que llame el refresh si es él llamante
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de un expediente</param>
    ''' <param name="iIdDocumento">Identificador de un documento</param>
    Public Sub Carga(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Try
            ' Fresh ArrayList instances are created, so lists handed out earlier through the
            ' properties are left as they were.
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_oArrayTextosIncidencias = New ArrayList
            m_oArrayIncidenciasBorradas = New ArrayList
            m_oArrayIncidenciasGuardadas = New ArrayList
            m_oArrayIncidenciasGuardadasActivas = New ArrayList

            HabilitarBotones(False)
            ' Resetting the hovered row makes the next mouse move rebuild the tooltip from the new
            ' texts.
            m_iHitRow = -1
            m_bLenguajeCargado = True

            ' BeginUpdate and EndUpdate hold back repainting while the list is bound and its icons
            ' are set. The image list is loaded first because RellenarListViewIncidencias sets
            ' ImageIndex on every row.
            ListViewIncidencias.BeginUpdate()

            Me.InicializarImageList()

            Me.RellenarListViewIncidencias()

            EstablecerAnchoColumnas()

            ListViewIncidencias.EndUpdate()

            Refresca()

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub

    ''' <summary>
    ''' Añade una incidencia al List View y la marca como modificada o nueva en la tabla
    ''' </summary>
    ''' <param name="iIdIncidencia">Identificador de la incidencia</param>
    ''' <param name="sTipoIncidencia">Descripción del idioma de esta incidencia</param>
    ''' <param name="sTextoIncidencia">Texto de la incidencia</param>
    ''' <param name="bNuevaIncidencia">True si es una incidencia nueva False si ya existía previamente</param>
    Public Sub AñadirIncidencia(ByVal iIdIncidencia As Integer, ByVal sTipoIncidencia As String, _
    ByVal sTextoIncidencia As String, ByVal bNuevaIncidencia As Boolean, ByVal iRetiene As Integer)
        Dim oListItem As ListViewItem
        Dim oListViewSubItem As ListViewItem.ListViewSubItem
        Dim oDataRow As DataRow

        Try

            ' Texts longer than 7000 characters are not stored. The user shortens the text in
            ' FormEditorIncidencias, and the method calls itself with the edited text, so it
            ' repeats until the text fits or the editor is cancelled. A 7001-character text shows
            ' the message and opens the editor; cancelling drops the note.
            If sTextoIncidencia.Length > 7000 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextTextoIncidenciaDemasiadoLargo"))

                frmEditorIncidencias = New FormEditorIncidencias(sTextoIncidencia)
                If frmEditorIncidencias.ShowDialog = DialogResult.OK Then
                    AñadirIncidencia(iIdIncidencia, sTipoIncidencia, frmEditorIncidencias.TextoIncidencia, bNuevaIncidencia, iRetiene)
                End If

            Else
                ' A row is added when bNuevaIncidencia is True, or when the note type is not in
                ' the list yet. IntroducirShortcut always passes True, so the same type can be
                ' added twice. The double-click editor passes False for a type already listed, so
                ' it takes the edit branch.
                If Not m_oArrayIncidenciasGuardadas.Contains(iIdIncidencia) Or bNuevaIncidencia Then

                    oDataRow = m_dTableIncidenciasDocumento.NewRow
                    ' NumIncidencia 0 marks the row as unsaved. GuardarIncidencias inserts each
                    ' such row and stores the returned number in this cell.
                    oDataRow(Columnas.NumIncidencia) = 0
                    oDataRow.Item(Columnas.IdIncidencia) = iIdIncidencia
                    m_oArrayIncidenciasGuardadas.Add(iIdIncidencia)
                    m_oArrayIncidenciasGuardadasActivas.Add(iIdIncidencia)

                    ' The start date is written as dd/MM/yyyy text, both in the list and in the
                    ' table.
                    oListItem = ListViewIncidencias.Items.Add(Now.ToString("dd/MM/yyyy"))
                    oDataRow.Item(Columnas.FechaAltaIncidencia) = Now.ToString("dd/MM/yyyy")
                    oListViewSubItem = New ListViewItem.ListViewSubItem

                    ' The empty end-date subitem keeps the following subitems at the positions
                    ' given by ColumnasListView.
                    oListViewSubItem.Text = ""
                    oListItem.SubItems.Add(oListViewSubItem)
                    oDataRow.Item(Columnas.FechaBajaIncidencia) = DBNull.Value
                    oListViewSubItem = New ListViewItem.ListViewSubItem

                    oListViewSubItem.Text = Trim(sTipoIncidencia)
                    oListItem.SubItems.Add(oListViewSubItem)
                    oDataRow.Item(Columnas.TipoIncidencia) = Trim(sTipoIncidencia)

                    oDataRow.Item(Columnas.TextoIncidencia) = sTextoIncidencia
                    oListViewSubItem = New ListViewItem.ListViewSubItem
                    ' The retains value goes into a subitem whose column EstablecerAnchoColumnas
                    ' sets to width 0, so it is kept in the row but not seen.
                    oListViewSubItem.Text = iRetiene.ToString
                    oListItem.SubItems.Add(oListViewSubItem)
                    oDataRow.Item(Columnas.Retiene) = iRetiene

                    'Visualizamos el usuario creador de la incidencia
                    oListViewSubItem = New ListViewItem.ListViewSubItem
                    oListViewSubItem.Text = EstadoDeUsuario.UsuarioConectado
                    oListItem.SubItems.Add(oListViewSubItem)
                    oDataRow.Item(Columnas.Usuario) = EstadoDeUsuario.UsuarioConectado
                    'Usuario Alta (no en modo estudio)
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        oListViewSubItem = New ListViewItem.ListViewSubItem
                        oListViewSubItem.Text = EstadoDeUsuario.UsuarioConectado
                        oListItem.SubItems.Add(oListViewSubItem)
                        oDataRow.Item(Columnas.Usuario_Alta) = EstadoDeUsuario.UsuarioConectado
                    End If

                    m_dTableIncidenciasDocumento.Rows.Add(oDataRow)
                    m_oArrayTextosIncidencias.Add(sTextoIncidencia)
                    m_bControlCambios = False
                Else
                    ' The edit branch changes the selected row in the table, the text list and the
                    ' list view, all by the same SelectedIndices(0). This only holds while the
                    ' three stay aligned, and it needs an item to be selected.
                    ListViewIncidencias.BeginUpdate()
                    m_dTableIncidenciasDocumento.Rows(ListViewIncidencias.SelectedIndices.Item(0)).Item(Columnas.TextoIncidencia) = sTextoIncidencia
                    m_dTableIncidenciasDocumento.Rows(ListViewIncidencias.SelectedIndices.Item(0)).Item(Columnas.Usuario) = EstadoDeUsuario.UsuarioConectado
                    m_oArrayTextosIncidencias.Item(ListViewIncidencias.SelectedIndices.Item(0)) = sTextoIncidencia
                    ListViewIncidencias.Items.Item(ListViewIncidencias.SelectedIndices.Item(0)).SubItems(ColumnasListView.Usuario).Text = EstadoDeUsuario.UsuarioConectado
                    ListViewIncidencias.EndUpdate()
                    ListViewIncidencias.Refresh()
                End If
                Dim iIndice As Integer
                ' Resets every row's icon from the table's Retiene value: 1 gives image 1
                ' (retaining note), anything else gives image 2. A row with Retiene 0 therefore
                ' shows the non-retaining icon.
                For iIndice = 0 To m_dTableIncidenciasDocumento.Rows.Count - 1
                    If m_dTableIncidenciasDocumento.Rows.Item(iIndice).Item("Retiene") = 1 Then
                        ListViewIncidencias.Items().Item(iIndice).ImageIndex = 1
                    Else
                        ListViewIncidencias.Items().Item(iIndice).ImageIndex = 2
                    End If
                Next

                m_bHayCambiosSinGuardar = True

                ' Buttons are disabled because the selection may no longer match what was just
                ' changed.
                HabilitarBotones(False)

                EstablecerAnchoColumnas()
                Refresca()

            End If

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Controla el estado de los botones
    ''' </summary>
    ''' <param name="bValue">Estado</param>
    Public Sub HabilitarBotones(ByVal bValue As Boolean)
        ' Under TORNERA, DesHabilitarBotonesParaTorneRa disables and hides the buttons afterwards,
        ' so bValue True has no effect there.
        Try
            btnActivar.Enabled = bValue
            btnDesactivar.Enabled = bValue
            btnEliminar.Enabled = bValue

            DesHabilitarBotonesParaTorneRa()

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    Friend Sub GuardarIncidencias(ByVal iIdTipoDocumentoTitulo As Integer)
        Dim iIndice As Integer
        Dim dRow As DataRow
        Dim oDocumentosRD As ComRegDoc.Documento
        Dim bHayCambiosRetenido As Boolean
        Dim oDataRowRetenido() As DataRow
        Dim dTableJustificante As DataTable
        Dim dTableAux As DataTable

        Try

            oDocumentosRD = New ComRegDoc.Documento
            bHayCambiosRetenido = False

            ' Goes over the rows by list position, which matches the table row and the text index.
            ' Rows with NumIncidencia 0 are inserted and get their server number back. Other rows
            ' are updated only when RowState is Modified, for example after an edit or after
            ' Activar or Desactivar wrote to the row's cells.
            For iIndice = 0 To ListViewIncidencias.Items().Count - 1
                dRow = m_dTableIncidenciasDocumento.Rows(iIndice)
                If CInt(dRow.Item(Columnas.NumIncidencia)) = 0 Then
                    dRow.Item(Columnas.NumIncidencia) = oDocumentosRD.InsertarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, CInt(dRow.Item(Columnas.IdIncidencia)), CStr(m_oArrayTextosIncidencias.Item(iIndice)), EstadoDeUsuario.UsuarioConectado)
                    m_bControlCambios = True
                Else
                    If dRow.RowState = DataRowState.Modified Then
                        oDocumentosRD.ActualizarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, CInt(dRow.Item(Columnas.NumIncidencia)), CInt(dRow.Item(Columnas.IdIncidencia)), CStr(m_oArrayTextosIncidencias.Item(iIndice)), EstadoDeUsuario.UsuarioConectado)
                        m_bControlCambios = True
                    End If
                End If
            Next
            ' Deletions are sent after the inserts and updates, using the NumIncidencia each
            ' removed row had.
            For iIndice = 0 To m_oArrayIncidenciasBorradas.Count - 1
                oDocumentosRD.BorrarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, CInt(m_oArrayIncidenciasBorradas.Item(iIndice)))
                m_bControlCambios = True
            Next


            ' Reload and re-marking happen only while m_bControlCambios is True. It starts True in
            ' the constructor, AñadirIncidencia clears it, and a successful insert, update or
            ' deletion sets it again.
            If m_bControlCambios Then
                ' The reloaded table is copied twice. dTableJustificante loses its display-only
                ' columns and is bound to the list. dTableAux keeps every column and becomes the
                ' new working table.
                oDocumentosRD = New ComRegDoc.Documento
                dTableJustificante = New DataTable
                dTableAux = New DataTable
                m_dSetIncidenciasDocumento = oDocumentosRD.DameIncidenciasDocumento(m_iIdExpediente, m_iIdDocumento, m_iIdiomaIncidencias)
                dTableJustificante = m_dSetIncidenciasDocumento.Tables("Incidencias").Copy
                dTableAux = dTableJustificante.Copy
                Dim sColumns() As String = {"Tipo_Incidencia", "Fecha_Alta", "Fecha_Baja", "Retiene", _
                "Ultima_Modificacion", "Alta"}
                Utilities.DeleteColumnsFromTable(dTableJustificante, sColumns)
                ' Here, as in ComprobarMarcadoDocumento, only a note without Fecha_Baja and with
                ' Retiene = 1 leads to the held-back marking.
                oDataRowRetenido = m_dSetIncidenciasDocumento.Tables("Incidencias").Select("fecha_Baja is null and Retiene = 1")
                If oDataRowRetenido.GetLength(0) > 0 Then
                    bHayCambiosRetenido = True
                End If

                ' Only users with the Visado permission cause the document to be marked held back
                ' or fit.
                If PermisosUsuario.TienePermisosPara(Funcionalidades.Visado) _
                Or PermisosUsuario.TienePermisosPara(Funcionalidades.Visado) Then
                    If bHayCambiosRetenido Then
                        Me.MarcarDocumentoRetenido(iIdTipoDocumentoTitulo)
                    Else
                        Me.MarcarDocumentoApto()
                    End If
                End If
            End If

            ' The parallel lists are emptied and, when a reload happened, built again from
            ' dTableAux, so they match the rows returned by the server.
            m_oArrayIncidenciasGuardadasActivas.Clear()
            m_oArrayIncidenciasGuardadas.Clear()
            m_oArrayIncidenciasBorradas.Clear()
            m_oArrayTextosIncidencias.Clear()

            If Not dTableAux Is Nothing Then
                m_dTableIncidenciasDocumento = dTableAux
                For iIndice = 0 To dTableAux.Rows.Count - 1
                    m_oArrayTextosIncidencias.Add(dTableAux.Rows(iIndice).Item("Texto"))
                    m_oArrayIncidenciasGuardadas.Add(dTableAux.Rows(iIndice).Item("id_incidencia"))
                    If dTableAux.Rows(iIndice).Item("fecha_baja") Is DBNull.Value Then
                        m_oArrayIncidenciasGuardadasActivas.Add(dTableAux.Rows(iIndice).Item("id_incidencia"))
                    End If

                Next
            End If

            ' The list is bound again, and icons follow the same Retiene rule as in
            ' AñadirIncidencia.
            ListViewIncidencias.Bind(dTableJustificante)
            Dim oIndex As Integer
            For oIndex = 0 To m_dTableIncidenciasDocumento.Rows.Count - 1
                If m_dTableIncidenciasDocumento.Rows.Item(oIndex).Item("Retiene") = 1 Then
                    ListViewIncidencias.Items().Item(oIndex).ImageIndex = 1
                Else
                    ListViewIncidencias.Items().Item(oIndex).ImageIndex = 2
                End If
            Next

            Me.EstablecerAnchoColumnas()

            ' After a save nothing is pending, and no new marking check is needed until the next
            ' Activar or Desactivar.
            m_bHayCambiosSinGuardar = False
            m_bComprobarMarcado = False
            HabilitarBotones(False)

            LabelDocumentoRetenido.Refresh()
            PictureDocumentoRetenido.Refresh()

            Refresca()
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumentosRD = Nothing
        End Try
    End Sub

    Friend Sub IntroducirShortcut()
        Dim sArrayOfShortCuts() As String
        Dim oCollectionShortcutsIntroducidos As New ArrayList
        Dim sCollectionShortcuts As String
        Dim sIntroducidos As String
        Dim iIndice1 As Integer
        Dim iIndice2 As Integer
        Dim sShortMal As String
        Dim dDataSet As New DataSet


        Try

            Dim oObjectIncidencias As Object
            ' PedirShortcutIncidencias returns Nothing on cancel. Trim turns that into an empty
            ' string, so nothing further happens.
            oObjectIncidencias = Me.PedirShortcutIncidencias
            sIntroducidos = Trim(CStr(oObjectIncidencias))
            ' Periods count as separators. For example, "12.5, ab, 12" becomes the tokens 12, 5,
            ' ab and 12. Only numeric tokens are kept, giving "('12','5','12')" for the IN list.
            ' The collection then holds 12, 5 and 12, with repeats kept.
            sIntroducidos = sIntroducidos.Replace(".", ",")

            If sIntroducidos <> "" Then
                sArrayOfShortCuts = sIntroducidos.Split(","c)
                sCollectionShortcuts = "("
                For iIndice1 = 0 To sArrayOfShortCuts.Length - 1
                    If IsNumeric(Trim(sArrayOfShortCuts(iIndice1))) Then
                        oCollectionShortcutsIntroducidos.Add(Trim(sArrayOfShortCuts(iIndice1)))
                        If sCollectionShortcuts <> "(" Then
                            sCollectionShortcuts = sCollectionShortcuts & ","
                        End If
                        sCollectionShortcuts = sCollectionShortcuts & "'" & Trim(sArrayOfShortCuts(iIndice1)) & "'"
                    End If
                Next
                sCollectionShortcuts = sCollectionShortcuts & ")"

                ' "()" means no token was numeric, so no query is run.
                If sCollectionShortcuts <> "()" Then
                    dDataSet = GetDataSetIncidencias(sCollectionShortcuts)

                    If dDataSet.Tables(0).Rows.Count > 0 Then

                        For iIndice2 = 0 To dDataSet.Tables(0).Rows.Count - 1
                            frmEditorIncidencias = New FormEditorIncidencias(CStr(dDataSet.Tables(0).Rows(iIndice2).Item("Texto")))
                            If frmEditorIncidencias.ShowDialog = DialogResult.OK Then
                                AñadirIncidencia(CInt(dDataSet.Tables(0).Rows(iIndice2).Item("Id_Incidencia")), CStr(dDataSet.Tables(0).Rows(iIndice2).Item("Titulo")), frmEditorIncidencias.TextoIncidencia, True, CInt(dDataSet.Tables(0).Rows(iIndice2).Item("Retiene")))
                            End If

                            ' One code occurrence is removed per note row the query returned. The
                            ' While loop then repeats the editor for each further copy of the same
                            ' code, so entering 12 twice asks for two notes of that type.
                            oCollectionShortcutsIntroducidos.Remove(dDataSet.Tables(0).Rows(iIndice2).Item("Shortcut"))

                            While oCollectionShortcutsIntroducidos.Contains(dDataSet.Tables(0).Rows(iIndice2).Item("Shortcut"))
                                frmEditorIncidencias = New FormEditorIncidencias(CStr(dDataSet.Tables(0).Rows(iIndice2).Item("Texto")))
                                If frmEditorIncidencias.ShowDialog = DialogResult.OK Then
                                    AñadirIncidencia(CInt(dDataSet.Tables(0).Rows(iIndice2).Item("Id_Incidencia")), CStr(dDataSet.Tables(0).Rows(iIndice2).Item("Titulo")), frmEditorIncidencias.TextoIncidencia, True, CInt(dDataSet.Tables(0).Rows(iIndice2).Item("Retiene")))
                                End If
                                oCollectionShortcutsIntroducidos.Remove(dDataSet.Tables(0).Rows(iIndice2).Item("Shortcut"))
                            End While
                        Next
                    End If

                    ' Whatever is left in the collection had no matching note. One code gets the
                    ' singular message and several get the plural one, for example "5, 9" followed
                    ' by the text for TextCodigosNoAsociados.
                    sShortMal = ""
                    For iIndice1 = 0 To oCollectionShortcutsIntroducidos.Count - 1
                        If iIndice1 = 0 Then
                            sShortMal = sShortMal & oCollectionShortcutsIntroducidos.Item(iIndice1)
                        Else
                            sShortMal = sShortMal & ", " & oCollectionShortcutsIntroducidos.Item(iIndice1)
                        End If
                    Next

                    If oCollectionShortcutsIntroducidos.Count = 1 Then
                        sShortMal = sShortMal & " " & ResourcesPool.GetString("TextCodigoNoAsociado")
                        WinMsgForm.ShowMsg(sShortMal)
                    ElseIf oCollectionShortcutsIntroducidos.Count > 1 Then
                        sShortMal = sShortMal & " " & ResourcesPool.GetString("TextCodigosNoAsociados")
                        WinMsgForm.ShowMsg(sShortMal)
                    End If

                End If
            End If

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the active notes as HTML in FormEditorIncidencias; under TORNERA the editor gets its
    ''' own icon. When no note is active the text is empty and only a message is shown.
    ''' </summary>
    Friend Sub ZoomListView()
        Dim sTextoOrigen As String = ""
        Try

            sTextoOrigen = Me.CrearTextoVisualizacionIncidencias()

            If sTextoOrigen.Trim <> "" Then
                frmEditorIncidencias = New FormEditorIncidencias(sTextoOrigen, False)

                If ComponentesDeServidor.Constantes.TORNERA Then
                    frmEditorIncidencias.Icon = ResourcesPool.GetIcon("imgIconoCe")
                End If

                frmEditorIncidencias.ShowDialog()
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoHayIncidencias"))
            End If
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only after Activar or Desactivar have changed notes on the server. It rereads the
    ''' notes, and if any active note has Retiene = 1 it marks the document held back; otherwise it
    ''' marks it fit. The flag is not cleared here, only in GuardarIncidencias, so repeated calls
    ''' check again each time.
    ''' </summary>
    Public Sub ComprobarMarcadoDocumento(ByVal iIdTipoDocumentoTitulo As Integer)
        Dim oDocumentoRD As New ComRegDoc.Documento
        Dim dSetDocumento As New DataSet
        Dim iIndiceDataRow As Integer
        Dim oDataRow() As DataRow
        Dim bHayCambios As Boolean
        Try

            If m_bComprobarMarcado Then

                dSetDocumento = oDocumentoRD.DameIncidenciasDocumento(m_iIdExpediente, m_iIdDocumento, m_iIdiomaIncidencias)

                oDataRow = dSetDocumento.Tables("Incidencias").Select("fecha_Baja is null ")

                For iIndiceDataRow = 0 To oDataRow.GetLength(0) - 1
                    If oDataRow(iIndiceDataRow).Item("Retiene") = 1 Then
                        bHayCambios = True
                    End If
                Next

                If PermisosUsuario.TienePermisosPara(Funcionalidades.Visado) _
                Or PermisosUsuario.TienePermisosPara(Funcionalidades.Visado) Then
                    If bHayCambios Then
                        Me.MarcarDocumentoRetenido(iIdTipoDocumentoTitulo)
                    Else
                        Me.MarcarDocumentoApto()
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Clicking a row is what enables Activar, Desactivar and Eliminar. Most other actions disable
    ''' them again.
    ''' </summary>
    Private Sub listViewIncidencias_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewIncidencias.Click
        Try
            HabilitarBotones(True)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected row's text for editing. When the user confirms, it goes through
    ''' AñadirIncidencia with bNuevaIncidencia False, so an existing type is edited in place. With
    ''' nothing selected, SelectedIndices(0) throws, and the error is shown by the catch blocks.
    ''' </summary>
    Private Sub listViewIncidencias_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewIncidencias.DoubleClick
        Try
            Dim iIndice As Integer = ListViewIncidencias.SelectedIndices(0)
            frmEditorIncidencias = New FormEditorIncidencias(CStr(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.TextoIncidencia)), True, False)
            If frmEditorIncidencias.ShowDialog = DialogResult.OK Then
                AñadirIncidencia(CInt(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.IdIncidencia)), ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.TipoIncidencia).Text, frmEditorIncidencias.TextoIncidencia, False, CInt(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.Retiene)))
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Removes index iIndice from the text list, the saved-id list, the table and the list view all
    ''' together, which keeps them aligned. The active-id list is keyed by value, so the first entry
    ''' matching the type id is removed. The server delete waits for GuardarIncidencias.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Try
            If ListViewIncidencias.SelectedIndices.Count > 0 Then
                Dim iIndice As Integer = ListViewIncidencias.SelectedIndices(0)
                Dim iIdIncidencia As Integer = CInt(m_dTableIncidenciasDocumento.Rows(iIndice)("Id_Incidencia"))
                m_oArrayIncidenciasBorradas.Add(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.NumIncidencia))
                m_oArrayTextosIncidencias.RemoveAt(iIndice)
                m_oArrayIncidenciasGuardadas.RemoveAt(iIndice)
                If m_oArrayIncidenciasGuardadasActivas.Contains(iIdIncidencia) Then
                    m_oArrayIncidenciasGuardadasActivas.RemoveAt(m_oArrayIncidenciasGuardadasActivas.IndexOf(iIdIncidencia))
                End If
                m_dTableIncidenciasDocumento.Rows.Remove(m_dTableIncidenciasDocumento.Rows(iIndice))
                ListViewIncidencias.Items.Remove(ListViewIncidencias.SelectedItems(0))
                m_bHayCambiosSinGuardar = True
                ListViewIncidencias.Refresh()
            End If
            HabilitarBotones(False)
            ListViewIncidencias.Focus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnActivar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActivar.Click
        Dim oDocumentosRD As ComRegDoc.Documento
        Try
            If ListViewIncidencias.SelectedIndices.Count > 0 Then
                If ListViewIncidencias.SelectedIndices.Count > 0 Then
                    oDocumentosRD = New ComRegDoc.Documento
                    Dim iIndice As Integer = ListViewIncidencias.SelectedIndices(0)
                    ' Only rows already saved (NumIncidencia not 0) can be reactivated, because
                    ' the server call needs the note number.
                    If m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.NumIncidencia) <> 0 Then
                        ' Reactivation sets today's date as the start date in short-date form for
                        ' the current culture, and clears the end date.
                        ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.FechaAltaIncidencia).Text = Now.ToShortDateString.ToString
                        ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.FechaBajaIncidencia).Text = ""
                        m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.FechaAltaIncidencia) = Now.ToShortDateString.ToString
                        m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.FechaBajaIncidencia) = DBNull.Value
                        m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.Usuario) = EstadoDeUsuario.UsuarioConectado
                        ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.Usuario).Text = EstadoDeUsuario.UsuarioConectado
                        ' The note number sent to the server is read from
                        ' m_dTableIncidenciasDocumento, whose rows are in the same order as the
                        ' list.
                        oDocumentosRD.DarDeAltaIncidenciaDeDocumento(m_iIdExpediente, m_iIdDocumento, CInt(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.NumIncidencia)), EstadoDeUsuario.UsuarioConectado)
                        m_bComprobarMarcado = True
                        ListViewIncidencias.Refresh()
                        HabilitarBotones(False)
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNosePuedeActivarSinGuardar"))
                    End If
                End If
            End If
            ListViewIncidencias.Focus()
            HabilitarBotones(False)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for an end date and rejects it when it falls before the start date. The comparison uses
    ''' only the date part of the start, so ending a note on its start day is allowed. For example,
    ''' a start of 10 May with an end of 9 May shows TextFechaBajaDebeSerMenorFechaAlta. Cancelling
    ''' PedirFecha returns Nothing, which compares equal to "" in Visual Basic, so nothing is
    ''' changed.
    ''' </summary>
    Private Sub btnDesactivar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDesactivar.Click
        Dim oDocumentosRD As ComRegDoc.Documento
        Try
            If ListViewIncidencias.SelectedIndices.Count > 0 Then
                If ListViewIncidencias.SelectedIndices.Count > 0 Then
                    Dim sFecha As String
                    Dim dFechaAlta As Date
                    Dim iIndice As Integer = ListViewIncidencias.SelectedIndices(0)
                    If m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.NumIncidencia) <> 0 Then
                        sFecha = PedirFecha()
                        If sFecha <> "" Then
                            dFechaAlta = CDate(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.FechaAltaIncidencia))
                            If Date.Compare(CDate(sFecha), dFechaAlta.Date) < 0 Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFechaBajaDebeSerMenorFechaAlta"))
                            Else
                                ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.FechaBajaIncidencia).Text = sFecha.ToString
                                oDocumentosRD = New ComRegDoc.Documento
                                ' The note number is read from m_dTableIncidenciasDocumento here
                                ' too. The deactivation goes
                                ' straight to the server, unlike adding, editing or deleting,
                                ' which wait for GuardarIncidencias.
                                oDocumentosRD.DarDeBajaIncidenciaDeDocumento(m_iIdExpediente, m_iIdDocumento, CInt(m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.NumIncidencia)), CDate(sFecha), EstadoDeUsuario.UsuarioConectado)
                                m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.FechaBajaIncidencia) = sFecha.ToString
                                m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.Usuario) = EstadoDeUsuario.UsuarioConectado
                                ListViewIncidencias.Items(iIndice).SubItems(ColumnasListView.Usuario).Text = EstadoDeUsuario.UsuarioConectado
                                m_bComprobarMarcado = True
                                ListViewIncidencias.Refresh()
                                HabilitarBotones(False)
                            End If
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNosePuedeDesactivarSinGuardar"))
                    End If
                End If
            End If
            HabilitarBotones(False)
            ListViewIncidencias.Focus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oDocumentosRD = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Compares whole KeyData for the Ctrl combinations, so Ctrl+Shift+V is not passed on. The
    ''' function keys are checked by KeyCode, so they are passed on with any modifier.
    ''' </summary>
    Friend Sub key_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewIncidencias.KeyDown
        Try
            If e.KeyCode = Keys.F1 Or e.KeyCode = Keys.F2 Or e.KeyCode = Keys.F3 Or e.KeyCode = Keys.F4 Or e.KeyCode = Keys.F5 Or e.KeyCode = Keys.F7 _
            Or e.KeyData = (Keys.Control Or Keys.V) Or e.KeyData = (Keys.Control Or Keys.G) Then
                RaiseEvent KeyClick(sender, e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ListViewIncidencias_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewIncidencias.MouseMove
        Dim sTexto As String = ""
        Try
            Dim oListItem As New ListViewItem
            oListItem = ListViewIncidencias.GetItemAt(e.X, e.Y)
            ' The tooltip is rebuilt only when the mouse enters a different row. Rows with an
            ' empty text switch the tooltip off.
            If Not oListItem Is Nothing AndAlso Not m_iHitRow = oListItem.Index Then
                sTexto = CStr(m_oArrayTextosIncidencias(oListItem.Index))
                If sTexto <> "" Then
                    m_iHitRow = oListItem.Index
                    Dim iIndice, iPosicion As Integer
                    ' Breaks the text into lines of about 100 characters, after the first space
                    ' found from each boundary, or hard at the boundary when no space follows. A
                    ' 250-character text gives iLineas = 2. The search runs on the text after
                    ' earlier inserts, so the second search starts at position 200 of the
                    ' lengthened string.
                    Dim iLineas As Integer = sTexto.Length \ ANCHO_TOOLTIP
                    For iIndice = 0 To iLineas - 1
                        iPosicion = sTexto.IndexOf(" ", iIndice * ANCHO_TOOLTIP + ANCHO_TOOLTIP)
                        If Not iPosicion = -1 Then
                            sTexto = sTexto.Insert(iPosicion + 1, vbCrLf)
                        Else
                            sTexto = sTexto.Insert(iIndice * ANCHO_TOOLTIP + ANCHO_TOOLTIP, vbCrLf)
                        End If
                    Next
                    ToolTipIncidencia.Active = True
                    ' The display time grows by 5000 ms per line and is capped at 30000. Two lines
                    ' give 5000 * 3 = 15000 ms; six or more lines give 30000.
                    If iLineas > 5 Then
                        ToolTipIncidencia.AutoPopDelay = 30000
                    Else
                        ToolTipIncidencia.AutoPopDelay = 5000 * (iLineas + 1)
                    End If
                    ToolTipIncidencia.SetToolTip(ListViewIncidencias, sTexto)
                Else
                    m_iHitRow = -1
                    ToolTipIncidencia.Active = False
                End If
            End If
            If oListItem Is Nothing Then
                m_iHitRow = -1
                ToolTipIncidencia.Active = False
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Buttons are disabled after the zoom because focus returns to the list without a row click.
    ''' </summary>
    Private Sub btnZoom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoom.Click
        Try
            ZoomListView()
            ListViewIncidencias.Focus()
            HabilitarBotones(False)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    Private Function GetConsultaIncidencias(ByVal sIncidencias As String) As IDbCommand
        Dim sbConsulta As New StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try
            sbConsulta.Append("SELECT Id_Incidencia,Titulo,Texto,Shortcut ")
            sbConsulta.Append("FROM Tipos_Incidencias_Incidencias ")
            sbConsulta.Append("WHERE Shortcut IN " & sIncidencias & " ")
            sbConsulta.Append("ORDER BY Id_Incidencia")
            oCommand = Database.Item("DBCache").NewCommand(sbConsulta.ToString)
        Catch ex As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            sbConsulta = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' The IN list is pasted into the SQL text as given, so it must already have the "('a','b')"
    ''' form that IntroducirShortcut builds. The language id goes in as a literal from the DBCentral
    ''' QueryLiteral. If the command fails to build, it is disposed before the error is logged.
    ''' </summary>
    Private Function GetConsultaIncidencias(ByVal sIncidencias As String, ByVal iIdioma As Integer) As IDbCommand
        Dim sbConsulta As New StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try
            sbConsulta.Append("SELECT i.Id_Incidencia,ii.Titulo,ii.Texto,i.Shortcut ")
            sbConsulta.Append("FROM Tipos_Incidencias_Incidencias_Idiomas ii ")
            sbConsulta.Append("INNER JOIN Tipos_Incidencias_Incidencias i ON ii.Id_Incidencia = i.Id_Incidencia ")
            sbConsulta.Append("WHERE i.Shortcut IN " & sIncidencias & " ")
            sbConsulta.Append("AND ii.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            sbConsulta.Append("ORDER BY i.Id_Incidencia")
            oCommand = Database.Item("DBCache").NewCommand(sbConsulta.ToString)
        Catch ex As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            sbConsulta = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Inicializa los imagelist de esta zona
    ''' </summary>
    Private Sub InicializarImageList()
        ' Clears the image list and reloads it in array order, so image indexes keep matching
        ' Imagenes. Images are 16x16.
        Dim oImage As Image
        Dim i As Integer

        Try

            oImageList = Me.ImageListIncidencias
            oImageList.Images.Clear()
            oImageList.ImageSize = New Size(16, 16)

            For i = 0 To oArrayRecursosImagenes.Length - 1
                oImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(i))
                oImageList.Images.Add(oImage)
            Next
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Carga las incidencias del documento en la lista y en un array creado a tal efecto
    ''' </summary>
    Private Sub RellenarListViewIncidencias()
        Dim oDocumentosRD As ComRegDoc.Documento
        Dim sArrayColumnasNoVisibles As ArrayList
        Dim dTableClonada As DataTable
        Dim iIndice As Integer

        Try

            m_oArrayTextosIncidencias.Clear()
            m_oArrayIncidenciasGuardadas.Clear()
            m_oArrayIncidenciasGuardadasActivas.Clear()
            m_dSetIncidenciasDocumento = New DataSet
            ' A -1 expediente or document id skips the load, leaving the lists empty and the list
            ' view as it was.
            If m_iIdDocumento <> -1 And m_iIdExpediente <> -1 Then
                oDocumentosRD = New ComRegDoc.Documento
                m_dSetIncidenciasDocumento = oDocumentosRD.DameIncidenciasDocumento(m_iIdExpediente, m_iIdDocumento, m_iIdiomaIncidencias)
                ' Two copies are made. dTableClonada loses its display-only columns and is bound
                ' to the list with Retiene hidden. m_dTableIncidenciasDocumento keeps every column
                ' and is the working table.
                dTableClonada = m_dSetIncidenciasDocumento.Tables("Incidencias").Copy()
                m_dTableIncidenciasDocumento = m_dSetIncidenciasDocumento.Tables("Incidencias").Copy()
                Utilities.DeleteColumnsFromTable(dTableClonada, New String() {"Tipo_Incidencia", "Fecha_Alta", "Fecha_Baja", "Retiene", "Ultima_Modificacion", "Alta"})

                ' A first cell of 0 means not held back, and any other value means held back. When
                ' the table has no rows, the label, the picture and m_bDocumentoRetenido keep
                ' their previous state.
                If m_dSetIncidenciasDocumento.Tables("PendienteModificacionTecnica").Rows.Count > 0 Then
                    If m_dSetIncidenciasDocumento.Tables("PendienteModificacionTecnica").Rows(0).Item(0) = 0 Then
                        LabelDocumentoRetenido.Visible = False
                        PictureDocumentoRetenido.Visible = False
                        m_bDocumentoRetenido = False
                    Else
                        LabelDocumentoRetenido.Visible = True
                        PictureDocumentoRetenido.Visible = True
                        m_bDocumentoRetenido = True
                    End If
                End If

                ListViewIncidencias.SmallImageList = ImageListIncidencias

                sArrayColumnasNoVisibles = New ArrayList
                sArrayColumnasNoVisibles.Add("Retiene")

                ListViewIncidencias.Bind(dTableClonada, sArrayColumnasNoVisibles)

                ' Fills the parallel lists in the same row order the list was bound with, and
                ' picks each row's icon by Retiene.
                For iIndice = 0 To dTableClonada.Rows.Count - 1
                    m_oArrayTextosIncidencias.Add(m_dTableIncidenciasDocumento.Rows(iIndice)("Texto"))
                    m_oArrayIncidenciasGuardadas.Add(m_dTableIncidenciasDocumento.Rows(iIndice)("id_incidencia"))
                    If m_dTableIncidenciasDocumento.Rows(iIndice)("fecha_baja") Is DBNull.Value Then
                        m_oArrayIncidenciasGuardadasActivas.Add(m_dTableIncidenciasDocumento.Rows(iIndice)("id_incidencia"))
                    End If
                    'Cambiamos el icono si Retiene
                    If m_dTableIncidenciasDocumento.Rows.Item(iIndice).Item("Retiene") = 1 Then
                        ListViewIncidencias.Items().Item(iIndice).ImageIndex = Imagenes.Incidencia
                    Else
                        ListViewIncidencias.Items().Item(iIndice).ImageIndex = Imagenes.Observacion
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumentosRD = Nothing
        End Try
    End Sub

    Private Sub EstablecerAnchoColumnas()
        Try
            ' Before the first bind there are no columns, so nothing is set. The Retiene column
            ' gets width 0 so it is hidden. Column 5, the extra user column, is shown only when
            ' TORNERA is False; under TORNERA the Usuario column is hidden instead.
            If ListViewIncidencias.Columns.Count > 0 Then
                ListViewIncidencias.Columns(ColumnasListView.FechaAltaIncidencia).Width = CInt(87)
                ListViewIncidencias.Columns(ColumnasListView.FechaBajaIncidencia).Width = CInt(68)
                ListViewIncidencias.Columns(ColumnasListView.TipoIncidencia).Width = CInt(249)
                ListViewIncidencias.Columns(ColumnasListView.Retiene).Width = CInt(0)
                ListViewIncidencias.Columns(ColumnasListView.Usuario).Width = CInt(125)
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ListViewIncidencias.Columns(5).Width = CInt(125)
                Else
                    ListViewIncidencias.Columns(ColumnasListView.Usuario).Width = CInt(0)
                End If

            End If
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only while the document is not already held back. It fetches the documents pending a
    ''' visa. With more than one, a selection dialog lets the user tick Retener and
    ''' Permitir_Calculo_Estudio, plus Delegar_Diligencia for final-work certificate types. With
    ''' exactly one, the selection is accepted without being shown. With none, dTableSeleccionados
    ''' stays Nothing and nothing is held back.
    ''' </summary>
    Private Sub MarcarDocumentoRetenido(ByVal iIdTipoDocumentoTitulo As Integer)
        Dim oDocumentosRD As New ComRegDoc.Documento
        Dim dSetInfoVisado As DataSet
        Dim dTableRetenido As DataTable
        Dim dRowVisado As DataRow
        Dim oFormSeleccionElementos As FormSeleccionElementos
        Dim sMensaje As String
        Dim dTableSeleccionados As DataTable
        Dim bRetener As Boolean
        Dim iIndice As Integer
        Dim eEstadoDiligencia As ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia
        Dim bSeleccionadoTodos As Boolean
        Dim bPreguntar As Boolean

        Try

            If Not m_bDocumentoRetenido Then

                bRetener = True
                dSetInfoVisado = oDocumentosRD.dSetDocumentosSinVisarParaRetencion(m_iIdExpediente, m_iIdDocumento)
                dTableRetenido = dSetInfoVisado.Tables("DocumentosPendientesVisar")

                If dSetInfoVisado.Tables("DocumentosPendientesVisar").Rows.Count > 0 Then
                    sMensaje = ResourcesPool.GetString("TextMessageExistenOtrosDocumentosPendientesVisadoRetener")

                    If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                        oFormSeleccionElementos = New FormSeleccionElementos(dSetInfoVisado.Tables("DocumentosPendientesVisar"), New Boolean() {True, False, True}, sMensaje, New String() {"Retener", "Permitir_Calculo_Estudio", "Delegar_Diligencia"})
                        oFormSeleccionElementos.Width = 1120
                    Else
                        oFormSeleccionElementos = New FormSeleccionElementos(dSetInfoVisado.Tables("DocumentosPendientesVisar"), New Boolean() {True, False}, sMensaje, New String() {"Retener", "Permitir_Calculo_Estudio"})
                        oFormSeleccionElementos.Width = 930
                    End If


                    oFormSeleccionElementos.ColumnasOcultas = New String() {"id_expediente", "id_documento", "visaADM", "Id_Tipo_Documento_Titulo", "Id_Doc_Encomenda", "id_visado_tramite"}
                    oFormSeleccionElementos.ModoRetencion = True

                    oFormSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)

                    If dSetInfoVisado.Tables("DocumentosPendientesVisar").Rows.Count > 1 Then
                        If oFormSeleccionElementos.ShowDialog = Windows.Forms.DialogResult.OK Then
                            dTableSeleccionados = oFormSeleccionElementos.dTableSeleccion
                            bSeleccionadoTodos = True
                            m_bMarcarDocumentoRetenido = True
                        Else
                            m_bMarcarDocumentoRetenido = False
                        End If
                    Else
                        oFormSeleccionElementos.AceptarCambios()
                        dTableSeleccionados = oFormSeleccionElementos.dTableSeleccion
                    End If

                    oFormSeleccionElementos.Dispose()

                End If

                ' Only the single-document case reaches these extra questions. A "No" to holding
                ' back stops all server writes below. When the document is pending scoring, the
                ' user may allow the technical-data calculation.
                If (dTableSeleccionados IsNot Nothing AndAlso dTableSeleccionados.Rows.Count = 1) And Not bSeleccionadoTodos Then
                    'Dialogo si, no
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageRetenerDocumento"), MessageBoxButtons.YesNo) <> _
                    Windows.Forms.DialogResult.Yes Then
                        bRetener = False
                        m_bMarcarDocumentoRetenido = True
                    End If

                    'Dialogo si, no
                    If oDocumentosRD.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, _
                    DirectCast(ComRegDoc.Constantes.EstadosDocumento.PendienteBaremacion, ComRegDoc.Constantes.EstadosDocumento)) Then
                        'Si NO tiene el estado NO calcular Estudio se le puede permitir que si
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessagePemitirCalculoDatosTecnicosEstudio"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            dTableSeleccionados.Rows(0).Item("Permitir_Calculo_Estudio") = True
                        End If
                    End If

                    If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                        eEstadoDiligencia = oDocumentosRD.ConsultarEstadoCFODiligencia(m_iIdExpediente, m_iIdDocumento)

                        If eEstadoDiligencia = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Solicitada Then
                            dTableSeleccionados.Rows(0).Item("Delegar_Diligencia") = 0
                        Else
                            dTableSeleccionados.Rows(0).Item("Delegar_Diligencia") = 0
                        End If
                    End If
                Else
                    m_bMarcarDocumentoRetenido = False
                End If
            End If

            ' For each selected row ticked Retener: a final-work certificate whose diligence is
            ' still pending is skipped with an error. A requested diligence is reset to NoCreada
            ' before the held-back state is inserted. Rows with Permitir_Calculo_Estudio = 1 also
            ' lose the PendienteBaremacion and DocFirmadoEnConforme states.
            If (dTableSeleccionados IsNot Nothing AndAlso dTableSeleccionados.Rows.Count > 0) And bRetener Then
                For iIndice = 0 To dTableSeleccionados.Rows.Count - 1
                    bPreguntar = False
                    If dTableSeleccionados.Rows(iIndice).Item("retener") = 1 Then
                        bPreguntar = True
                        If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(dTableSeleccionados.Rows(iIndice).Item("id_Tipo_Documento_Titulo"))) Then
                            eEstadoDiligencia = oDocumentosRD.ConsultarEstadoCFODiligencia(CInt(dTableSeleccionados.Rows(iIndice).Item("id_expediente")), CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")))

                            If eEstadoDiligencia = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Pendiente Then
                                bPreguntar = False
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextDiligenciaNoContestada"))
                            ElseIf eEstadoDiligencia = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Solicitada Then
                                Dim oDocumento2 As New ComRegDoc.Documento

                                oDocumento2.ActualizarCFODiligencia(Nothing, CInt(dTableSeleccionados.Rows(iIndice).Item("id_expediente")), CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")), ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.NoCreada _
                                                                                , VALOR_NO_VALIDO, VALOR_NO_VALIDO, "", VALOR_NO_VALIDO _
                                                                                , CInt(dTableSeleccionados.Rows(iIndice).Item("Delegar_Diligencia")), EstadoDeUsuario.UsuarioConectado)

                            End If
                        End If
                    End If

                    If bPreguntar Then

                        Me.InsertarEstadoDocumentoRetenido(CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")))

                        If dTableSeleccionados.Rows(iIndice).Item("Permitir_Calculo_Estudio") = 1 Then
                            oDocumentosRD.BorraEstadoDocumento(CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")), CInt(dTableSeleccionados.Rows(iIndice).Item("id_expediente")), DirectCast(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteBaremacion, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento), New Object() {EstadoDeUsuario.UsuarioConectado})
                            oDocumentosRD.BorraEstadoDocumento(CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")), CInt(dTableSeleccionados.Rows(iIndice).Item("id_expediente")), DirectCast(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DocFirmadoEnConforme, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento), New Object() {EstadoDeUsuario.UsuarioConectado})
                        End If
                        ' Only the document shown in this control updates the label, the picture
                        ' and m_bDocumentoRetenido. Other selected documents change only on the
                        ' server.
                        If m_iIdDocumento = dTableSeleccionados.Rows(iIndice).Item("id_documento") Then
                            LabelDocumentoRetenido.Visible = True
                            PictureDocumentoRetenido.Visible = True
                            m_bDocumentoRetenido = True
                        End If
                    End If
                Next
            End If

            LabelDocumentoRetenido.Refresh()
            PictureDocumentoRetenido.Refresh()

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumentosRD = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of MarcarDocumentoRetenido. It acts only while the document is held back, offers
    ''' other documents pending a visa in a selection dialog, and asks for confirmation when there
    ''' is exactly one. It then calls BorrarEstadoDocumentoRetenido for each selected document. The
    ''' VISADO table must have a row, since its first row is read.
    ''' </summary>
    Private Sub MarcarDocumentoApto()
        Dim oDocumentosRD As New ComRegDoc.Documento
        Dim dFilaVisado As DataRow
        Dim dSetInfoVisado As DataSet
        Dim dTableVisado As DataTable
        Dim oFormSeleccionElementos As FormSeleccionElementos
        Dim sMensaje As String
        Dim dTableSeleccionados As DataTable
        Dim bRetener As Boolean
        Dim bSeleccionadoTodos As Boolean

        Try

            'Si el documento está retenido lo marcamos como apto
            If m_bDocumentoRetenido Then
                bRetener = True
                dSetInfoVisado = oDocumentosRD.dSetInfoVisado(m_iIdExpediente, m_iIdDocumento)
                dTableVisado = dSetInfoVisado.Tables("VISADO")
                dFilaVisado = dTableVisado.Rows(0)

                If dSetInfoVisado.Tables("DocumentosPendientesVisar").Rows.Count > 0 Then
                    sMensaje = ResourcesPool.GetString("TextMessageExistenOtrosDocumentosPendientesVisadoTramitar")
                    oFormSeleccionElementos = New FormSeleccionElementos(dSetInfoVisado.Tables("DocumentosPendientesVisar"), True, sMensaje, New String() {" "})
                    oFormSeleccionElementos.ColumnasOcultas = New String() {"id_expediente", "id_documento", "visaADM", "Id_Tipo_Documento_Titulo"}
                    oFormSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)

                    If dSetInfoVisado.Tables("DocumentosPendientesVisar").Rows.Count > 1 Then
                        If oFormSeleccionElementos.ShowDialog = Windows.Forms.DialogResult.OK Then
                            dTableSeleccionados = oFormSeleccionElementos.dTableSeleccion
                            bSeleccionadoTodos = True
                            m_bMarcarDocumentoRetenido = False
                        Else
                            m_bMarcarDocumentoRetenido = True
                        End If
                    Else
                        oFormSeleccionElementos.AceptarCambios()
                        dTableSeleccionados = oFormSeleccionElementos.dTableSeleccion
                    End If

                    oFormSeleccionElementos.Dispose()

                End If

                If (dTableSeleccionados IsNot Nothing AndAlso dTableSeleccionados.Rows.Count = 1) And Not bSeleccionadoTodos Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageAprobarDocumento"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bRetener = False
                        m_bMarcarDocumentoRetenido = True
                    Else
                        m_bMarcarDocumentoRetenido = False

                    End If
                End If

                ' A "No" to the approval question clears bRetener, so no document is changed.
                ' Cancelling the multi-row dialog leaves dTableSeleccionados as Nothing, with the
                ' same effect.
                If (dTableSeleccionados IsNot Nothing AndAlso dTableSeleccionados.Rows.Count > 0) And bRetener Then
                    For iIndice As Integer = 0 To dTableSeleccionados.Rows.Count - 1
                        Me.BorrarEstadoDocumentoRetenido(CInt(dTableSeleccionados.Rows(iIndice).Item("id_documento")))
                        If m_iIdDocumento = dTableSeleccionados.Rows(iIndice).Item("id_documento") Then
                            LabelDocumentoRetenido.Visible = False
                            PictureDocumentoRetenido.Visible = False
                            m_bDocumentoRetenido = False
                        End If
                    Next
                End If
            End If

            LabelDocumentoRetenido.Refresh()
            PictureDocumentoRetenido.Refresh()

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sends the held-back state for the given document under the current case file, as the
    ''' connected user.
    ''' </summary>
    Private Sub InsertarEstadoDocumentoRetenido(ByVal iIdDocumento As Integer)
        Dim oDocumentosRD As ComRegDoc.Documento

        Try
            oDocumentosRD = New ComRegDoc.Documento
            oDocumentosRD.InsertarEstadoDocumentoRetenido(m_iIdExpediente, iIdDocumento, EstadoDeUsuario.UsuarioConectado)
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumentosRD = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sends the PendienteModificacionTecnica document state through InsertarEstadoDocumento, for
    ''' the given document in the current case file, as the connected user. MarcarDocumentoApto
    ''' calls it once for each document it clears.
    ''' </summary>
    Private Sub BorrarEstadoDocumentoRetenido(ByVal iIdDocumento As Integer)
        Dim oDocumentosRD As ComRegDoc.Documento

        Try
            oDocumentosRD = New ComRegDoc.Documento
            oDocumentosRD.InsertarEstadoDocumento(iIdDocumento, m_iIdExpediente, ComRegDoc.Constantes.EstadosDocumento.PendienteModificacionTecnica, _
            New String() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumentosRD = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Prefills today's date. Returns the typed text when IsDate accepts it. Returns "" after a
    ''' warning when it does not. Returns Nothing on cancel, because the function then reaches its
    ''' end without a Return.
    ''' </summary>
    Private Function PedirFecha() As String
        Dim oForm As FormInputBox
        Dim sObjectFecha As String

        Try

            oForm = New FormInputBox
            oForm.ResourceKeyForText = "TextFecha"
            oForm.ResourceKeyForQuestion = "TextFecha"
            oForm.StartPosition = FormStartPosition.CenterParent
            oForm.ApplyStyle(Constantes.oEstilo)
            oForm.ChangeLanguage(ResourcesPool.Manager)

            oForm.Respuesta = Now.ToShortDateString.ToString

            If oForm.ShowDialog = DialogResult.OK Then
                sObjectFecha = CStr(oForm.Respuesta)
                If IsDate(sObjectFecha) Then
                    Return sObjectFecha.ToString
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSerFecha"))
                    Return ""
                End If
            End If

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oForm = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the typed text as an Object, or Nothing when the dialog is cancelled.
    ''' </summary>
    Private Function PedirShortcutIncidencias() As Object
        Dim oForm As FormInputBox
        Dim sRespuesta As String
        Try

            oForm = New FormInputBox
            oForm.ResourceKeyForText = "TextColumnDocumentosCodigo"
            oForm.ResourceKeyForQuestion = "TextIntroducirShortcutIncidencias"
            oForm.StartPosition = FormStartPosition.CenterParent
            oForm.ApplyStyle(Constantes.oEstilo)
            oForm.ChangeLanguage(ResourcesPool.Manager)

            oForm.Respuesta = ""

            If oForm.ShowDialog = DialogResult.OK Then
                sRespuesta = oForm.Respuesta.ToString
                Return sRespuesta
            End If
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' The command is built only to obtain its SQL text, which CacheBDCliente runs into dSet under
    ''' TABLA_TIPOS_INCIDENCIAS. IntroducirShortcut reads the result as Tables(0).
    ''' </summary>
    Private Function GetDataSetIncidencias(ByVal sIncidencias As String) As DataSet

        Dim oCommand As IDbCommand
        Dim dSet As New DataSet

        Try
            Dim oCacheBDCliente As New CacheBDCliente

            oCommand = GetConsultaIncidencias(sIncidencias, Me.m_iIdiomaIncidencias)
            Call oCacheBDCliente.DameTablaSelect(dSet, TABLA_TIPOS_INCIDENCIAS, oCommand.CommandText)
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

        Return dSet

    End Function

    ''' <summary>
    ''' Under TORNERA the control is switched to view mode, and the three edit buttons are disabled
    ''' and hidden. This runs on every HabilitarBotones call, so they never come back.
    ''' </summary>
    Private Sub DesHabilitarBotonesParaTorneRa()
        Try
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.ChangeDisplayMode(DisplayModes.View)

                btnActivar.Enabled = False
                btnDesactivar.Enabled = False
                btnEliminar.Enabled = False

                btnActivar.Visible = False
                btnDesactivar.Visible = False
                btnEliminar.Visible = False
            End If

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one bold title paragraph and one text paragraph for each row with no end date. Ended
    ''' notes are left out. Two active notes give four paragraphs, and no active note gives "",
    ''' which ZoomListView reports as having no notes.
    ''' </summary>
    Private Function CrearTextoVisualizacionIncidencias() As String
        Dim sTextoVisualizacion As String = ""
        Dim iIndice As Integer

        Try

            For iIndice = 0 To m_dTableIncidenciasDocumento.Rows.Count - 1
                If m_dTableIncidenciasDocumento.Rows(iIndice).Item(Columnas.FechaBajaIncidencia) Is DBNull.Value Then
                    sTextoVisualizacion = CStr(sTextoVisualizacion & "<P><STRONG>" & m_dTableIncidenciasDocumento.Rows(iIndice)(Columnas.TipoIncidencia) & "</P></STRONG>" & "<P>" & m_dTableIncidenciasDocumento.Rows(iIndice).Item(Columnas.TextoIncidencia) & "</P>")
                End If
            Next

            Return sTextoVisualizacion
        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

#End Region


End Class
