' Provides a simple-search bar made of a title image, a text box, a search button, an
' advanced-search button and a row of radio buttons, one for each search criterion that
' FiltrosPredefinidosServidor returns for the entity set through EntidadABuscar. Setting that
' property rebuilds the radio buttons. It also records which criteria are the defaults for text
' that starts with a letter or with a digit, and TextChanged then checks one of them
' automatically. The search button, or Enter when enabled, takes the checked criterion and builds
' a filter through one of the ConstruyeWhere builders or GetCriterioConsulta. It then fetches the
' results and the basic column list from the same server object and hands them on through
' ResultadosDisponibles. Until EntidadABuscar has been set there are no radio buttons, so a search
' only shows the prompt to choose a criterion.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui.Forms

''' <summary>
''' Every error handler in this class follows one pattern. A LogSavedException passes through
''' unchanged. Any other exception is first written to the remote log and then replaced by a new
''' LogSavedException, so each failure is logged once as it climbs the call chain.
''' buttonBuscar_Click is the only handler that turns a LogSavedException into an error message
''' instead of rethrowing it.
''' </summary>
Public Class PanelBusquedaSencilla
    Inherits WinPanel

#Region "Variables"
    ''' <summary>
    ''' Resource keys of the title images, one for each searchable entity. The EntidadABuscar setter
    ''' loads the image under the key and stores the same key on the picture box.
    ''' </summary>
    Protected KEY_ARQUITECTOS As String = "botonTextoArquitectos"
    Protected KEY_EXPEDIENTES As String = "botonTextoExpedientes"
    Protected KEY_DOCUMENTOS As String = "botonTextoDocumentos"
    Protected KEY_BANCOS As String = "botonTextoBancos"
    Protected KEY_COLEGIOS As String = "botonTextoColegios"
    Protected KEY_ENCARGANTES As String = "botonTextoEncargantes"
    Protected KEY_OFICINAS As String = "botonTextoOficinas"
    Protected KEY_ORGANISMOS As String = "botonTextoOrganismos"
    Protected KEY_PERSONAS As String = "botonTextoPersonas"
    Protected KEY_REGISTROS As String = "botonTextoRegistros"
    Protected KEY_OTROSAGENTES As String = "botonTextoOtrosAgentes"
    ''' <summary>
    ''' Title image key used instead of KEY_OTROSAGENTES while the interface language is English,
    ''' for both OtrosTecnicos and OtrosAgentes.
    ''' </summary>
    Protected KEY_OUTROSAGENTES As String = "botonTextoOutrosAgentes"
    ''' <summary>
    ''' Resource key of the message shown when Buscar is pressed with no criterion checked.
    ''' </summary>
    Protected KEY_TEXTO_SELECCIONAR_CRITERIO As String = "TextDebeSeleccionarCriterio"
    ''' <summary>
    ''' Title image for any entity without its own case in the setter, and the image set on the
    ''' picture box before any entity is chosen.
    ''' </summary>
    Private Const KEY_IMAGEN_VACIA As String = "imagenTituloGenerico"
    ''' <summary>
    ''' Height in pixels of the rounded panel that holds every visible control.
    ''' </summary>
    Private Const TAM_VERT As Integer = 54

    ''' <summary>
    ''' Criterion positions. Each value is an index into m_arrayListRadioButtonCriterios and,
    ''' equally, a row of m_dTableCriterios, so the positions hold only while the server returns the
    ''' criteria rows in the matching order. The same number means different criteria for different
    ''' entities, which is why buttonBuscar_Click tests the entity together with the position.
    ''' </summary>
    Private Const RADIO_BUTTON_CODIGO_COLEGIADO As Integer = 0
    Private Const RADIO_BUTTON_CODIGO_EXPEDIENTE As Integer = 4
    Private Const RADIO_BUTTON_CODIGO_ARCHIVO_EXPEDIENTE As Integer = 5

    ''' <summary>
    ''' Positions that are consulted only when the entity is Registros.
    ''' </summary>
    Private Const RADIO_BUTTON_FECHA_REGISTRO As Integer = 1
    Private Const RADIO_BUTTON_CODIGO_REGISTRO As Integer = 0
    Private Const RADIO_BUTTON_REMITENTE_DESTINO_REGISTRO As Integer = 2

    ''' <summary>
    ''' The NIF position differs by entity: 2 for Expedientes and Documentos, 1 for Arquitectos, and
    ''' 0 for Personas, Organismos, Encargantes and OtrosAgentes. Position 4 is the colegiado-name
    ''' criterion of Arquitectos.
    ''' </summary>
    Private Const RADIO_BUTTON_NIF_ENCARGANTE_EN_EXPS_DOCS As Integer = 2
    Private Const RADIO_BUTTON_NIF_ENCARGANTE_EN_ORGANISMOS_PERSONAS_OTROSTECNICOS As Integer = 0
    Private Const RADIO_BUTTON_NIF_ENCARGANTE_EN_ARQS As Integer = 1
    Private Const RADIO_BUTTON_NOMBRE_COL As Integer = 4

    ''' <summary>
    ''' A trimmed NIF entry of this length or longer is matched exactly. A shorter entry is matched
    ''' as a substring.
    ''' </summary>
    Private Const NUMERO_CARACTERES_NIF As Integer = 9


    ''' <summary>
    ''' WithEvents ties the Handles clauses of the handlers below to these controls.
    ''' </summary>
    Private WithEvents textBoxBusqueda As WinTextBox
    Private WithEvents buttonBuscar As WinButton

    Private pictureTitulo As WinPictureBox
    Protected pictureAdornoIzq As WinPictureBox
    ''' <summary>
    ''' Rounded container that parents every visible control. Radio buttons are therefore added to
    ''' and removed from its Controls collection, not from the panel's.
    ''' </summary>
    Protected m_winRoundPanelControles As PanelRedondo
    ''' <summary>
    ''' Radio buttons in the same order as the rows of m_dTableCriterios, so an index into one is an
    ''' index into the other.
    ''' </summary>
    Private m_arrayListRadioButtonCriterios As ArrayList

    ''' <summary>
    ''' Entity whose criteria and results are shown. Only the EntidadABuscar setter changes it.
    ''' </summary>
    Private m_iEntidadABuscar As ComponentesDeServidor.Constantes.TiposEntidadesBuscables
    ''' <summary>
    ''' X position where the first radio button starts. InitializeComponents fixes it at 277 pixels:
    ''' 14 + 104 + 14 + 100 + 14 + 17 + 14, which is the title, the text box, the arrow image and
    ''' their gaps.
    ''' </summary>
    Private m_iPosicionXInicioRadioButtons As Integer

    ''' <summary>
    ''' Server-side helper that supplies the criteria, the results and the basic columns. It is
    ''' created once in the constructor and reused for every call.
    ''' </summary>
    Private m_oFPS As FiltrosPredefinidosServidor
    ''' <summary>
    ''' True when the last EntidadABuscar assignment changed the entity. In that case the results
    ''' view is closed and the text is cleared.
    ''' </summary>
    Private m_bCloseBeforeShowing As Boolean
    ''' <summary>
    ''' Indexes of the radio buttons that are checked automatically when the first typed character
    ''' is a letter or a digit. A value of -1 means there is no such default.
    ''' </summary>
    Private m_iIndiceSeleccionAlfabetica As Integer
    Private m_iIndiceSeleccionNumerica As Integer

    ''' <summary>
    ''' Results of the last search. The table is disposed at the start of the next search, and this
    ''' same table is the one handed on through ResultadosDisponibles.
    ''' </summary>
    Private m_dTableResultados As DataTable
    '***************************************************
    '- Usado para obtener los parámetros de búsqueda
    Private m_dTableCriterios As DataTable
    ''' <summary>
    ''' Filter text of the last search, exposed through Consulta.
    ''' </summary>
    Private m_sConsulta As String

    '- Datos de carácter orientativo para el panel de resultados
    Private m_iResultadosPorPagina As Integer

    '- Indica si debe buscar al pulsar enter sobre el campo de texto
    Private m_bHabilitaRetorno As Boolean

    '- Color de fondo del panel
    Protected m_colorFondo As Color

    '- Indica si se paginan los resultados
    Private m_bPaginar As Boolean

    '- Filtro adicional a la búsqueda por el criterio seleccionado
    Private m_sFiltroAdicional As String

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Protected so that subclasses can reach it. It sits at the right edge of the rounded panel,
    ''' and its click only raises MostrarBusquedaAvanzada.
    ''' </summary>
    Protected WithEvents imageButtonBusquedaAvanzada As WinImageButton

    ''' <summary>
    ''' Raised when a different entity is set, before the text box is cleared, so listeners can
    ''' close results that belong to the previous entity.
    ''' </summary>
    Public Event Cierrame()
    ''' <summary>
    ''' Carries the result table, the row count, the basic columns as DataColumn objects, a readable
    ''' description of the search, and the ordering values returned by the server call.
    ''' </summary>
    Public Event ResultadosDisponibles(ByVal dTablaResultados As DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering)
    ''' <summary>
    ''' The entity enum is passed as its integer value.
    ''' </summary>
    Public Event MostrarBusquedaAvanzada(ByVal iEntidad As Integer)
#End Region

#Region "Contructor"
    ''' <summary>
    ''' InitializeComponents must run first, because it creates the controls and the radio list that
    ''' every setter and handler uses. Defaults: no automatic criteria, 25 rows per page, Enter does
    ''' not search, and paging is on.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponents()

            m_oFPS = New FiltrosPredefinidosServidor
            m_iIndiceSeleccionAlfabetica = -1
            m_iIndiceSeleccionNumerica = -1
            m_iResultadosPorPagina = 25
            m_bHabilitaRetorno = False
            m_bPaginar = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Filter built by the last search that had a checked criterion. It is Nothing before any such
    ''' search.
    ''' </summary>
    Public ReadOnly Property Consulta() As String
        Get
            Try
                Return m_sConsulta
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' When True, Enter in the text box or on any radio button runs the same search as the Buscar
    ''' button.
    ''' </summary>
    Public Property HabilitaRetornoParaBuscar() As Boolean
        Get
            Try
                Return m_bHabilitaRetorno
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_bHabilitaRetorno = value
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Chooses between two server calls: the paged one, which asks for page 1 with
    ''' ResultadosPorPagina rows, and the unpaged one.
    ''' </summary>
    Public Property Paginar() As Boolean
        Get
            Try
                Return m_bPaginar
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_bPaginar = value
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Extra condition that the colegiado-code, NIF, expediente, archive-code and registro builders
    ''' join with AND. When their own filter is empty, they return this text alone.
    ''' GetCriterioConsulta, the date builder and the colegiado-name builder ignore it. Nothing
    ''' behaves like an empty string here, because VB compares Nothing as equal to "" and
    ''' concatenates it as "".
    ''' </summary>
    Public Property FiltroAdicional() As String
        Get
            Try
                Return m_sFiltroAdicional
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_sFiltroAdicional = value
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

#End Region

#Region "Métodos"
#Region "Métodos públicos"
    ''' <summary>
    ''' Hides the radio buttons while the base class switches language. It then remeasures every
    ''' caption in Tahoma 9 and lays the buttons out again from m_iPosicionXInicioRadioButtons. Each
    ''' button is 20 pixels wider than its text and sits 4 pixels from the next. Example: captions
    ''' measuring 60 and 45 pixels give buttons at 277 with width 80 and at 361 with width 65.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            Me.SuspendLayout()

            For i As Integer = 0 To m_arrayListRadioButtonCriterios.Count - 1
                DirectCast(m_arrayListRadioButtonCriterios(i), WinRadioButton).Visible = False
            Next
            ' Widths are measured only after this call, so they fit the text the buttons carry
            ' once the language has changed.
            MyBase.ChangeLanguage(oMultiLanguage)

            Dim iLeft As Integer = m_iPosicionXInicioRadioButtons
            Dim winRadioButton As WinRadioButton
            Dim g As Drawing.Graphics

            For i As Integer = 0 To m_arrayListRadioButtonCriterios.Count - 1
                winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(i), WinRadioButton)
                ' The font is set before measuring so that MeasureString uses the same font the
                ' button draws with.
                winRadioButton.Font = New System.Drawing.Font("Tahoma", 9)
                g = System.Drawing.Graphics.FromHwnd(winRadioButton.Handle)
                winRadioButton.Left = iLeft
                ' MeasureString returns a Single, and assigning it to the Integer Width rounds it.
                ' The extra 20 pixels leave room for the radio glyph beside the text.
                winRadioButton.Width = g.MeasureString(winRadioButton.Text, winRadioButton.Font).Width + 20.0F
                iLeft = iLeft + winRadioButton.Width + 4
            Next

            For i As Integer = 0 To m_arrayListRadioButtonCriterios.Count - 1
                DirectCast(m_arrayListRadioButtonCriterios(i), WinRadioButton).Visible = True
            Next

            ' ResumeLayout(True) applies in one pass the layout postponed since SuspendLayout, so
            ' the buttons do not flicker through intermediate positions.
            Me.ResumeLayout(True)

        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Hidden from the property grid and from designer code generation. The setter calls the server
    ''' and builds controls, so it runs only when code assigns it at run time.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EntidadABuscar() As ComponentesDeServidor.Constantes.TiposEntidadesBuscables
        Get
            Return m_iEntidadABuscar
        End Get
        Set(ByVal value As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
            ' Reloads the criteria of the entity, replaces every radio button, recomputes the
            ' default criteria and sets the title image. Assigning the same entity again still
            ' rebuilds the buttons. In that case the text is kept and Cierrame is not raised.
            Dim sCriterio As String
            Dim g As Drawing.Graphics
            Dim iLeft As Integer = 0
            Dim oException As System.Exception
            Dim winRadioButton As WinRadioButton

            Try
                ' A new entity also resets both default indexes to -1. With the same entity they
                ' keep their values unless a row below marks a new default.
                If value <> m_iEntidadABuscar Then
                    m_bCloseBeforeShowing = True
                    m_iIndiceSeleccionAlfabetica = -1
                    m_iIndiceSeleccionNumerica = -1
                Else
                    m_bCloseBeforeShowing = False
                End If
                m_iEntidadABuscar = value

                If m_bCloseBeforeShowing Then
                    ' Raised before the text is cleared. Clearing fires TextChanged, which acts
                    ' only on text exactly one character long, so an empty box changes nothing.
                    RaiseEvent Cierrame()
                    textBoxBusqueda.Text = ""
                End If
                ' The previous criteria table is released before the server is asked for the new
                ' one.
                If Not m_dTableCriterios Is Nothing Then
                    m_dTableCriterios.Dispose()
                    m_dTableCriterios = Nothing
                End If
                '----------------------------
                Try
                    ' Each criteria row gives a real field name in nombre_campo_real and, in
                    ' Criterio_Por_Defecto, a default flag that may be null.
                    m_dTableCriterios = m_oFPS.ObtenerCamposBusquedaSencilla(m_iEntidadABuscar)
                Catch oException
                    Console.WriteLine("Excepción en FPS")
                End Try

                ' The loop always takes item 0, because each pass removes that item from the list.
                ' The upper bound is fixed when the loop starts, so the loop runs once per
                ' original button and empties both the list and the container.
                For i As Integer = 0 To m_arrayListRadioButtonCriterios.Count - 1
                    winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(0), WinRadioButton)
                    m_winRoundPanelControles.Controls.Remove(winRadioButton)
                    m_arrayListRadioButtonCriterios.Remove(winRadioButton)
                    winRadioButton.Dispose()
                Next

                m_arrayListRadioButtonCriterios.Clear()

                ' Creates one radio button per criteria row, placed left to right at y = 14 and 20
                ' pixels high. iLeft accumulates each measured width plus a 4-pixel gap, counted
                ' from m_iPosicionXInicioRadioButtons.
                For i As Integer = 0 To m_dTableCriterios.Rows.Count - 1
                    winRadioButton = New WinRadioButton
                    ' Radio buttons share the text box's KeyDown handler, so Enter on a criterion
                    ' also starts a search while HabilitaRetornoParaBuscar is True.
                    AddHandler winRadioButton.KeyDown, AddressOf textBoxBusqueda_KeyDown
                    winRadioButton.BackColor = m_colorFondo
                    m_winRoundPanelControles.Controls.Add(winRadioButton)
                    m_arrayListRadioButtonCriterios.Add(winRadioButton)
                    winRadioButton.Top = 14
                    winRadioButton.Left = m_iPosicionXInicioRadioButtons + iLeft
                    winRadioButton.Height = 20
                    ' The caption resource key is CAMPO. followed by the real field name exactly
                    ' as the row holds it, semicolons included when the row lists several columns.
                    sCriterio = "CAMPO." & m_dTableCriterios.Rows(i).Item("nombre_campo_real")
                    'Indica el criterio por defecto para la búsqueda
                    'A Indica que es el criterio por defecto en búsqueda alfabética
                    'N Indica que es el criterio por defecto en búsqueda numérica
                    If Not IsDBNull(m_dTableCriterios.Rows(i).Item("Criterio_Por_Defecto")) Then
                        ' A flag containing A makes this row the letter default, and one
                        ' containing N makes it the digit default. A later flagged row overrides
                        ' an earlier one. Example: rows 1 = A and 3 = N give alphabetic 1 and
                        ' numeric 3, and a single row flagged AN takes both.
                        If m_dTableCriterios.Rows(i).Item("Criterio_Por_Defecto").ToString.IndexOf("A") <> -1 Then
                            m_iIndiceSeleccionAlfabetica = i
                        End If
                        If m_dTableCriterios.Rows(i).Item("Criterio_Por_Defecto").ToString.IndexOf("N") <> -1 Then
                            m_iIndiceSeleccionNumerica = i
                        End If
                        If m_dTableCriterios.Rows(i).Item("Criterio_Por_Defecto").ToString.IndexOf("AN") <> -1 Then
                            m_iIndiceSeleccionNumerica = i
                            m_iIndiceSeleccionAlfabetica = i
                        End If
                    End If
                    winRadioButton.ResourceKeyForText = sCriterio
                    winRadioButton.Text = Generic.Resources.ResourcesPool.GetString(sCriterio)
                    ' Reading Handle creates the native control if it does not exist yet, so the
                    ' caption can be measured before the button is shown.
                    g = System.Drawing.Graphics.FromHwnd(winRadioButton.Handle)
                    winRadioButton.Width = g.MeasureString(winRadioButton.Text, winRadioButton.Font).Width + 20.0F
                    iLeft = iLeft + 4 + winRadioButton.Width
                Next

                ' The title width and the text box position are reset on every change, because the
                ' OtrosTecnicos and OtrosAgentes cases widen the title by 35 pixels. That moves
                ' the text box from x = 132 to x = 167.
                pictureTitulo.Width = 104
                textBoxBusqueda.Left = pictureTitulo.Left + pictureTitulo.Width + 14
                Select Case value
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_ARQUITECTOS)
                        pictureTitulo.ResourceKeyForImage = KEY_ARQUITECTOS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_EXPEDIENTES)
                        pictureTitulo.ResourceKeyForImage = KEY_EXPEDIENTES
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_DOCUMENTOS)
                        pictureTitulo.ResourceKeyForImage = KEY_DOCUMENTOS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Bancos
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_BANCOS)
                        pictureTitulo.ResourceKeyForImage = KEY_BANCOS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Colegios
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_COLEGIOS)
                        pictureTitulo.ResourceKeyForImage = KEY_COLEGIOS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Encargantes
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_ENCARGANTES)
                        pictureTitulo.ResourceKeyForImage = KEY_ENCARGANTES
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Oficinas
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_OFICINAS)
                        pictureTitulo.ResourceKeyForImage = KEY_OFICINAS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Organismos
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_ORGANISMOS)
                        pictureTitulo.ResourceKeyForImage = KEY_ORGANISMOS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Personas
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_PERSONAS)
                        pictureTitulo.ResourceKeyForImage = KEY_PERSONAS
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Registros
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_REGISTROS)
                        pictureTitulo.ResourceKeyForImage = KEY_REGISTROS
                    ' OtrosTecnicos and OtrosAgentes share the wider title and choose between two
                    ' bitmaps according to whether the interface language is English.
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.OtrosTecnicos
                        pictureTitulo.Width = pictureTitulo.Width + 35
                        textBoxBusqueda.Left = pictureTitulo.Left + pictureTitulo.Width + 14
                        If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.English Then
                            pictureTitulo.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_OUTROSAGENTES)
                            pictureTitulo.ResourceKeyForImage = KEY_OUTROSAGENTES
                        Else
                            pictureTitulo.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_OTROSAGENTES)
                            pictureTitulo.ResourceKeyForImage = KEY_OTROSAGENTES
                        End If
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.OtrosAgentes
                        pictureTitulo.Width = pictureTitulo.Width + 35
                        textBoxBusqueda.Left = pictureTitulo.Left + pictureTitulo.Width + 14
                        If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.English Then
                            pictureTitulo.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_OUTROSAGENTES)
                            pictureTitulo.ResourceKeyForImage = KEY_OUTROSAGENTES
                        Else
                            pictureTitulo.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_OTROSAGENTES)
                            pictureTitulo.ResourceKeyForImage = KEY_OTROSAGENTES
                        End If
                    ' Any entity without its own case shows the generic title image.
                    Case Else
                        pictureTitulo.Image = Generic.Resources.ResourcesPool.GetObject(KEY_IMAGEN_VACIA)
                        pictureTitulo.ResourceKeyForImage = KEY_IMAGEN_VACIA
                End Select
                ' The background comes from the user colour settings every time, which replaces
                ' any colour that ApplyStyle gave the title earlier.
                pictureTitulo.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
                pictureTitulo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            Catch Wex As LogSavedException
                Throw Wex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Puts the caret in the search box. Callers use it when they show the panel.
    ''' </summary>
    Public Sub InicializarFoco()
        Try
            textBoxBusqueda.Focus()
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Page size for the paged server call. It is not checked here, so zero or negative values
    ''' reach the server unchanged.
    ''' </summary>
    Public Property ResultadosPorPagina() As Integer
        Get
            Return m_iResultadosPorPagina
        End Get
        Set(ByVal value As Integer)
            m_iResultadosPorPagina = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing fires TextChanged, which does nothing for empty text.
    ''' </summary>
    Public Sub LimpiarTextoBusqueda()
        Try
            textBoxBusqueda.Text = ""
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' After the base class styles the rest, both picture boxes take the style's fill colour so
    ''' they blend with the rounded panel.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal oStyle As WinStyle)
        Try
            MyBase.ApplyStyle(oStyle)
            pictureAdornoIzq.BackColor = oStyle.FillColor
            pictureTitulo.BackColor = oStyle.FillColor
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Métodos privados"
    Private Sub InitializeComponents()
        Try
            textBoxBusqueda = New WinTextBox
            buttonBuscar = New WinButton
            pictureTitulo = New WinPictureBox
            pictureAdornoIzq = New WinPictureBox
            m_arrayListRadioButtonCriterios = New ArrayList

            imageButtonBusquedaAvanzada = New WinImageButton


            m_winRoundPanelControles = New PanelRedondo

            Me.SuspendLayout()

            Dim iOldWidthControl As Integer = MyBase.Width

            MyBase.Width = 508
            Dim left As Integer = 14

            m_winRoundPanelControles.Width = MyBase.Width - 10
            m_winRoundPanelControles.Height = TAM_VERT
            m_winRoundPanelControles.Left = 7
            m_winRoundPanelControles.Top = 1
            m_winRoundPanelControles.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
            m_winRoundPanelControles.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            Me.Controls.Add(m_winRoundPanelControles)

            m_winRoundPanelControles.Controls.Add(textBoxBusqueda)
            m_winRoundPanelControles.Controls.Add(buttonBuscar)
            m_winRoundPanelControles.Controls.Add(pictureTitulo)
            m_winRoundPanelControles.Controls.Add(pictureAdornoIzq)
            m_winRoundPanelControles.Controls.Add(imageButtonBusquedaAvanzada)

            '------------------------------
            pictureTitulo.Top = 14
            pictureTitulo.Left = left
            pictureTitulo.Width = 104
            pictureTitulo.Height = 20
            pictureTitulo.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            pictureTitulo.Name = "pictureTitulo"

            pictureTitulo.ResourceKeyForImage = KEY_IMAGEN_VACIA

            '------------------------------
            left = pictureTitulo.Left + pictureTitulo.Width + 14
            textBoxBusqueda.Top = 14
            textBoxBusqueda.Left = left
            textBoxBusqueda.Width = 100
            textBoxBusqueda.Height = 21
            textBoxBusqueda.ChangeDisplayMode(Gui.DisplayModes.Edit)
            textBoxBusqueda.CurrentEditionMode = Gui.EditionModes.NotMandatory
            textBoxBusqueda.Name = "textBoxBusqueda"

            '------------------------------
            left = textBoxBusqueda.Left + textBoxBusqueda.Width + 14

            pictureAdornoIzq.ResourceKeyForImage = "ImagenFlechaBusqueda"
            pictureAdornoIzq.Top = 14
            pictureAdornoIzq.Left = left
            pictureAdornoIzq.Width = 17
            pictureAdornoIzq.Height = 20
            pictureAdornoIzq.Name = "pictureAdornoIzq"

            '------------------------------
            left = pictureAdornoIzq.Left + pictureAdornoIzq.Width + 14
            m_iPosicionXInicioRadioButtons = left
            '------------------------------

            imageButtonBusquedaAvanzada.Width = 64
            imageButtonBusquedaAvanzada.Height = 20
            imageButtonBusquedaAvanzada.Top = 14
            imageButtonBusquedaAvanzada.Left = imageButtonBusquedaAvanzada.Parent.Width - 3 - imageButtonBusquedaAvanzada.Width
            imageButtonBusquedaAvanzada.Name = "imageButtonBusquedaAvanzada"
            imageButtonBusquedaAvanzada.ResourceKeyForImageDown = "imgBusquedaAvanzada"
            imageButtonBusquedaAvanzada.ResourceKeyForImage = "imgBusquedaAvanzada"
            imageButtonBusquedaAvanzada.ResourceKeyForImageOver = "imgBusquedaAvanzadaOver"
            imageButtonBusquedaAvanzada.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right

            '------------------------------
            buttonBuscar.Width = 68
            buttonBuscar.Height = 21
            buttonBuscar.Top = 14
            buttonBuscar.Left = imageButtonBusquedaAvanzada.Left - 7 - buttonBuscar.Width
            buttonBuscar.Text = "Buscar"
            buttonBuscar.ResourceKeyForText = "TextBuscar"
            buttonBuscar.Name = "buttonBuscar"
            buttonBuscar.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right


            MyBase.Width = iOldWidthControl

            m_bCloseBeforeShowing = False

            Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelSeparador)

            If ComponentesDeServidor.Constantes.TORNERA Then
                m_winRoundPanelControles.m_borderColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
                m_winRoundPanelControles.m_fillColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
                m_colorFondo = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
                pictureTitulo.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
                imageButtonBusquedaAvanzada.ResourceKeyForImage = "imgBusquedaAvanzadaEstudio"
                imageButtonBusquedaAvanzada.ResourceKeyForImageDown = "imgBusquedaAvanzadaEstudio"
                imageButtonBusquedaAvanzada.ResourceKeyForImageOver = "imgBusquedaAvanzadaOverEstudio"
                pictureAdornoIzq.ResourceKeyForImage = "ImagenFlechaBusquedaEstudio"
            End If

            m_winRoundPanelControles.m_borderColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            m_winRoundPanelControles.m_fillColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            m_colorFondo = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)

            Me.ResumeLayout(True)

        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    '-------------------------------------------------------------------------
    ' EVENTOS Y PROPIEDADES
    '-------------------------------------------------------------------------

    Private Sub textBoxBusqueda_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxBusqueda.TextChanged
        ' Auto-selects a criterion only when the text is exactly one character long and no
        ' criterion is checked yet. A digit checks the numeric default and a letter checks the
        ' alphabetic default. Example: typing 7 checks the numeric default, and typing b checks
        ' the letter default. Once a criterion is checked or more text is typed, the choice is
        ' left to the user.
        Dim sValor As String
        Dim winRadioButton As WinRadioButton

        Try
            sValor = textBoxBusqueda.Text
            ' And evaluates both operands, but Chars(0) is read only inside the block, where the
            ' length is known to be 1.
            If (sValor.Length = 1) And (bHayAlgunRadioButtonSeleccionado() = False) Then
                If (m_iIndiceSeleccionNumerica > -1) AndAlso (Char.IsDigit(sValor.Chars(0))) Then

                    winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(m_iIndiceSeleccionNumerica), WinRadioButton)
                    winRadioButton.Checked = True
                End If
                If (m_iIndiceSeleccionAlfabetica > -1) AndAlso (Char.IsLetter(sValor.Chars(0))) Then
                    winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(m_iIndiceSeleccionAlfabetica), WinRadioButton)
                    winRadioButton.Checked = True
                End If
                ' For case files, a first character that picked nothing, such as "-", also
                ' falls back to the numeric default, where the entity has one.
                If (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes) And (m_iIndiceSeleccionNumerica > -1) AndAlso (bHayAlgunRadioButtonSeleccionado() = False) Then
                    winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(m_iIndiceSeleccionNumerica), WinRadioButton)
                    winRadioButton.Checked = True
                End If
            End If
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a search with the first checked criterion. It builds the filter for that entity and
    ''' position, fetches the results, maps the basic column names onto the result table and raises
    ''' ResultadosDisponibles. With no criterion checked, it only shows an error message.
    ''' </summary>
    Private Sub buttonBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonBuscar.Click
        Dim winRadioButton As WinRadioButton
        Dim iIndiceRadioButton As Integer
        Dim iIndiceRadioButtonSeleccionado As Integer
        Dim iCuentaResultados As Integer
        Dim alColumnasBasicas As ArrayList
        Dim alColumnasBasicasOrdenacion As ArrayList
        Dim iPosicionPunto As Integer
        Dim lIndiceNombreColumnaBasica As Integer
        Dim sTextoColumnaBasica As String
        Dim sFiltro As String
        Dim sCriterioSeleccionado As String
        'Construccion de ordenación
        Dim iOrdenacion As Integer = -1

        Dim viCodeTotalResults As Integer
        Dim vDataOrdering As Utilities.DataOrdering
        'En vez de Cursor.Current = Cursors.WatingCursor 
        Dim cursorAnterior As Windows.Forms.Cursor
        Try

            ' The previous cursor is saved so that Finally can restore it whether the search
            ' succeeds or fails.
            cursorAnterior = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Starts the global stopwatch of the service components library. This method does not
            ' stop it.
            Generic.ServiceComponents.Stopwatch.StartGlobal()
            If Not m_dTableResultados Is Nothing Then
                m_dTableResultados.Dispose()
                m_dTableResultados = Nothing
            End If

            iIndiceRadioButtonSeleccionado = -1
            iIndiceRadioButton = 0
            ' Stops at the first checked button and keeps its caption as the start of the readable
            ' description.
            While (iIndiceRadioButton < m_arrayListRadioButtonCriterios.Count) AndAlso (iIndiceRadioButtonSeleccionado = -1)
                winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(iIndiceRadioButton), WinRadioButton)
                If winRadioButton.Checked Then
                    iIndiceRadioButtonSeleccionado = iIndiceRadioButton
                    sCriterioSeleccionado = winRadioButton.Text
                Else
                    iIndiceRadioButton += 1
                End If
            End While
            If iIndiceRadioButtonSeleccionado <> -1 Then

                ' Branch order matters, because the first matching branch wins. This branch covers
                ' position 0 for Arquitectos, Expedientes and Documentos, while position 0 for
                ' Personas, Organismos, Encargantes and OtrosAgentes is the NIF further down. Each
                ' branch passes the real field name of the chosen row and appends to the
                ' description the operator it shows: "=", a space, or the localized contains word.
                If ((m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos) Or _
                   (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes) Or _
                   (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos)) AndAlso _
                   (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_CODIGO_COLEGIADO) Then
                    sFiltro = ConstruyeWhereCodigoColegiado(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " = "

                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_EXPS_DOCS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "

                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_EXPS_DOCS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "


                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_ARQS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "


                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Personas Or _
                        m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Organismos) AndAlso _
                       (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_ORGANISMOS_PERSONAS_OTROSTECNICOS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "


                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Encargantes) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_ORGANISMOS_PERSONAS_OTROSTECNICOS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "

                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.OtrosAgentes) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NIF_ENCARGANTE_EN_ORGANISMOS_PERSONAS_OTROSTECNICOS) Then
                    sFiltro = ConstruyeWhereCodigoBusquedaPorNif(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " "
                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos) AndAlso _
                   (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_NOMBRE_COL) AndAlso _
                   ComponentesDeServidor.Constantes.TORNERA = False Then
                    sFiltro = ConstruyeWhereBusquedaPorNombreDeColegiado(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " " & Generic.Resources.ResourcesPool.GetString("TextOperadorContengaA") & " "


                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_CODIGO_EXPEDIENTE) Then
                    sFiltro = ConstruyeWhereCodigoExpediente(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " = "


                ElseIf (m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes) AndAlso (iIndiceRadioButtonSeleccionado = RADIO_BUTTON_CODIGO_ARCHIVO_EXPEDIENTE) Then
                    sFiltro = ConstruyeWhereCodigoArchivoExpediente(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " = "


                ElseIf m_iEntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Registros Then
                    If iIndiceRadioButtonSeleccionado = RADIO_BUTTON_FECHA_REGISTRO Then
                        sFiltro = ConstruyeWhereFechaRegistro(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                        sCriterioSeleccionado &= " = "


                    ElseIf iIndiceRadioButtonSeleccionado = RADIO_BUTTON_CODIGO_REGISTRO Then
                        sFiltro = ConstruyeWhereCodigoRegistro(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                        sCriterioSeleccionado &= " = "

                    Else
                        sFiltro = GetCriterioConsulta(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                        sCriterioSeleccionado &= " " & Generic.Resources.ResourcesPool.GetString("TextOperadorContengaA") & " "
                    End If

                Else
                    ' Every remaining criterion becomes a LIKE search, with wildcards on both
                    ' sides, over the row's columns. FiltroAdicional is not added.
                    sFiltro = GetCriterioConsulta(m_dTableCriterios.Rows(iIndiceRadioButtonSeleccionado)("nombre_campo_real"), textBoxBusqueda.Text)
                    sCriterioSeleccionado &= " " & Generic.Resources.ResourcesPool.GetString("TextOperadorContengaA") & " "
                End If
                ' The text box is read again after a builder may have rewritten it, so the
                ' description shows the expanded code. Example: with caption Código and input 123
                ' rewritten to a full code, the description reads Código = followed by that code.
                ' An empty box shows ''.
                If textBoxBusqueda.Text <> "" Then
                    sCriterioSeleccionado &= textBoxBusqueda.Text
                Else
                    sCriterioSeleccionado &= "''"
                End If
                ' The filter is stored before the server call, so Consulta reflects it even if the
                ' call then fails.
                m_sConsulta = sFiltro
                ' The count, code and ordering variables passed here are the same ones raised with
                ' ResultadosDisponibles below. iOrdenacion is passed as -1 from its declaration.
                If m_bPaginar Then
                    m_dTableResultados = m_oFPS.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iCuentaResultados, m_iEntidadABuscar, sFiltro, m_iResultadosPorPagina, 1, Generic.Resources.ResourcesPool.ActualLanguage, viCodeTotalResults, vDataOrdering, iOrdenacion, True, True)
                Else
                    m_dTableResultados = m_oFPS.ObtenerCuentaYResultadosYParametrosOrdenacion(iCuentaResultados, m_iEntidadABuscar, sFiltro, Generic.Resources.ResourcesPool.ActualLanguage, viCodeTotalResults, vDataOrdering, iOrdenacion, True, True)
                End If
                ' Basic column names may carry a qualifier before the last dot, and that qualifier
                ' is dropped before the column is looked up in the result table. Example: T.NOMBRE
                ' becomes NOMBRE. A name without a dot stays whole, because LastIndexOf returns -1
                ' and Substring(0) keeps everything.
                alColumnasBasicas = m_oFPS.ObtenerColumnasBasicas(m_iEntidadABuscar)
                ' When the server returns no basic columns, the event carries Nothing in their
                ' place.
                If Not alColumnasBasicas Is Nothing Then
                    alColumnasBasicasOrdenacion = New ArrayList
                    For lIndiceNombreColumnaBasica = 0 To alColumnasBasicas.Count - 1
                        sTextoColumnaBasica = alColumnasBasicas(lIndiceNombreColumnaBasica).ToString()
                        iPosicionPunto = sTextoColumnaBasica.LastIndexOf(".")
                        sTextoColumnaBasica = sTextoColumnaBasica.Substring(iPosicionPunto + 1)
                        ' The DataColumnCollection indexer returns Nothing for a name the table
                        ' lacks, so such an entry is added to the list as Nothing.
                        alColumnasBasicasOrdenacion.Add(m_dTableResultados.Columns(sTextoColumnaBasica))
                    Next
                End If
                RaiseEvent ResultadosDisponibles(m_dTableResultados, iCuentaResultados, alColumnasBasicasOrdenacion, sCriterioSeleccionado, viCodeTotalResults, vDataOrdering)
            Else
                ' No criterion is checked, so the localized prompt is shown and the server is not
                ' called.
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_TEXTO_SELECCIONAR_CRITERIO))
            End If

        Catch Wex As LogSavedException
            ' A LogSavedException from any builder or server call has already been logged. Here it
            ' becomes the default error message instead of propagating further.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Restores the saved cursor on every path, including errors.
            System.Windows.Forms.Cursor.Current = cursorAnterior
        End Try
    End Sub
    ''' <summary>
    ''' Builds an OR of LIKE conditions, one for each semicolon-separated column, with wildcards on
    ''' both sides of the text as formatted by the DBCache literal builder. The whole condition is
    ''' wrapped in double parentheses. Example: NOMBRE;APELLIDOS with ana gives ((NOMBRE LIKE x OR
    ''' APELLIDOS LIKE x)), where x is the wildcarded literal built from ana.
    ''' </summary>
    Private Function GetCriterioConsulta(ByVal sColumnasFiltro As String, ByVal sTextoBusqueda As String) As String
        Dim sColumnasFiltroOR() As String
        Dim sbFiltro As System.Text.StringBuilder
        Dim sNombreColumna As String

        Try
            sbFiltro = New System.Text.StringBuilder()
            sColumnasFiltroOR = sColumnasFiltro.Split(";")
            For Each sNombreColumna In sColumnasFiltroOR
                ' OR goes between conditions and never before the first one.
                If sbFiltro.Length > 0 Then
                    sbFiltro.Append(" OR ")
                End If
                sbFiltro.Append(sNombreColumna & " LIKE ")
                sbFiltro.Append(Generic.Databases.Database.Item("DBCache").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.Both, sTextoBusqueda, Generic.Databases.QueryLiteral.WildCard.Both))
            Next
            Return "((" & sbFiltro.ToString & "))"
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as any radio button is checked, and False when none is checked or the
    ''' list is empty.
    ''' </summary>
    Private Function bHayAlgunRadioButtonSeleccionado() As Boolean
        Dim iIndice As Integer
        Dim winRadioButton As WinRadioButton
        Try
            For iIndice = 0 To m_arrayListRadioButtonCriterios.Count - 1
                winRadioButton = DirectCast(m_arrayListRadioButtonCriterios(iIndice), WinRadioButton)
                If winRadioButton.Checked Then
                    Return True
                End If
            Next
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Enter calls the click handler directly, with the panel as sender, but only while
    ''' HabilitaRetornoParaBuscar is True. Because radio buttons are wired to this handler too, the
    ''' sender may be one of them.
    ''' </summary>
    Private Sub textBoxBusqueda_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textBoxBusqueda.KeyDown
        Try
            If ((e.KeyCode = Windows.Forms.Keys.Enter) OrElse (e.KeyCode = Windows.Forms.Keys.Return)) AndAlso m_bHabilitaRetorno Then
                buttonBuscar_Click(Me, New System.EventArgs)

            End If
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Only forwards the current entity. No search runs here.
    ''' </summary>
    Private Sub imageButtonBusquedaAvanzada_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageButtonBusquedaAvanzada.Click
        Try
            RaiseEvent MostrarBusquedaAvanzada(m_iEntidadABuscar)
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '---------------------------------------------------------------------
    ' FILTROS SOBRE COLUMNAS DE BÚSQUEDA
    '---------------------------------------------------------------------
    Private Function ConstruyeWhereCodigoColegiado(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        ' Numeric text gives an equality on the field, with the text inserted as typed. Any other
        ' text gives 1 = 0, which matches no row. Empty text gives no condition of its own.
        ' Example: 123 gives campo = 123, followed by AND and FiltroAdicional when that is set.
        Dim sFiltro As String
        Try
            If sValorABuscar <> "" Then
                If IsNumeric(sValorABuscar) Then
                    sFiltro = sNombreCampo & " = " & sValorABuscar & " "
                Else
                    sFiltro = " 1 = 0 "
                End If
            Else
                '----------------------------------------------------------------
                ' Only when used at startup, to activate the condition
                '----------------------------------------------------------------
                sFiltro = ""
            End If

            ' Shared tail of the code builders: when both filters exist, FiltroAdicional is joined
            ' with AND, and when this filter is empty, FiltroAdicional is returned alone.
            If sFiltro <> "" Then
                If m_sFiltroAdicional <> "" Then
                    sFiltro &= " AND " & m_sFiltroAdicional
                End If
            Else
                sFiltro &= m_sFiltroAdicional
            End If
            Return sFiltro
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Expands a short numeric archive code to its stored form and matches it exactly. Before the
    ''' year AnoEntradaNuevoCodigoExpediente in AppSettings, input of up to 4 digits gets the year's
    ''' last two digits in front, padded to 4 digits; longer input is padded to 6. Example: 123
    ''' becomes YY0123, with the delegation code in front. From that year on, users of the
    ''' CodDelegacionDigital delegation get the digital form. Non-numeric text is searched as typed.
    ''' </summary>
    Private Function ConstruyeWhereCodigoArchivoExpediente(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        Dim sCodigoArchivoExpediente As String
        Dim iCodigoArchivoExpediente As Integer
        Dim sCodigoCompletoArchivoExpediente As String
        Dim sFiltro As String
        Try
            If sValorABuscar <> "" Then
                If IsNumeric(sValorABuscar) Then

                    ' Integer.Parse drops leading zeros, so 0042 and 42 expand the same way. Text
                    ' that IsNumeric accepts but Integer.Parse rejects, such as 1.5, raises an
                    ' error that is logged.
                    iCodigoArchivoExpediente = Integer.Parse(sValorABuscar)
                    If Now.Year < CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then

                        If sValorABuscar.Length <= 4 Then
                            ' Formatting the year as four digits and taking Substring(2) keeps its
                            ' last two digits, shown as YY in the examples here.
                            sCodigoCompletoArchivoExpediente = Now.Year.ToString("0000").Substring(2)
                            sCodigoArchivoExpediente = sCodigoCompletoArchivoExpediente & iCodigoArchivoExpediente.ToString("0000")
                        Else
                            sCodigoArchivoExpediente = iCodigoArchivoExpediente.ToString("000000")
                        End If
                    Else
                        ' The digital delegation uses the 5-digit counter form from
                        ' CompletaCodigoArchivoExpedienteDigital.
                        If EstadoDeUsuario.CodigoDelegacion = System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital") Then

                            sCodigoArchivoExpediente = CompletaCodigoArchivoExpedienteDigital(sValorABuscar, 5)

                        Else
                            If sValorABuscar.Length <= 4 Then
                                sCodigoCompletoArchivoExpediente = Now.Year.ToString("0000").Substring(2)
                                sCodigoArchivoExpediente = sCodigoCompletoArchivoExpediente & iCodigoArchivoExpediente.ToString("0000")
                            Else
                                sCodigoArchivoExpediente = iCodigoArchivoExpediente.ToString("000000")
                            End If
                        End If
                    End If
                    ' Every expanded numeric code gets the user's delegation code in front. Text
                    ' searched as typed does not.
                    sCodigoArchivoExpediente = EstadoDeUsuario.DelegacionCodigo & sCodigoArchivoExpediente
                Else       'El valor a buscar no es numérico
                    sCodigoArchivoExpediente = sValorABuscar
                End If
                ' The code actually searched is written back into the box. TextChanged acts only
                ' while no criterion is checked, and one is always checked at this point.
                textBoxBusqueda.Text = sCodigoArchivoExpediente
                ' Literals here are formatted by the DBCentral database, while the LIKE searches
                ' use DBCache.
                sFiltro = sNombreCampo & "=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sCodigoArchivoExpediente)
                'Puede buscar por todo el código almacenado en la vista o por la parte numérica.
                If EstadoDeUsuario.CodigoDelegacion = System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital") Then
                    If IsNumeric(sValorABuscar) Then

                        ' The second candidate uses the 4-digit counter form. Example: 7 gives
                        ' YY0007 alongside YY00007 from the first form, each with the delegation
                        ' code in front.
                        sCodigoArchivoExpediente = CompletaCodigoArchivoExpedienteDigital(sValorABuscar, 4)

                        sCodigoArchivoExpediente = EstadoDeUsuario.DelegacionCodigo & sCodigoArchivoExpediente
                    Else
                        sCodigoArchivoExpediente = sValorABuscar
                    End If
                    sFiltro = "(" & sFiltro & " OR " & sNombreCampo & " = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sCodigoArchivoExpediente) & ")"
                End If

            Else
                sFiltro = ""
            End If

            If sFiltro <> "" Then
                If m_sFiltroAdicional <> "" Then
                    sFiltro &= " AND " & m_sFiltroAdicional
                End If
            Else
                sFiltro &= m_sFiltroAdicional
            End If

        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sFiltro
    End Function

    ''' <summary>
    ''' From the changeover year on, a numeric entry becomes a code of at least 5 digits. When 5
    ''' digits or fewer were typed, the year's last two digits go in front. Example: 42 gives
    ''' YY00042. 000042 has 6 characters and parses to 42, so it becomes 00042 with no year, and
    ''' 1234567 stays as typed. No delegation code is added here.
    ''' </summary>
    Private Function ConstruyeWhereCodigoExpediente(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        Dim sCodigoExpediente As String
        Dim sCodigoColegiado As String
        Dim iCodigoExpediente As Integer
        Dim sFiltro As String

        Try
            'Nota: Este filtro está diseñado para búsquedas rápidas, si se desea buscar por partes 
            'de expediente debe utilizarse el indexador.
            If Now.Year >= CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then

                If sValorABuscar <> "" Then
                    If IsNumeric(sValorABuscar) Then
                        iCodigoExpediente = Integer.Parse(sValorABuscar)
                        If sValorABuscar.Length <= 5 Then
                            sCodigoColegiado = Now.Year.ToString("0000").Substring(2)
                            sCodigoExpediente = iCodigoExpediente.ToString
                            While sCodigoExpediente.Length < 5
                                sCodigoExpediente = "0" & sCodigoExpediente
                            End While
                            sCodigoExpediente = sCodigoColegiado & sCodigoExpediente
                        Else
                            sCodigoExpediente = iCodigoExpediente.ToString
                            While sCodigoExpediente.Length < 5
                                sCodigoExpediente = "0" & sCodigoExpediente
                            End While
                        End If
                    Else       'El valor a buscar no es numérico
                        sCodigoExpediente = sValorABuscar

                    End If
                    textBoxBusqueda.Text = sCodigoExpediente
                    sFiltro = sNombreCampo & "=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpediente)
                Else
                    sFiltro = ""
                End If
                If sFiltro <> "" Then
                    If m_sFiltroAdicional <> "" Then
                        sFiltro &= " AND " & m_sFiltroAdicional
                    End If
                Else
                    sFiltro &= m_sFiltroAdicional
                End If
            Else        'Antes del año de entrada del nuevo código es un código de archivo expediente
                ' Before the changeover year the same input is read as an archive code, and that
                ' builder applies its own FiltroAdicional handling.
                sFiltro = ConstruyeWhereCodigoArchivoExpediente(sNombreCampo, sValorABuscar)
            End If

        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sFiltro
    End Function

    ''' <summary>
    ''' Text that IsDate accepts under the current culture is compared as a DBCentral date literal.
    ''' Any other text is joined to the field with the localized word from TextOperadorContengaA and
    ''' a string literal. Empty text gives an empty filter, and FiltroAdicional is not appended
    ''' here.
    ''' </summary>
    Private Function ConstruyeWhereFechaRegistro(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        Dim sFiltro As String
        Try
            If sValorABuscar <> "" Then
                If IsDate(sValorABuscar) Then
                    sFiltro = sNombreCampo & " = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromDate(CDate(sValorABuscar)) & " "
                Else
                    sFiltro = sNombreCampo & " " & Generic.Resources.ResourcesPool.GetString("TextOperadorContengaA") & " " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sValorABuscar)
                End If
            Else
                sFiltro = ""
            End If

            Return sFiltro
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Expands a numeric registro number to the stored code. Input of up to 6 digits gets the
    ''' year's last two digits in front, padded to 6 digits; longer input is padded to 8. The
    ''' delegation code then goes in front. Example: 15 gives YY000015 and 1234567 gives 01234567,
    ''' each after the delegation code. Non-numeric text is matched as typed.
    ''' </summary>
    Private Function ConstruyeWhereCodigoRegistro(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        Dim sCodigoRegistro As String
        Dim sCodigoColegiado As String
        Dim iCodigoRegistro As Integer
        Dim sFiltro As String
        Dim oFiltroFPS As FiltrosPredefinidosServidor

        Try
            If sValorABuscar <> "" Then
                If IsNumeric(sValorABuscar) Then

                    iCodigoRegistro = Integer.Parse(sValorABuscar)
                    If sValorABuscar.Length <= 6 Then
                        sCodigoColegiado = Now.Year.ToString("0000").Substring(2)
                        sCodigoRegistro = sCodigoColegiado & iCodigoRegistro.ToString("000000")
                    Else
                        sCodigoRegistro = iCodigoRegistro.ToString("00000000")
                    End If
                    oFiltroFPS = New FiltrosPredefinidosServidor
                    sCodigoRegistro = EstadoDeUsuario.DelegacionCodigo & sCodigoRegistro

                Else       'El valor a buscar no es numérico
                    sCodigoRegistro = sValorABuscar
                End If
                ' The box shows the code that is searched, as in the other code builders.
                textBoxBusqueda.Text = sCodigoRegistro
                sFiltro = sNombreCampo & "=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sCodigoRegistro)
            Else
                sFiltro = ""
            End If
            If sFiltro <> "" Then
                If m_sFiltroAdicional <> "" Then
                    sFiltro &= " AND " & m_sFiltroAdicional
                End If
            Else
                sFiltro &= m_sFiltroAdicional
            End If
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sFiltro
    End Function

    ''' <summary>
    ''' The input is trimmed first, so surrounding spaces never count toward the length. Nine
    ''' characters or more give an exact match, and fewer give a substring search through
    ''' GetCriterioConsulta. Example: 12345678Z is compared with =, while 1234 matches any value
    ''' containing 1234. Blank text leaves only FiltroAdicional.
    ''' </summary>
    Private Function ConstruyeWhereCodigoBusquedaPorNif(ByVal sNombreCampo As String, ByVal sValorABuscar As String) As String
        Dim sFiltro As String
        Try
            sValorABuscar = sValorABuscar.Trim
            If sValorABuscar <> "" Then
                If sValorABuscar.Length >= NUMERO_CARACTERES_NIF Then
                    sFiltro = sNombreCampo & " = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromString(sValorABuscar) & " "
                Else
                    sFiltro = GetCriterioConsulta(sNombreCampo, sValorABuscar)
                End If
            Else
                '----------------------------------------------------------------
                ' Only when used at startup, to activate the condition
                '----------------------------------------------------------------
                sFiltro = ""
            End If

            If sFiltro <> "" Then
                If m_sFiltroAdicional <> "" Then
                    sFiltro &= " AND " & m_sFiltroAdicional
                End If
            Else
                sFiltro &= m_sFiltroAdicional
            End If
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sFiltro
    End Function
    ''' <summary>
    ''' The filter always targets the Nombre column, whatever sColumnasFiltro holds. It does not
    ''' append m_sFiltroAdicional. It is reached only when TORNERA is False.
    ''' </summary>
    Private Function ConstruyeWhereBusquedaPorNombreDeColegiado(ByVal sColumnasFiltro As String, ByVal sTextoBusqueda As String) As String
        Dim sColumnasFiltroOR() As String
        Dim sbFiltro As System.Text.StringBuilder
        Dim sNombreColumna As String

        Try
            sbFiltro = New System.Text.StringBuilder()
            ' Wildcards go on both sides and are formatted by the DBCache literal builder, as in
            ' GetCriterioConsulta. Unlike that function, this result has no outer parentheses.
            sbFiltro.Append("Nombre LIKE ")
            sbFiltro.Append(Generic.Databases.Database.Item("DBCache").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.Both, sTextoBusqueda, Generic.Databases.QueryLiteral.WildCard.Both))

            Return sbFiltro.ToString
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    '-------------------------------------------------------------------------
    ' OTRAS FUNCIONES
    '-------------------------------------------------------------------------
    Private Function CompletaCodigoArchivoExpedienteDigital(ByVal sValoraBuscar As String, ByVal iDigitosContadorEnExpCodigo As Integer) As String
        ' Pads the counter for the digital delegation. With 5, input of up to 5 digits gets the
        ' year's last two digits plus 5-digit padding, and longer input gets 7-digit padding. With
        ' 4, input of up to 4 digits gets the year plus 4-digit padding, and longer input gets
        ' 6-digit padding. Any other count behaves like 5. Example: 7 gives YY00007 with 5 and
        ' YY0007 with 4. The input must parse as an Integer.
        Dim iCodigoExpediente As Integer
        Dim sCodigoCompletoArchivoExpediente As String
        Dim sCodigoExpediente As String

        Try
            sCodigoExpediente = sValoraBuscar
            iCodigoExpediente = Integer.Parse(sValoraBuscar)
            If iDigitosContadorEnExpCodigo = 5 Then

                If sValoraBuscar.Length <= 5 Then
                    sCodigoCompletoArchivoExpediente = Now.Year.ToString("0000").Substring(2)
                    sCodigoExpediente = sCodigoCompletoArchivoExpediente & iCodigoExpediente.ToString("00000")
                Else
                    sCodigoExpediente = iCodigoExpediente.ToString("0000000")
                End If

            ElseIf iDigitosContadorEnExpCodigo = 4 Then
                If sValoraBuscar.Length <= 4 Then
                    sCodigoCompletoArchivoExpediente = Now.Year.ToString("0000").Substring(2)
                    sCodigoExpediente = sCodigoCompletoArchivoExpediente & iCodigoExpediente.ToString("0000")

                Else
                    'Para buscar en el campo "contador" dentro del código del expediente.
                    sCodigoExpediente = iCodigoExpediente.ToString("000000")

                End If
            Else
                If sValoraBuscar.Length <= 5 Then
                    sCodigoCompletoArchivoExpediente = Now.Year.ToString("0000").Substring(2)
                    sCodigoExpediente = sCodigoCompletoArchivoExpediente & iCodigoExpediente.ToString("00000")
                Else
                    sCodigoExpediente = iCodigoExpediente.ToString("0000000")
                End If
            End If


            ' The result is returned by assigning it to the function name. The caller adds the
            ' delegation code.
            CompletaCodigoArchivoExpedienteDigital = sCodigoExpediente

        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Reapplies the user colour settings to the panel, its rounded container, its picture boxes
    ''' and its image button. The rounded panel's BackColor receives m_colorFondo as it stood before
    ''' this call. The refreshed colour is stored afterwards and is used by radio buttons created on
    ''' later entity changes, because this method does not touch existing radio buttons.
    ''' </summary>
    Public Overrides Sub ChangeColor()
        Try
            m_winRoundPanelControles.BackColor = m_colorFondo
            m_winRoundPanelControles.m_borderColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            m_winRoundPanelControles.m_fillColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelSeparador)
            m_colorFondo = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)

            pictureTitulo.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            pictureAdornoIzq.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            imageButtonBusquedaAvanzada.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
        Catch Wex As LogSavedException
            Throw Wex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#End Region



End Class
