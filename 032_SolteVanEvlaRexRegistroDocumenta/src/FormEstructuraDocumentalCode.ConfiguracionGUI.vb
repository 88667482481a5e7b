' Fills the detail pane of a document-structure form whenever a tree node is selected.
' DesplegarInfoEstadoDeDocumentoODirectorioOFichero reads attributes from the selected node to
' choose the header image and caption and to show or hide the link labels for its node type, then
' hands over to RellenarPanelInfoEstado. The layout helpers stack the status panel, the actions
' group box and then the list view or files group from a fixed top offset, and they size the
' lowest control against the tree's height. Two lookup helpers query a cached table keyed by
' document title type and branch. Each method rethrows LogSavedException unchanged, and it logs
' any other exception remotely before replacing it with LogSavedException, so callers only ever
' receive errors that have already been logged.
Imports System.Data.SqlClient
Imports Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Generic.Resources

Imports System.Data
Imports System.Web
Imports Syncfusion.Windows.Forms.Tools
Imports System.Text
Imports System.Runtime.InteropServices
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms


Partial Public Class FormEstructuraDocumentalCode




#Region "Atributos"
    '--------------------------------------------------------
#End Region 'Atributos

#Region "Rutinas de configuracion GUI"

    ''' <summary>
    ''' Rebuilds the header and info labels for the current selection. A temporary-phase directory
    ''' is swapped for its parent in Node, but the Select below still switches on the selected
    ''' node's own type, so Node is read only by the Carpeta and Case Else branches.
    ''' </summary>
    Friend Sub DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
        Dim sValor As String
        Try
            If CBool(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso (Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDescargado) And Me.m_bFormLoad)) Then
            End If
            ' Layout is suspended here and resumed in Finally, so many visibility and position
            ' changes cause one relayout, and layout is resumed even when an exception escapes.
            m_frm.SuspendLayout()
            Dim Node As TreeNode = m_frm.treeEstructura.SelectedNode

            If CBool(ObtenerValorAtributoEnNodo(Node, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal) Then
                Node = Node.Parent
            End If
            m_frm.labelElementoExplicativo.Left = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
            ' DameImageDeNode supplies the default header image. An empty result leaves the
            ' previous image in place, and the Documento branch may replace it later.
            sValor = DameImageDeNode()
            If sValor <> "" Then
                m_frm.pictureElemento.ResourceKeyForImage = sValor
                m_frm.pictureElemento.ChangeLanguage(ResourcesPool.Manager)
            End If
            sValor = ""
            Select Case CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo))

                Case TipoNodo.Expediente
                    ' The caption is written only when an expedient id is set and its dataset is
                    ' loaded. Otherwise the previous caption stays. Row 0 of the expedient table
                    ' is read without a count check.
                    If m_frm.m_iIdExpediente <> 0 And Not Me.m_dSetExpediente Is Nothing Then
                        m_frm.labelElementoExplicativo.Text = Me.m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("expediente_codigo") + " - " + m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("titulo")
                    End If
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.WinLinkLabeInfo.Visible = False
                    ' A non-empty TipologiaTrabajo shows a type label followed by a gray bold link
                    ' that holds the tipology text. The base text is Portuguese, and it is
                    ' replaced when the active language is Spanish.
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)) <> "" Then
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Text = "Encomenda"
                        If ResourcesPool.ActualLanguage = LanguagesClass.Languages.Spanish Then m_frm.WinLinkLabelTipoEncomenda.Text = "Encargo"
                        ' More than one row in the documents table with id_tipo_documento_titulo
                        ' 219 gives the suffix " actual: ", and zero or one row gives " de:". For
                        ' example, two rows in Spanish produce "Encargo actual: ".
                        If Not m_dSetExpediente Is Nothing AndAlso m_dSetExpediente.Tables("documentos").Select("id_tipo_documento_titulo=" & (219).ToString).GetLength(0) > 1 Then
                            m_frm.WinLinkLabelTipoEncomenda.Text += " actual: "
                        Else
                            m_frm.WinLinkLabelTipoEncomenda.Text += " de:"

                        End If

                        m_frm.WinLinkLabelTipoEncomenda.Visible = True
                        m_frm.WinLinkLabelTipoEncomenda.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                        m_frm.WinLinkLabelTipoEncomenda.Font = Me.m_FontBold
                        ' Places the info link 4 pixels past the right edge of the type label. For
                        ' example, Left 10 and Width 80 give Left 94, so a change to the label
                        ' text or font moves the link.
                        m_frm.WinLinkLabeInfo.Left = m_frm.WinLinkLabelTipoEncomenda.Left + m_frm.WinLinkLabelTipoEncomenda.Width + 4
                        m_frm.WinLinkLabeInfo.LinkColor = Color.Gray
                        m_frm.WinLinkLabeInfo.Font = Me.m_FontBold
                        m_frm.WinLinkLabeInfo.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)
                    Else
                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    End If
                    m_frm.WinLinkLabeInfo.Refresh()
                    Me.RellenarPanelInfoEstado(TipoNodo.Expediente)
                Case TipoNodo.Documento
                    ' Looks up an image for the document from its title type and branch. An empty
                    ' result (no branch, no row, null column or failed query) keeps the default
                    ' image chosen above.
                    sValor = DameRecursoImagenSegunTipoWizardGrupoTematicoDeDocumento(CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)), Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoRama)))
                    If sValor <> "" Then
                        m_frm.pictureElemento.ResourceKeyForImage = sValor
                        m_frm.pictureElemento.ChangeLanguage(ResourcesPool.Manager)
                        m_frm.pictureElemento.Refresh()
                    End If

                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)) <> "" Then
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Text = "Encomenda de:"
                        If ResourcesPool.ActualLanguage = LanguagesClass.Languages.Spanish Then m_frm.WinLinkLabelTipoEncomenda.Text = "Encargo de:"
                        m_frm.WinLinkLabelTipoEncomenda.Visible = True
                        m_frm.WinLinkLabelTipoEncomenda.Font = Me.m_FontBold
                        m_frm.WinLinkLabelTipoEncomenda.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                        m_frm.WinLinkLabeInfo.Left = m_frm.WinLinkLabelTipoEncomenda.Left + m_frm.WinLinkLabelTipoEncomenda.Width + 4
                        m_frm.WinLinkLabeInfo.LinkColor = Color.Gray
                        m_frm.WinLinkLabeInfo.Font = Me.m_FontBold
                        m_frm.WinLinkLabeInfo.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)
                    Else
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                    End If
                    m_frm.WinLinkLabeInfo.Refresh()
                    Me.RellenarPanelInfoEstado(TipoNodo.Documento)
                ' A folder's caption joins the parent node's title with its own formatted title,
                ' so Node must have a parent. The status panel and every link label are hidden for
                ' folders.
                Case TipoNodo.Carpeta
                    m_frm.labelElementoExplicativo.Text = ObtenerValorAtributoEnNodo(Node.Parent, TipoAtributos.EstructuraTitulo) & " " & Me.FormatearTextoEntregaHistorico(ObtenerValorAtributoEnNodo(Node, TipoAtributos.EstructuraTitulo))
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.PanelInfoEstado.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.LabelContenido.Visible = False
                    m_frm.WinLinkLabelTipoEncomenda.Visible = False
                Case TipoNodo.Directorio
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    ' A non-empty Tooltip attribute turns the info link into an underlined
                    ' "contents" link, placed 3 pixels right of LabelContenido. LabelContenido
                    ' itself is hidden in both branches.
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Tooltip)) <> "" Then
                        m_frm.WinLinkLabeInfo.Font = Me.m_FontBold
                        m_frm.WinLinkLabeInfo.LinkBehavior = LinkBehavior.AlwaysUnderline
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabeInfo.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                        m_frm.WinLinkLabeInfo.Left = Me.m_frm.LabelContenido.Left + 3
                        m_frm.WinLinkLabeInfo.Text = ResourcesPool.GetString("Textcontenido")
                    Else
                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                    End If
                    m_frm.WinLinkLabeInfo.Refresh()


                    ' The status panel is filled only for directories that carry a documentary
                    ' group id. Otherwise it is hidden.
                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing Then
                        Me.RellenarPanelInfoEstado(TipoNodo.Directorio)
                    Else
                        m_frm.PanelInfoEstado.Visible = False
                    End If
                    ' Picture visibility is decided only when tracing is off. A documentation id
                    ' of -1 hides the picture. With tracing on, the picture keeps whatever
                    ' visibility it already had.
                    If Not Me.m_bActivarTraza Then
                        If CBool(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion) = -1) Then
                            m_frm.pictureElemento.Visible = False
                        Else
                            m_frm.pictureElemento.Visible = True
                        End If
                    End If
                    m_frm.PanelInfoEstado.Refresh()
                Case TipoNodo.Fichero
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    ' Files use the same rule as directories: the status panel is filled only when
                    ' a documentary group id is present.
                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing Then
                        Me.RellenarPanelInfoEstado(TipoNodo.Fichero)
                    Else
                        m_frm.PanelInfoEstado.Visible = False
                        m_frm.PanelInfoEstado.Refresh()
                    End If
                ' Case Else covers every other node type, including a temporary-phase directory.
                ' Its caption comes from Node, which is the parent in that case, and it shows the
                ' list view while hiding the status panel and all labels.
                Case Else
                    m_frm.labelElementoExplicativo.Text = ObtenerValorAtributoEnNodo(Node, TipoAtributos.EstructuraTitulo)
                    m_frm.listViewDetalles.Visible = True
                    m_frm.PanelInfoEstado.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.LabelContenido.Visible = False
                    m_frm.WinLinkLabelTipoEncomenda.Visible = False
            End Select
            ' After any branch the caption is forced back to black and visible, whatever the
            ' branch set before.
            m_frm.labelElementoExplicativo.ForeColor = Color.Black
            m_frm.labelElementoExplicativo.Visible = True

            ' This override runs last, so under the TORNERA constant without modal work windows
            ' the bold, linked look set in the Expediente and Documento branches becomes normal
            ' and never underlined.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                m_frm.WinLinkLabelTipoEncomenda.Font = Me.m_FontNormal
                m_frm.WinLinkLabelTipoEncomenda.LinkBehavior = LinkBehavior.NeverUnderline
            End If

        Catch ex As LogSavedException
            ' The exception is already logged, so it passes up unchanged to avoid a second log
            ' entry.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged remotely once and then wrapped as LogSavedException, so
            ' outer handlers take the branch above.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Shows at most one arrow: the down arrow while the info is collapsed, and the up arrow while
    ''' it is expanded. Neither arrow appears when bSinAcciones is true.
    ''' </summary>
    Private Sub OcultarMostrarImagenUpDownAcciones(ByVal bDesplegarInfo As Boolean, _
                                                       ByVal bSinAcciones As Boolean)
        Try


            If Not bDesplegarInfo Then
                ' "1 And Not bSinAcciones" works bitwise. With False, Not gives -1 and 1 And -1 =
                ' 1, which is True. With True, Not gives 0 and 1 And 0 = 0, which is False. The
                ' expression therefore equals Not bSinAcciones.
                m_frm.picturedownTooltip.Visible = 1 And Not bSinAcciones
                m_frm.pictureUpToolTip.Visible = False
            Else
                m_frm.picturedownTooltip.Visible = False
                m_frm.pictureUpToolTip.Visible = 1 And Not bSinAcciones
            End If
            m_frm.pictureUpToolTip.Refresh()
            m_frm.picturedownTooltip.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Moves the actions group box only while it is visible: to 34 when the status panel is hidden,
    ''' otherwise to just below the panel. For example, a panel height of 60 gives Top 96.
    ''' </summary>
    Private Sub EstablecerTopGroupBoxAcciones()
        Try
            If m_frm.WinGroupBoxInfoAcciones.Visible Then
                If Not m_frm.PanelInfoEstado.Visible Then

                    m_frm.WinGroupBoxInfoAcciones.Top = 34
                Else
                    m_frm.WinGroupBoxInfoAcciones.Top = 36 + m_frm.PanelInfoEstado.Height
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
    ''' Stacks the list view below whichever of the status panel and the actions group are visible,
    ''' then stretches it to the tree's bottom edge. With a panel of 60, a group of 80 and a tree of
    ''' 500, Top is 36+66+84=186 and Height is 500-186+1=315.
    ''' </summary>
    Private Sub EstablecerTopHeightListViewArchivos()

        Dim iTop As Integer
        Dim iHeight As Integer
        Try
            iTop = 36

            If m_frm.PanelInfoEstado.Visible Then
                iTop = iTop + m_frm.PanelInfoEstado.Height + 4 + 2
            End If

            If m_frm.WinGroupBoxInfoAcciones.Visible Then
                iTop = iTop + m_frm.WinGroupBoxInfoAcciones.Height + 4
            End If
            ' Properties are assigned only when they differ, which avoids redundant relayouts and
            ' resize events.
            If Not (iTop = m_frm.listViewDetalles.Top) Then
                m_frm.listViewDetalles.Top = iTop
            End If

            iHeight = m_frm.treeEstructura.Height - iTop + 1

            If Not (m_frm.listViewDetalles.Height = iHeight) Then
                m_frm.listViewDetalles.Height = iHeight
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same stacking for the files group box, except that the actions group adds no 4-pixel gap and
    ''' the height margin is 2. With a panel of 60, a group of 80 and a tree of 500, Top is 182 and
    ''' Height is 320.
    ''' </summary>
    Private Sub EstablecerTopHeightInfoDetallesArchivos()


        Dim iTop As Integer
        Dim iHeight As Integer
        Try
            iTop = 36
            If m_frm.PanelInfoEstado.Visible Then
                iTop = iTop + m_frm.PanelInfoEstado.Height + 4 + 2
            End If

            If m_frm.WinGroupBoxInfoAcciones.Visible Then
                iTop = iTop + m_frm.WinGroupBoxInfoAcciones.Height
            End If
            If Not (iTop = m_frm.groupArchivos.Top) Then m_frm.groupArchivos.Top = iTop
            iHeight = m_frm.treeEstructura.Height - iTop + 2
            If Not (m_frm.groupArchivos.Height = iHeight) Then m_frm.groupArchivos.Height = iHeight
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Hides the actions group box and moves the list view up to the minimum top, plus the panel
    ''' height and 8 when the panel is visible. With a minimum T and a panel of 60, the computed
    ''' value is T+68, the list view is placed at T+72, and its height is the tree height minus
    ''' (T+71).
    ''' </summary>
    Private Sub OcultarControlesAcciones()
        Dim iTopListViewDetalles As Integer
        Dim iHeight As Integer
        Try
            iTopListViewDetalles = TOP_MINIMO_LISTVIEWDETALLES
            If m_frm.PanelInfoEstado.Visible Then iTopListViewDetalles = iTopListViewDetalles + m_frm.PanelInfoEstado.Height + 4 + 4

            If Not (iTopListViewDetalles = m_frm.listViewDetalles.Top) Then
                m_frm.listViewDetalles.Top = iTopListViewDetalles + 4
            End If
            iHeight = m_frm.treeEstructura.Height - (iTopListViewDetalles + 4 - 1)
            If Not (m_frm.listViewDetalles.Height = iHeight) Then m_frm.listViewDetalles.Height = iHeight

            m_frm.WinGroupBoxInfoAcciones.Visible = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region 'Rutinas de configuracion GUI


#Region "Rutinas de acceso a bd"


    ''' <summary>
    ''' Returns the thematic group id for a document title type and branch. The result is 0 when the
    ''' branch is empty, is not an integer, or matches no row. The branch text is parsed before use,
    ''' so only integers are inserted into the SQL.
    ''' </summary>
    Private Function DameTipoWizardGrupoTematicoDeDocumento(ByVal iIdTipoDocumento As Integer, _
                                                    ByVal sIdTipoRama As String) As Integer

        Dim ds As New DataSet
        Dim bd As New CacheBDCliente
        Dim iTipoWizardGrupoTematico As Integer
        Dim iIdTipoRama As Integer
        Try
            If sIdTipoRama <> "" AndAlso Integer.TryParse(sIdTipoRama, iIdTipoRama) Then
                ' The cache key combines the document type and the branch, so each pair is fetched
                ' once through CacheBDCliente and then served from its cache.
                bd.DameTablaSelect(ds, "TiposWizardGrupoTematico_doc" & iIdTipoDocumento.ToString & "_rama" & sIdTipoRama, "select id_tipo_grupo_tematico from " & _
                                    "Tipos_Wizard_Documentos_Grupos_Tematicos where id_tipo_documento_titulo=" & iIdTipoDocumento.ToString & "And id_tipo_rama=" & iIdTipoRama.ToString)
                If Not ds.Tables(0).Rows.Count = 0 Then
                    iTipoWizardGrupoTematico = ds.Tables(0).Rows(0).Item(0)
                End If
            End If
            Return iTipoWizardGrupoTematico
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            bd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the image resource name for a document title type and branch. The result is an empty
    ''' string when the branch is empty or not numeric, when no row matches, when the column is
    ''' DBNull, or when the query fails.
    ''' </summary>
    Private Function DameRecursoImagenSegunTipoWizardGrupoTematicoDeDocumento(ByVal iIdTipoDocumento As Integer, _
               ByVal sIdTipoRama As String) As String

        Dim sNomRecursoImagen As String = ""
        Dim bd As New CacheBDCliente
        Dim ds As New DataSet
        Dim iIdTipoRama As Integer

        Try
            If sIdTipoRama <> "" AndAlso Integer.TryParse(sIdTipoRama, iIdTipoRama) Then
                ' Query errors are swallowed here instead of being logged, so a missing or broken
                ' table just gives an empty name and the caller keeps its default image.
                Try
                    bd.DameTablaSelect(ds, "TiposWizardGrupoTematico_doc" & iIdTipoDocumento.ToString & "_rama" & sIdTipoRama, "select recurso_imagen from " & _
                                    "Tipos_Wizard_Documentos_Grupos_Tematicos where id_tipo_documento_titulo=" & iIdTipoDocumento.ToString & "And id_tipo_rama=" & _
                                         iIdTipoRama.ToString)
                    If (ds.Tables(0).Rows.Count > 0) Then
                        If Not ds.Tables(0).Rows(0).Item(0) Is DBNull.Value Then
                            sNomRecursoImagen = ds.Tables(0).Rows(0).Item(0)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            Return sNomRecursoImagen
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            bd = Nothing
        End Try
    End Function

#End Region 'Rutinas de acceso a bd

End Class 'FormEstructuraDocumentalCode
