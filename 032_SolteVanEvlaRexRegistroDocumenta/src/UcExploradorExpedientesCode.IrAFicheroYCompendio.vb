' Handles the expediente explorer's actions that open files and compendiums from the selected tree
' node, switch the form between its two modes, fill the visadores combo, and build the text and
' codes shown or searched for an expediente. The three click handlers take the selected node from
' TreeView when m_frm.Modo is 0 and from TreeViewDocs otherwise. They read paths and ids stored as
' node attributes, then open a local copy or download it first. ControlesSegunModo sets Modo, so
' it decides which tree each later click reads. Every method logs unexpected exceptions remotely
' and rethrows them as LogSavedException, passing already-logged ones through unchanged.
Imports System.Windows.Forms

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Configuration
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.DataManager.Constantes.TiposDeDato
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class UcExploradorExpedientesCode

    ''' <summary>
    ''' Loads the three display flags that DameTextoAcompañaCodigoExpediente(DataRow) reads, so the
    ''' flag values at that moment decide which parts it appends. Only the exact attribute value "1"
    ''' turns a flag on; any other value, including an empty one, leaves it False.
    ''' </summary>
    Private Sub DameConfiguracionTextoAcompañaCodigoExpediente()
        Try
            m_bMostrarPromotor = IIf((ComponentesDeServidor.Utilidades.DameValorDeAtributo("ExploradorMostrarPromotor") = "1"), True, False)
            m_bMostrarTitulo = IIf((ComponentesDeServidor.Utilidades.DameValorDeAtributo("ExploradorMostrarTitulo") = "1"), True, False)
            m_bMostrarMunicipio = IIf((ComponentesDeServidor.Utilidades.DameValorDeAtributo("ExploradorMostrarMunicipio") = "1"), True, False)
        Catch ex As LogSavedException
            ' A LogSavedException has already been written to the remote log, so it is passed up
            ' as is to avoid logging it twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once here and replaced by a LogSavedException, so callers
            ' only ever see the already-logged type.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Prepares the first row of the "Expediente" table so that the DataRow overload can read
    ''' "municipio" and "nombre", then delegates to it. A Nothing DataSet returns an empty string. A
    ''' DataSet without an "Expediente" table, or with no rows in it, fails and is rethrown as
    ''' LogSavedException.
    ''' </summary>
    Private Function DameTextoAcompañaCodigoExpediente(ByVal dSetExpediente As DataSet) As String
        Dim sTexto As String = ""

        Try
            If (Not dSetExpediente Is Nothing) Then

                ' The missing column is added to the caller's own DataSet, so the change stays
                ' after this call. A second call finds the column and skips the copy.
                If Not dSetExpediente.Tables("Expediente").Columns.Contains("municipio") Then
                    dSetExpediente.Tables("Expediente").Columns.Add("municipio")
                    ' The municipio is taken only from the first address row. If "direcciones" is
                    ' absent or empty, the new column stays empty for that row.
                    If Not dSetExpediente.Tables("direcciones") Is Nothing AndAlso dSetExpediente.Tables("direcciones").Rows.Count > 0 Then
                        dSetExpediente.Tables("Expediente").Rows(0).Item("municipio") = dSetExpediente.Tables("direcciones").Rows(0).Item("municipio")
                    End If
                End If

                If Not dSetExpediente.Tables("Expediente").Columns.Contains("nombre") Then
                    dSetExpediente.Tables("Expediente").Columns.Add("nombre")
                    ' The promotor name comes from the first "encargantes" row, with the same
                    ' absent-or-empty handling as the municipio.
                    If Not dSetExpediente.Tables("encargantes") Is Nothing AndAlso dSetExpediente.Tables("encargantes").Rows.Count > 0 Then
                        dSetExpediente.Tables("Expediente").Rows(0).Item("nombre") = dSetExpediente.Tables("encargantes").Rows(0).Item("nombre")
                    End If
                End If

                ' Only the first expediente row is used; any further rows are ignored.
                Dim drowDatosExp As DataRow = dSetExpediente.Tables("Expediente").Rows(0)
                sTexto = DameTextoAcompañaCodigoExpediente(drowDatosExp)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        Return sTexto

    End Function

    ''' <summary>
    ''' Concatenates the enabled parts, each preceded by " | ", in a fixed order: titulo, municipio,
    ''' then nombre. Because every part starts with a separator, the result can be appended straight
    ''' after the expediente code. For example, with titulo and promotor on and municipio off,
    ''' titulo "Obra A" and nombre "X" give " | Obra A | X". With all flags off, or a Nothing row,
    ''' the result is "". An enabled flag whose column is missing from the row fails and is rethrown
    ''' as LogSavedException.
    ''' </summary>
    Private Function DameTextoAcompañaCodigoExpediente(ByVal drowExpediente As DataRow) As String
        Dim sTexto As String = ""

        Try
            If (Not drowExpediente Is Nothing) Then

                If m_bMostrarTitulo Then
                    sTexto = " | " & drowExpediente("titulo")
                End If
                If m_bMostrarMunicipio Then
                    sTexto = sTexto & " | " & drowExpediente("municipio")
                End If

                If m_bMostrarPromotor Then
                    sTexto = sTexto & " | " & drowExpediente("nombre")
                End If

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        Return sTexto

    End Function

    Private Sub TreeWiewIrAFichero_Click()
        ' The value read here is replaced below by the node from whichever tree matches the
        ' current mode.
        Dim oNodoTmp As TreeNode = CType(m_frm.TreeView, TreeView).SelectedNode
        Dim objValElegido As Object
        Dim sRutaCliente As String
        Dim sRutaServidor As String
        Dim iArchivoElegido As Integer
        Dim sRutaDirectorioBase As String
        Dim oNodoFicheroPadre As TreeNode
        Dim oEstDoc As EstructuraDocumental

        Try

            m_frm.Cursor = Cursors.WaitCursor

            If (m_frm.Modo = 0) Then
                oNodoTmp = CType(m_frm.TreeView, TreeView).SelectedNode
            Else
                oNodoTmp = CType(m_frm.TreeViewDocs, TreeView).SelectedNode
            End If

            ' When TORNERA is off, the file is served from the document structure on the server
            ' and cached under a local download folder. When it is on, the file is opened in place
            ' from a configured base directory.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                oEstDoc = New EstructuraDocumental()
                sRutaDirectorioBase = oEstDoc.DameRutaBaseEstructuraDocumental & "\"
                ' A node without an archivo id gets -1 here.
                objValElegido = ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdArchivo)
                If Not objValElegido Is Nothing Then
                    iArchivoElegido = CInt(objValElegido)
                Else
                    iArchivoElegido = -1
                End If

                If m_frm.Modo = 0 Then
                    ' The node that receives the RutaCliente attribute is found by matching
                    ' ArchivoIdCliente, searching from the first root of the tree being shown. It
                    ' can therefore differ from the selected node.
                    oNodoFicheroPadre = BuscarNodoPorAtributo(CType(m_frm.TreeView, TreeView).Nodes(0),
                                       UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente))
                Else
                    oNodoFicheroPadre = BuscarNodoPorAtributo(CType(m_frm.TreeViewDocs, TreeView).Nodes(0),
                                       UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente))
                End If


                ' sRutaServidor is a path relative to both the server base and the local download
                ' folder, so the same relative tree is mirrored on both sides.
                sRutaServidor = CStr(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor))

                Dim sRutaBase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CarpetaDocumentosDescargados")
                sRutaCliente = sRutaBase & "\" & sRutaServidor

                ' The local copy is reused only when it exists and its size equals that of the
                ' server file. A copy with the same name but a different size is downloaded again
                ' over it.
                If System.IO.File.Exists(sRutaCliente) AndAlso
                IOUtils.GetSize(sRutaCliente) = oEstDoc.GetSizeFile(oEstDoc.DameRutaBaseEstructuraDocumental & "\" & sRutaServidor) Then
                    ' The cursor is reset before opening the file so it is not left waiting while
                    ' the external program starts.
                    m_frm.Cursor = Cursors.Default
                    IOUtils.StartFile(sRutaCliente)
                Else
                    ' sRutaCliente always contains at least the backslash added after sRutaBase,
                    ' so LastIndexOf finds one. CreateDirectory builds every missing folder level
                    ' of the relative path.
                    System.IO.Directory.CreateDirectory(sRutaCliente.Substring(0, sRutaCliente.LastIndexOf("\")))
                    Dim clienteFicherosSeguro As New ClienteFicherosSeguro()
                    If (clienteFicherosSeguro.UnSecureReceiveZipFile(sRutaCliente, sRutaDirectorioBase & sRutaServidor)) Then
                        ' Only a successful download records the local path, and it is stored on
                        ' the parent node found above.
                        Call AsignarAtributoANodo(oNodoFicheroPadre, "RutaCliente", UcExploradorExpedientes.TipoAtributos.ArchivoRutaCliente, False, GetType(String), sRutaCliente)
                        m_frm.Cursor = Cursors.Default
                        IOUtils.StartFile(sRutaCliente)
                    Else
                        m_frm.Cursor = Cursors.Default
                        ' On a failed download nothing is opened and no attribute is changed.
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorDescargaFichero"))
                        m_frm.Refresh()
                    End If
                End If
            Else 'antiguo TORTAFEN
                Dim sRutaMaster As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
                ' In this branch a missing archivo id becomes 0, and 0 is what selects the locally
                ' stored file below.
                objValElegido = ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdArchivo)
                If Not objValElegido Is Nothing Then
                    iArchivoElegido = CInt(objValElegido)
                Else
                    iArchivoElegido = 0
                End If
                If m_frm.Modo = 0 Then
                    oNodoFicheroPadre = BuscarNodoPorAtributo(CType(m_frm.TreeView, TreeView).Nodes(0),
                                       UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente))
                Else
                    oNodoFicheroPadre = BuscarNodoPorAtributo(CType(m_frm.TreeViewDocs, TreeView).Nodes(0),
                                       UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoIdCliente))
                End If
                sRutaCliente = CStr(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoRutaCliente))

                ' Id 0 opens the path kept in the node's ArchivoRutaCliente attribute. Any other
                ' id opens the server file directly from the remote base directory, without
                ' copying it locally.
                If iArchivoElegido = 0 Then
                    If System.IO.File.Exists(sRutaCliente) Then
                        IOUtils.StartFile(sRutaCliente)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                        m_frm.Refresh()
                    End If
                Else
                    sRutaServidor = CStr(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor))
                    sRutaServidor = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO) & "\" & sRutaServidor
                    If System.IO.File.Exists(sRutaServidor) Then
                        IOUtils.StartFile(sRutaServidor)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                        m_frm.Refresh()
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.Cursor = Cursors.Default
            ' Cursor and helper are reset on every exit path, including errors.
            oEstDoc = Nothing
        End Try
    End Sub

    'Ir(desde mostrador del explorador) al compendio del expediente/documento
    'info del fichero que se visualiza
    Friend Sub TreeViewIraCompendio_Click()

        Dim oNodoTmp As TreeNode
        Dim sRutaArchivoCompendio As String
        Dim sRutaCliente As String
        Dim iDocumento As Integer
        Dim iExpediente As Integer

        Try

            m_frm.Cursor = Cursors.WaitCursor

            If (m_frm.Modo = 0) Then
                oNodoTmp = CType(m_frm.TreeView, TreeView).SelectedNode
            Else
                oNodoTmp = CType(m_frm.TreeViewDocs, TreeView).SelectedNode
            End If

            ' The compendium is expected to be already cached locally. No download is attempted
            ' here.
            sRutaArchivoCompendio = DameRutaCompendio(oNodoTmp)

            If System.IO.File.Exists(sRutaArchivoCompendio) Then

                ' Ids are read only when the compendium file exists, so the access log is written
                ' only for compendiums that are actually opened.
                iExpediente = CInt(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.IdExpediente))
                iDocumento = CInt(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.IdDocumento))

                Dim sLog As String
                ' Builds one log entry: the expediente code, a comma, and the document id,
                ' followed by tab-separated expediente id, document id, current time and connected
                ' user. For example, code "E1", document 15 and expediente 42 give "E1, 15", tab,
                ' "42", tab, "15", tab, time, tab, user.
                sLog = ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) & ", " & iDocumento.ToString() & Chr(9) &
                            iExpediente.ToString() & Chr(9) & iDocumento.ToString() & Chr(9) & Now & Chr(9) & EstadoDeUsuario.UsuarioConectado

                Dim eStructDocumental As New EstructuraDocumental()

                ' The access is recorded before the file is opened, so an entry exists even if
                ' opening then fails.
                eStructDocumental.SaveLogControlVisado(sLog)


                IOUtils.StartFile(sRutaArchivoCompendio)
            Else
                ' A missing compendium only shows an informational message. It is not treated as
                ' an error.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCompendioNoCacheado"))
                m_frm.Refresh()
            End If

            m_frm.Cursor = Cursors.Default


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same cache-or-download steps as TreeWiewIrAFichero_Click, but for documentation
    ''' files. Paths come from the "DocumentacionDocumentos" entity setting and the
    ''' "DocumentacionDescargadaDocumentos" local folder. There is no TORNERA branch.
    ''' </summary>
    Private Sub TreeWiewIrAFicheroDocumentacion_Click()

        Dim oNodoTmp As TreeNode = CType(m_frm.TreeView, TreeView).SelectedNode
        Dim sRutaCliente As String
        Dim sRutaServidor As String
        Dim sRutaDirectorioBase As String
        Dim eComp As Entidad

        Try
            m_frm.Cursor = Cursors.WaitCursor

            If (m_frm.Modo = 0) Then
                oNodoTmp = CType(m_frm.TreeView, TreeView).SelectedNode
            Else
                oNodoTmp = CType(m_frm.TreeViewDocs, TreeView).SelectedNode
            End If

            Dim oEstDoc As New EstructuraDocumental()
            eComp = New Entidad
            sRutaDirectorioBase = eComp.GetPathConfig("DocumentacionDocumentos") & "\"
            sRutaServidor = CStr(ObtenerValorAtributoEnNodo(oNodoTmp, UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor))
            Dim sRutaBase = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDescargadaDocumentos")
            sRutaCliente = sRutaBase & "\" & sRutaServidor

            ' Reuses the local copy only if its size matches the server file. Otherwise it is
            ' downloaded again.
            If (System.IO.File.Exists(sRutaCliente) AndAlso
            (IOUtils.GetSize(sRutaCliente) = oEstDoc.GetSizeFile(sRutaDirectorioBase & sRutaServidor))) Then

                m_frm.Cursor = Cursors.Default
                IOUtils.StartFile(sRutaCliente)
            Else
                System.IO.Directory.CreateDirectory(sRutaCliente.Substring(0, sRutaCliente.LastIndexOf("\")))
                Dim clienteFicherosSeguro As New ClienteFicherosSeguro()
                If (clienteFicherosSeguro.UnSecureReceiveZipFile(sRutaCliente, sRutaDirectorioBase & sRutaServidor)) Then
                    ' Unlike TreeWiewIrAFichero_Click, the local path is stored on the selected
                    ' node itself rather than on a node found by ArchivoIdCliente.
                    Call AsignarAtributoANodo(oNodoTmp, "RutaCliente", UcExploradorExpedientes.TipoAtributos.ArchivoRutaCliente, False, GetType(String), sRutaCliente)
                    m_frm.Cursor = Cursors.Default
                    IOUtils.StartFile(sRutaCliente)
                Else
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorDescargaFichero"))
                    m_frm.Refresh()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.Cursor = Cursors.Default
            eComp = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Always works on the main TreeView, whatever the current mode. The node is selected first, so
    ''' SelectedNode below refers to it.
    ''' </summary>
    Private Sub FocoEnExpediente(ByVal oNodoTmp As TreeNode, ByVal bDescargaDoc As Boolean)
        Try
            CType(m_frm.TreeView, TreeView).SelectedNode = oNodoTmp
            If (bDescargaDoc) Then
                Call DescargaDocSiNecesario(oNodoTmp)
            End If

            ' Gives the tree focus and expands the node that was just selected. A Nothing node
            ' makes Expand fail, and the error is rethrown as LogSavedException.
            CType(m_frm.TreeView, TreeView).Focus()
            CType(m_frm.TreeView, TreeView).SelectedNode.Expand()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Each click inverts m_bVerTodosCampos and then calls Refrescar, so two clicks return to the
    ''' starting state.
    ''' </summary>
    Friend Sub ButtonVerCamposExp_Click()
        Try

            'Cada vez que se pulsa el botón se cargan los campos opuestos de los visibles
            m_bVerTodosCampos = Not m_bVerTodosCampos

            m_frm.Cursor = Cursors.WaitCursor

            Refrescar()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Mode 0 shows the expediente TreeView with the code search box. Mode 1 shows TreeViewDocs
    ''' with the date picker and, only when TORNERA is off, the visadores combo. Any other value
    ''' changes nothing. The chosen value is stored in m_frm.Modo, which the click handlers read to
    ''' decide which tree to use.
    ''' </summary>
    Friend Function ControlesSegunModo(ByVal iModo As Byte)
        Try

            If (iModo = 0) Then
                CType(m_frm.LabelTitulo, TextBox).Text = ResourcesPool.GetString("TextExploradorExpedientes")
                m_frm.WinTextBoxCodExp.Visible = True
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    m_frm.WinDateTimePickerFechaEntradaI.Visible = False
                    CType(m_frm.WinPictureNuevoDoc, Control).Visible = True
                Else
                    CType(m_frm.WinPictureNuevoDoc, Control).Visible = False
                    ' With TORNERA on, mode 0 also shows the date picker, and the code box is
                    ' moved to start 2 pixels to the right of its right edge so the two controls
                    ' sit side by side.
                    CType(m_frm.WinTextBoxCodExp, Control).Left = CType(m_frm.WinDateTimePickerFechaEntradaI, Control).Left + CType(m_frm.WinDateTimePickerFechaEntradaI, Control).Width + 2
                    m_frm.WinDateTimePickerFechaEntradaI.Visible = True
                End If
                m_frm.cboVisadores.Visible = False
                CType(m_frm.WinPictureNuevoExp, Control).Visible = False
                CType(m_frm.WinPictureLimpiar, Control).Visible = True
                m_frm.TreeView.Visible = True
                m_frm.TreeViewDocs.Visible = False
                m_frm.Modo = 0
                CType(m_frm.buttonVerCampos, Control).Visible = False
                ' Focus goes to the code box when nothing is selected, so the user can type a code
                ' straight away. Otherwise it goes to the tree.
                If CType(m_frm.TreeView, TreeView).SelectedNode Is Nothing Then
                    CType(m_frm.WinTextBoxCodExp, Control).Focus()
                Else
                    CType(m_frm.TreeView, Control).Focus()
                End If


            ElseIf (iModo = 1) Then

                ' The title depends on TORNERA: visado management when it is off, latest documents
                ' when it is on.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    CType(m_frm.LabelTitulo, TextBox).Text = ResourcesPool.GetString("TextExploradorGestionVisado")
                Else
                    CType(m_frm.LabelTitulo, TextBox).Text = ResourcesPool.GetString("TextUltimosDocumentos")
                End If

                CType(m_frm.buttonVerCampos, Control).Visible = True

                m_frm.WinTextBoxCodExp.Visible = False
                m_frm.WinDateTimePickerFechaEntradaI.Visible = True
                CType(m_frm.WinPictureNuevoDoc, Control).Visible = False
                CType(m_frm.WinPictureNuevoExp, Control).Visible = True
                CType(m_frm.WinPictureLimpiar, Control).Visible = True
                m_frm.TreeView.Visible = False
                m_frm.TreeViewDocs.Visible = True

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    m_frm.cboVisadores.Visible = True
                Else
                    m_frm.cboVisadores.Visible = False
                End If

                ' TreeViewDocs gets focus only if a node is already selected. Otherwise focus is
                ' left where it was.
                If CType(m_frm.TreeViewDocs, TreeView).SelectedNode IsNot Nothing Then
                    CType(m_frm.TreeViewDocs, Control).Focus()
                End If
                m_frm.Modo = 1
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Builds the expected local compendium path only from the "DirectoryCache" setting and three
    ''' node attributes: DirectoryCache\code\document id\entrega\entrega.pdf. For example, code
    ''' "E1", document 15 and entrega "3" give DirectoryCache\E1\15\3\3.pdf. The file is not checked
    ''' here; the caller tests whether it exists.
    ''' </summary>
    Private Function DameRutaCompendio(ByVal tNode As TreeNode) As String
        Dim oNodoTmp As TreeNode
        Dim oEstrucDoc As EstructuraDocumental
        Try
            oEstrucDoc = New EstructuraDocumental
            Dim iDocumento As Integer
            Dim sCodigoExpediente As String
            Dim OExpe As New Expediente
            Dim sEntrega As String
            Dim sRutaCliente As String
            Dim sRutaDirectorioBase As String = oEstrucDoc.DameRutaBaseCacheadoEstructuras

            sCodigoExpediente = CStr(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo))

            sEntrega = CStr(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Entrega))
            iDocumento = CInt(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento))
            sRutaCliente = System.Configuration.ConfigurationSettings.AppSettings.Get("DirectoryCache") & "\" & sCodigoExpediente & "\" & iDocumento.ToString() & "\" & sEntrega & "\" & sEntrega & ".pdf"

            Return sRutaCliente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            oEstrucDoc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Binds the visadores combo to the first table of m_dSetVisadores, showing "id_nombre_usuario"
    ''' and using "id_entidad" as the value.
    ''' </summary>
    Private Function CargaComboVisadores()

        Try

            ' DataSource is assigned before DisplayMember and ValueMember, and SelectedValue last,
            ' so the current user's entity id is matched against values that are already bound.
            m_frm.cboVisadores.DataSource = m_dSetVisadores.Tables(0)
            m_frm.cboVisadores.DisplayMember = m_dSetVisadores.Tables(0).Columns("id_nombre_usuario").ColumnName
            m_frm.cboVisadores.ValueMember = m_dSetVisadores.Tables(0).Columns("id_entidad").ColumnName
            m_frm.cboVisadores.SelectedValue = EstadoDeUsuario.IdEntidadUsuario

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    'L''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''L
    'L                                                                                                                 L
    'L  Descripción: esta función construye la condición where para que un expediente completo tenga maximo 7 digitos  L
    'L                                                                                                                 L
    'L  Entradas: String:Expediente a buscar                                                                           L
    'L                                                                                                                 L
    'L    Salidas:                                                                                                     L
    'L                                                                                                                 L
    'L    String:Expediente con la condicion where generada                                                            L
    'L                                                                                                                 L
    'L''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''L


    Private Function ConstruyeWhereCodigoExpediente(ByVal sValorABuscar As String) As String
        ' Turns the typed value into a code. Empty or non-numeric input is returned unchanged.
        ' Numeric input of up to 5 characters is padded with zeros to 5 digits and prefixed with
        ' the last two digits of the current year: "123" becomes year digits followed by "00123".
        ' Longer numeric input is only reparsed, so "0123456" becomes "123456".
        Dim sAnyoActual As String
        Dim sCodExp As String

        Try

            sCodExp = sValorABuscar

            'Comprobamos si tenemos algo que buscar
            If sValorABuscar <> "" Then
                'Comprobamos si estamos buscando por el expediente o por el numero de presupuesto
                If IsNumeric(sValorABuscar) Then
                    Dim iNumero As Integer
                    ' Parsing drops leading zeros: "007" becomes 7, which is then padded back to
                    ' "00007". A value that IsNumeric accepts but Integer.Parse rejects, such as
                    ' "1.5", ends in the generic catch and is rethrown as LogSavedException.
                    iNumero = Integer.Parse(sValorABuscar)
                    'Insertamos los ceros que faltan para completar el codigo de expediente a 7
                    If sValorABuscar.Length <= 5 Then
                        ' Formatting the year with four digits and taking from position 2 leaves
                        ' its last two digits.
                        sAnyoActual = Now.Year.ToString("0000").Substring(2)
                        sCodExp = iNumero.ToString()
                        Do While sCodExp.Length < 5
                            sCodExp = "0" & sCodExp
                        Loop

                        sCodExp = sAnyoActual & sCodExp
                    Else

                        ' For six or more characters the padding loop never runs, because a parsed
                        ' value of at least 5 digits is never shorter than 5. For example,
                        ' "000012" parses to 12 and is padded to "00012", with no year prefix.
                        sCodExp = iNumero.ToString()
                        Do While sCodExp.Length < 5
                            sCodExp = "0" & sCodExp
                        Loop

                    End If

                Else
                    sCodExp = sValorABuscar
                End If
            End If

            Return sCodExp

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

End Class
