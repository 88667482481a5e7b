' Shows a modal information dialog under a coloured header with a title, an optional icon, an
' optional check box and Accept/Cancel buttons. Its body is either HTML text in a web browser
' control or a bound data grid. Callers construct it with a title and text, set the properties,
' then call ShowDialog or ShowInfo; most settings are kept in fields and applied only in the Load
' handler, so they must be set before the form is shown. When the grid has a selection column,
' Accept writes each row's tick back into the form's copy of the table, which is read through
' GridInfo after the dialog returns OK. Errors are logged remotely unless they arrive as
' LogSavedException, which marks an error already logged, and are then shown with the default
' error message.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Public Class FormInformacion
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Defaults for the form and header colours; ColorFondo and ColorCabecera replace them, and
    ''' Load applies whatever is set by then.
    ''' </summary>
    Private m_COLOR_FONDO As Color = Color.FromArgb(239, 244, 246)
    Private m_COLOR_CABECERA As Color = Color.FromArgb(111, 134, 165)
    ''' <summary>
    ''' Makes Load choose the grid over the web browser; ShowGrid keeps it in step with the two
    ''' controls' visibility.
    ''' </summary>
    Private m_bMostrarGrid As Boolean = False
    Private m_dtInfoGrid As DataTable
    Private m_oRecursosImagenGrid As ArrayList
    Private m_sColumnaValoresImagenGrid As String
    Private m_oColumnasNoVisiblesGrid As ArrayList
    Private m_bMostrarCheckGridSeleccion As Boolean
    Private m_sColumnaValoresColumnaSeleccion As String
    Private m_sNombreColumnaSeleccion As String
    Private m_bMostrarCheck As Boolean = True
    Private m_bMostrarCancel As Boolean
    Private m_sIconImage As String
    Private m_sTitulo As String
    Private m_bMostrarImagen As Boolean = True
    Private m_sTexto As String
    Private m_lHeightFormulario As Long

    ''' <summary>
    ''' Two lines is the height the designer layout fits; Load enlarges the title only for values
    ''' above 2.
    ''' </summary>
    Private m_iNumLineasTitulo As Integer = 2


    ''' <summary>
    ''' Title and text are stored before InitializeComponent and read in Load; SetResourceKeys must
    ''' follow InitializeComponent because it touches the designer's controls.
    ''' </summary>
    Public Sub New(ByVal sTitulo As String, ByVal sTexto As String)

        Me.m_sTitulo = sTitulo
        Me.m_sTexto = sTexto
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.SetResourceKeys()
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' At construction the icon key is still Nothing, which Visual Basic treats as equal to "",
        ' so the default icon key is used; the IconImage setter replaces it later.
        If Me.m_sIconImage = "" Then
            Me.PictInfo.ResourceKeyForImage = "imgIconoInfo32_bn"
        Else
            Me.PictInfo.ResourceKeyForImage = Me.m_sIconImage
        End If

        Me.Text = ResourcesPool.GetString("Información")
        Me.btnAceptar.ResourceKeyForText = "TextAceptar"
        Me.btnCancelar.ResourceKeyForText = "TextCancelar"
        Me.chkNoVolverMostrar.ResourceKeyForText = "TextNoVolverMostrarMensaje"
        ' The label gets an empty-text key here; Load sets its text from the stored title.
        Me.LabelTitulo.ResourceKeyForText = "TextVacio"
    End Sub

    ''' <summary>
    ''' Reads the check box at call time, so it is meant to be read after the dialog closes. If
    ''' reading it throws, the error is shown and the getter returns False, the Boolean default.
    ''' </summary>
    Public ReadOnly Property NoVolverAMostrar() As Boolean
        Get
            Try

                Return Me.chkNoVolverMostrar.Checked


            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Catch Exception As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, Exception.Message)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Only switches which body control is visible; Load also needs GridInfo to be non-Nothing to
    ''' fill the grid, otherwise the text goes to the hidden browser.
    ''' </summary>
    Public WriteOnly Property ShowGrid() As Boolean

        Set(ByVal value As Boolean)
            Me.m_bMostrarGrid = value
            Me.GridInformacion.Visible = value
            Me.WebBrowserInfo.Visible = Not value
        End Set
    End Property


    Public Property GridInfo() As DataTable

        Get
            Return Me.m_dtInfoGrid
        End Get
        Set(ByVal value As DataTable)
            ' Stores a copy, so the caller's table is left unchanged and Accept writes only to the
            ' copy that the getter returns; a Nothing value throws here.
            Me.m_dtInfoGrid = value.Copy()
        End Set
    End Property

    ''' <summary>
    ''' Indexed by the values of the column named in GridColumnaValoresImagen; each item is a
    ''' resource key for a bitmap.
    ''' </summary>
    Public WriteOnly Property GridRecursosImagenes() As ArrayList

        Set(ByVal value As ArrayList)
            Me.m_oRecursosImagenGrid = value
        End Set
    End Property

    Public WriteOnly Property GridColumnaValoresImagen() As String

        Set(ByVal value As String)
            Me.m_sColumnaValoresImagenGrid = value
        End Set
    End Property

    ''' <summary>
    ''' Names of grid columns to hide; CargarDataGrid loops over it unconditionally, so it must be
    ''' set before a grid is loaded.
    ''' </summary>
    Public WriteOnly Property GridColumnasNoVisibles() As ArrayList

        Set(ByVal value As ArrayList)
            Me.m_oColumnasNoVisiblesGrid = value
        End Set
    End Property

    Public WriteOnly Property ShowCheckGridSeleccion() As Boolean

        Set(ByVal value As Boolean)
            Me.m_bMostrarCheckGridSeleccion = value
        End Set
    End Property

    Public WriteOnly Property GridColumnaValoresColumnaSeleccion() As String

        Set(ByVal value As String)
            Me.m_sColumnaValoresColumnaSeleccion = value
        End Set
    End Property

    ''' <summary>
    ''' Used as both header text and column name of the added check box column; Accept reads the
    ''' ticks back by this name.
    ''' </summary>
    Public WriteOnly Property GridNombreColumnaSeleccion() As String

        Set(ByVal value As String)
            Me.m_sNombreColumnaSeleccion = value
        End Set
    End Property

    ''' <summary>
    ''' The setter shows or hides the check box at once; Load forces it visible only when True, so
    ''' False keeps it hidden.
    ''' </summary>
    Public Property ShowCheck() As Boolean

        Get
            Return Me.m_bMostrarCheck
        End Get
        Set(ByVal value As Boolean)
            Me.m_bMostrarCheck = value
            Me.chkNoVolverMostrar.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load, where it decides the Cancel button's visibility and the button layout.
    ''' </summary>
    Public Property ShowCancel() As Boolean

        Get
            Return Me.m_bMostrarCancel
        End Get
        Set(ByVal value As Boolean)
            Me.m_bMostrarCancel = value
        End Set
    End Property

    Public Property ShowImage() As Boolean

        Get
            Return Me.m_bMostrarImagen
        End Get
        Set(ByVal value As Boolean)
            Me.m_bMostrarImagen = value
        End Set
    End Property

    Public Property IconImage() As String

        Get
            Return Me.m_sIconImage
        End Get
        Set(ByVal value As String)
            Me.m_sIconImage = value
            Me.PictInfo.ResourceKeyForImage = value
        End Set
    End Property

    Public Property ShowScrollBar() As Boolean

        Get
            Return Me.WebBrowserInfo.ScrollBarsEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.WebBrowserInfo.ScrollBarsEnabled = value
        End Set
    End Property

    Public WriteOnly Property NumeroLineasTitulo() As Integer

        Set(ByVal value As Integer)
            Me.m_iNumLineasTitulo = value
        End Set
    End Property

    Private m_bCheckObligatorio As Boolean
    Private m_sRutaFicheroInformacion As String
    Private m_sTextoEnlaceFicheroInformacion As String

    ''' <summary>Back colour of the form and its title, applied at Load.</summary>
    Public WriteOnly Property ColorFondo() As Color
        Set(ByVal value As Color)
            Me.m_COLOR_FONDO = value
        End Set
    End Property

    ''' <summary>Colour of the header strip, applied at Load.</summary>
    Public WriteOnly Property ColorCabecera() As Color
        Set(ByVal value As Color)
            Me.m_COLOR_CABECERA = value
        End Set
    End Property

    ''' <summary>Colour of the title text.</summary>
    Public WriteOnly Property ColorLabel() As Color
        Set(ByVal value As Color)
            Me.LabelTitulo.ForeColor = value
        End Set
    End Property

    ''' <summary>Resource key of the check box text; the check box is shown.</summary>
    Public WriteOnly Property CheckLabel() As String
        Set(ByVal value As String)
            Me.chkNoVolverMostrar.ResourceKeyForText = value
            Me.ShowCheck = True
        End Set
    End Property

    ''' <summary>When True, Accept stays disabled until the check box is ticked.</summary>
    Public WriteOnly Property CheckMandatory() As Boolean
        Set(ByVal value As Boolean)
            Me.m_bCheckObligatorio = value
            ' Accept is enabled when the tick is not mandatory or is already given; the
            ' CheckedChanged handler keeps it in step afterwards.
            Me.btnAceptar.Enabled = Not value OrElse Me.chkNoVolverMostrar.Checked
        End Set
    End Property

    ''' <summary>Shows the "I understand and accept" check box, which must be ticked to accept.</summary>
    Public WriteOnly Property ShowCheckEntenderAceptar() As Boolean
        Set(ByVal value As Boolean)
            ' Passing False clears only the mandatory flag; the check box label and visibility set
            ' earlier stay.
            If value Then
                Me.CheckLabel = "TextEntenderAceptar"
            End If
            Me.CheckMandatory = value
        End Set
    End Property

    ''' <summary>A file shown as a link under the text, with LinkTextFileInformation as its text.</summary>
    Public WriteOnly Property PathFileInformacion() As String
        Set(ByVal value As String)
            Me.m_sRutaFicheroInformacion = value
        End Set
    End Property

    Public WriteOnly Property LinkTextFileInformation() As String
        Set(ByVal value As String)
            Me.m_sTextoEnlaceFicheroInformacion = value
        End Set
    End Property

    ''' <summary>
    ''' The check box drives Accept only while the tick is mandatory; otherwise Accept keeps
    ''' whatever state CheckMandatory left.
    ''' </summary>
    Private Sub chkNoVolverMostrar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNoVolverMostrar.CheckedChanged
        If Me.m_bCheckObligatorio Then
            Me.btnAceptar.Enabled = Me.chkNoVolverMostrar.Checked
        End If
    End Sub

    Private Sub FormInformacion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lIncrement As Integer

        Try
            ' The icon is shown and repainted first; its visibility is set from ShowImage further
            ' down.
            Me.PictInfo.Visible = True
            Me.PictInfo.BringToFront()
            Me.PictInfo.Refresh()

            If Me.m_lHeightFormulario > 0 Then
                Me.Height = Me.m_lHeightFormulario
            End If


            If Me.m_bMostrarCheck = True Then
                Me.chkNoVolverMostrar.Visible = True
            End If

            ' With Cancel, the two buttons sit on either side of the centre, each 2 pixels from
            ' it. On a 400-wide form with 80-wide buttons, Accept goes to X 118 and Cancel to X
            ' 202. Without Cancel, Accept is centred: 200 - 40 = 160. The Y positions are kept.
            If Me.m_bMostrarCancel = True Then
                Me.btnCancelar.Visible = True
                Me.btnAceptar.Location = New Point(Me.Width / 2 - Me.btnAceptar.Width - 2, Me.btnAceptar.Location.Y)
                Me.btnCancelar.Location = New Point(Me.Width / 2 + 2, Me.btnCancelar.Location.Y)
            Else
                Me.btnCancelar.Visible = False
                Me.btnAceptar.Location = New Point(Me.Width / 2 - Me.btnAceptar.Width / 2, Me.btnAceptar.Location.Y)

            End If


            ' The grid takes priority: when it is shown and has data, the text and any file link
            ' are not put in the browser.
            If Me.m_bMostrarGrid = True AndAlso Me.m_dtInfoGrid IsNot Nothing Then
                Me.CargarDataGrid()
            Else
                If Me.m_sRutaFicheroInformacion <> "" Then
                    ' The text goes in as raw HTML, followed by a link whose address is the file
                    ' path as an absolute URI. A relative path makes the Uri constructor throw,
                    ' which the Catch below reports. The link text is HTML-encoded and falls back
                    ' to the path only when no link text was set, not when it is empty.
                    Me.WebBrowserInfo.DocumentText = Me.m_sTexto & "<br/><a href=""" & New Uri(Me.m_sRutaFicheroInformacion).AbsoluteUri & """>" & _
                        System.Net.WebUtility.HtmlEncode(If(Me.m_sTextoEnlaceFicheroInformacion, Me.m_sRutaFicheroInformacion)) & "</a>"
                Else
                    Me.WebBrowserInfo.DocumentText = Me.m_sTexto
                End If
            End If

            Me.LabelTitulo.Text = Me.m_sTitulo

            Me.PictInfo.Visible = m_bMostrarImagen
            ' A non-empty key also loads the bitmap directly, in addition to the resource key set
            ' by IconImage.
            If Me.m_sIconImage <> "" Then
                Me.PictInfo.Image = ResourcesPool.GetBitmap(Me.m_sIconImage)
            End If

            Me.BackColor = Me.m_COLOR_FONDO
            Me.LabelTitulo.BackColor = Me.m_COLOR_FONDO
            Me.PanelCabecera.BackColor = Me.m_COLOR_CABECERA
            Me.PanelCabecera.Location = New Point(0, 0)

            ' Keeps the header strip above the other controls in the top-left corner.
            Me.PanelCabecera.BringToFront()


            ' Each line beyond two grows the title by half its height. The browser panel moves
            ' down and shrinks by the same amount, and the form grows by it. Example: a label
            ' height of 40 with 4 lines gives 40 / 2 * 2 = 40.
            If Me.m_iNumLineasTitulo > 2 Then
                lIncrement = Me.LabelTitulo.Height / 2 * (Me.m_iNumLineasTitulo - 2)
                Me.LabelTitulo.Height = Me.LabelTitulo.Height + lIncrement
                Me.WinPanelWebBrowser.Location = New Point(Me.WinPanelWebBrowser.Location.X, Me.WinPanelWebBrowser.Location.Y + lIncrement)
                Me.WinPanelWebBrowser.Height = Me.WinPanelWebBrowser.Height - lIncrement
                Me.Height = Me.Height + lIncrement
            End If


        Catch exLog As LogSavedException
            ' The error was already logged, as CargarDataGrid does before rethrowing, so only the
            ' generic message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch Exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exception.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the form's copy of the table to the grid, then hides columns and fills the image and
    ''' selection columns row by row. The table must contain an Imagen column, and a Valor_Firmar
    ''' column when a selection column is shown, or indexing by those names throws. Failures are
    ''' logged and rethrown as LogSavedException, so Load shows only the generic error.
    ''' </summary>
    Private Sub CargarDataGrid()
        Dim oColumnaCheck As DataGridViewCheckBoxColumn
        Dim Row As DataGridViewRow
        Dim sColumna As String

        Try

            Me.GridInformacion.DataSource = Me.m_dtInfoGrid

            For Each sColumna In Me.m_oColumnasNoVisiblesGrid
                Me.GridInformacion.Columns(sColumna).Visible = False
            Next

            If Not Me.m_oRecursosImagenGrid Is Nothing AndAlso Me.m_oRecursosImagenGrid.Count > 0 Then
                Me.GridInformacion.Columns("Imagen").Visible = True
                Me.GridInformacion.Columns("Imagen").Width = 30
                For Each Row In Me.GridInformacion.Rows
                    ' Each row's value in the configured column is used as an index into the image
                    ' list, whose item is the bitmap's resource key; a value of 1 picks the second
                    ' item.
                    Row.Cells("Imagen").Value = ResourcesPool.GetBitmap(CStr(m_oRecursosImagenGrid.Item(Row.Cells(m_sColumnaValoresImagenGrid).Value)))
                Next

            Else
                Me.GridInformacion.Columns("Imagen").Visible = False
            End If

            If Me.m_bMostrarCheckGridSeleccion = True Then
                Me.GridInformacion.ColumnHeadersVisible = True
                ' The check column is added after binding, so it is unbound and its ticks live
                ' only in the grid until Accept copies them to the table.
                oColumnaCheck = New DataGridViewCheckBoxColumn
                oColumnaCheck.HeaderText = m_sNombreColumnaSeleccion
                oColumnaCheck.ValueType = System.Type.GetType("System.Int32")
                oColumnaCheck.Name = Me.m_sNombreColumnaSeleccion

                Me.GridInformacion.Columns.Add(oColumnaCheck)
                Me.GridInformacion.Columns.Item(m_sNombreColumnaSeleccion).Width = 50
                For Each Row In Me.GridInformacion.Rows
                    ' Rows whose Valor_Firmar is 1 start ticked; any other value starts unticked.
                    If CInt(Row.Cells("Valor_Firmar").Value) = 1 Then
                        Row.Cells(m_sNombreColumnaSeleccion).Value = True
                    Else
                        Row.Cells(m_sNombreColumnaSeleccion).Value = False
                    End If

                Next
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch Exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the title and text given to the constructor before showing the form modally; Load
    ''' reads them, so they take effect.
    ''' </summary>
    Public Sub ShowInfo(ByVal sTitulo As String, ByVal sTexto As String)

        Try
            Me.m_sTitulo = sTitulo
            Me.m_sTexto = sTexto

            Me.ShowDialog()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch Exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exception.Message)
        End Try

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Row As DataGridViewRow

        Try
            ' Ticks are copied back only when both the grid and its selection column are shown.
            If Me.m_bMostrarGrid AndAlso Me.m_bMostrarCheckGridSeleccion Then

                For Each Row In Me.GridInformacion.Rows
                    ' An empty cell writes nothing.
                    If Row.Cells(Me.m_sNombreColumnaSeleccion).Value IsNot DBNull.Value Then
                        ' Each row writes its tick into Valor_Firmar of the form's own copy of
                        ' the table, which callers read back through GridInfo: 1 for a ticked
                        ' row, 0 for an unticked one, also one that Load had ticked. Rows are
                        ' matched by Id_Archivo, so that column must exist and each id must find a
                        ' row, or (0) throws.
                        Me.m_dtInfoGrid.Select("Id_Archivo = " & Row.Cells.Item("Id_Archivo").Value)(0).Item("Valor_Firmar") = If(CBool(Row.Cells(Me.m_sNombreColumnaSeleccion).Value), 1, 0)
                    End If
                Next
            End If

            ' Setting OK makes ShowDialog return OK, the signal that GridInfo holds the updated
            ' ticks.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch exLog As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch Exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exception.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        Try

            ' Cancel leaves the table copy untouched, since only Accept writes ticks back.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch Exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exception)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exception.Message)
        End Try
    End Sub
End Class
