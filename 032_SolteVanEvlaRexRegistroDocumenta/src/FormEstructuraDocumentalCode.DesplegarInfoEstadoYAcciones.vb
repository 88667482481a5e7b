' Refreshes the information side of the document structure form for whichever tree node is
' selected: the node image, the title label, the state panel, the work-type link labels, the
' details list and the actions group box. The node's type attribute picks one branch of a Select
' Case, and each branch shows or hides controls and calls the shared helpers that fill the state
' and actions panels. Every branch sets a flag that, after the Select, decides whether the actions
' group box is positioned or its controls are hidden. Layout is suspended for the whole update and
' resumed in Finally. Errors are logged remotely once and surfaced as LogSavedException.
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Windows.Forms
Imports Gui.Forms
Imports Gui
Imports Generic.DataManager
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion.Impresion
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Drawing
Imports Syncfusion.Shared
Imports WinControls.ListView
Imports System.Runtime.InteropServices
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Security
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Linq
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.UtilityForms
Imports Generic.Databases

Partial Public Class FormEstructuraDocumentalCode
    ''' <summary>
    ''' bDesplegarInfo is passed on to RellenarPanelInfoAcciones and
    ''' OcultarMostrarImagenUpDownAcciones, and at the end it must be True for the actions group box
    ''' to be laid out rather than hidden.
    ''' </summary>
    Friend Sub DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(ByVal bDesplegarInfo As Boolean)
        Dim directorio As String
        Dim nodeseleccionado As TreeNode
        Dim heightImage As Integer
        Dim topImage As Integer

        Try
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDescargado) And m_bFormLoad Then
            End If
            ' Batches the many visibility, text and position changes below into one layout pass;
            ' it is paired with the ResumeLayout in Finally, so layout resumes even when an
            ' exception is thrown.
            m_frm.SuspendLayout()
            nodeseleccionado = m_frm.treeEstructura.SelectedNode
            'Si se trata de un subnodo de fase de trabajo temporal cambiamos el nodeseleccionado por el directorio padre-
            If (ObtenerValorAtributoEnNodo(nodeseleccionado, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal) Then
                ' Only nodeseleccionado is replaced; the Select Case still reads the type from
                ' SelectedNode, so a temporary phase node falls into Case Else and shows its
                ' parent's EstructuraTitulo.
                nodeseleccionado = nodeseleccionado.Parent
            End If
            'Restablecemos para que se sitúe la imagen correctamente
            m_frm.pictureElemento.SizeMode = PictureBoxSizeMode.Normal
            m_frm.labelElementoExplicativo.Left = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX

            ' Every branch of the Select assigns this flag; True sends the final layout step to
            ' OcultarControlesAcciones, and False lets the actions group box be positioned.
            Dim bDesplegarControlesAcciones As Boolean

            Try
                ' ------ Imagen del nodo ------
                m_frm.pictureElemento.ResourceKeyForImage = DameImageDeNode()
                m_frm.pictureElemento.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                m_frm.pictureElemento.Visible = True
                ' HoverUnderline is the default for every node type; only the Directorio case with
                ' a tooltip switches it to AlwaysUnderline.
                m_frm.WinLinkLabeInfo.LinkBehavior = LinkBehavior.HoverUnderline
            Catch ex As Exception

            End Try

            Select Case CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Expediente
                    ' Expediente node: the title comes from the first row of the expediente table,
                    ' and when m_iIdExpediente is 0 the label keeps whatever text it already had.
                    m_frm.labelElementoExplicativo.ForeColor = Color.Black
                    ' ------ Explicación del nodo ------
                    If m_frm.m_iIdExpediente <> 0 Then
                        ' Si el nodo seleccionado es un expediente.
                        m_frm.labelElementoExplicativo.Text = m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0)("expediente_codigo") + " - " + m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0)("titulo")
                    End If
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.pictureElemento.Refresh()
                    m_frm.picturedownTooltip.Visible = False
                    m_frm.pictureUpToolTip.Visible = False
                    m_frm.WinToolTip1.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinLinkLabeInfo.Refresh()

                    ' After the state panel is filled, the actions group box is hidden and the
                    ' flag is set to True, so expediente nodes never get the actions area.
                    RellenarPanelInfoEstado(TipoNodo.Expediente)

                    m_frm.listViewDetalles.Visible = True


                    'Mostrar información estado del expediente "Tipo de trabajo"
                    m_frm.WinGroupBoxInfoAcciones.Visible = False
                    bDesplegarControlesAcciones = True
                    ' The work-type labels are shown only when the node carries a non-empty
                    ' TipologiaTrabajo; otherwise all three labels are hidden.
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)) <> "" Then
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Visible = True
                        m_frm.WinLinkLabelTipoEncomenda.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)

                        '1=Inglés
                        m_frm.WinLinkLabelTipoEncomenda.Text = "Encomenda"
                        ' When the active language is English the default text is replaced before
                        ' the suffix below is appended.
                        If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.english Then
                            m_frm.WinLinkLabelTipoEncomenda.Text = "Encargo"
                        End If

                        ' Counts the rows of the documentos table whose id_tipo_documento_titulo
                        ' is 219. For example, two matching rows give Length 2 and the suffix "
                        ' actual:", while one or zero rows give " de:".
                        If m_dSetExpediente.Tables("documentos").Select("id_tipo_documento_titulo=" & (219).ToString()).Length > 1 Then
                            'Gestión Barra GEE: Si se ha detectado que el expediente tiene ya un cambio de estudio de factibilidad
                            'siempre se mostrará "Encomenda actual: <tipo de trabajo>" ya que cuando hay un cambio de estudio de factibilidad
                            'una parte muy importante es saber el alcance del cambio, por lo tanto siempre este label del treeview debe indicar ese alcance
                            'del cambio en GEE.
                            m_frm.WinLinkLabelTipoEncomenda.Text &= " actual:"
                        Else
                            m_frm.WinLinkLabelTipoEncomenda.Text &= " de:"
                        End If
                        m_frm.WinLinkLabelTipoEncomenda.Font = m_FontBold
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.WinLinkLabeInfo.LinkColor = Color.Gray
                        ' Places the info link just right of the work-type label with a 4-pixel
                        ' gap. For example, with Left 10 and Width 80 it lands at 94. This relies
                        ' on the Width the label already has when this line runs.
                        m_frm.WinLinkLabeInfo.Left = m_frm.WinLinkLabelTipoEncomenda.Left + m_frm.WinLinkLabelTipoEncomenda.Width + 4
                        m_frm.WinLinkLabeInfo.Font = m_FontBold
                        m_frm.WinLinkLabeInfo.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)
                    Else
                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    End If

                Case TipoNodo.Documento
                    Dim sRecursoImagenDocumento As String
                    ' Picks an image from the document's title type and branch ids; an empty
                    ' result keeps the generic image set from DameImageDeNode.
                    sRecursoImagenDocumento = DameRecursoImagenSegunTipoWizardGrupoTematicoDeDocumento(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), _
                                                                                                 Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoRama)))
                    If sRecursoImagenDocumento <> "" Then
                        m_frm.pictureElemento.ResourceKeyForImage = sRecursoImagenDocumento
                        m_frm.pictureElemento.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                        m_frm.pictureElemento.Refresh()
                    End If
                    ' ------ Explicación del nodo ------
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.WinLinkLabeInfo.Refresh()

                    RellenarPanelInfoEstado(TipoNodo.Documento)
                    'En GEE no se mostrará el group box "Acciones" ya que siempre habrá un expediente seleccionado.
                    bDesplegarControlesAcciones = Not TORNERA OrElse RellenarPanelInfoAcciones(TipoNodo.Documento, bDesplegarInfo)
                    m_frm.listViewDetalles.Visible = True
                    OcultarMostrarImagenUpDownAcciones(bDesplegarInfo, bDesplegarControlesAcciones)

                    'Mostrar información estado del nodo seleccionado
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocEncomenda)) <> "" Then
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Text = "Encomenda de:"
                        '1=Inglés
                        If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.english Then
                            m_frm.WinLinkLabelTipoEncomenda.Text = "Encargo de:"
                        End If
                        m_frm.WinLinkLabelTipoEncomenda.Visible = True
                        m_frm.WinLinkLabelTipoEncomenda.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                        m_frm.WinLinkLabelTipoEncomenda.Font = m_FontBold
                        m_frm.WinLinkLabeInfo.LinkColor = Color.Gray
                        m_frm.WinLinkLabeInfo.Left = m_frm.WinLinkLabelTipoEncomenda.Left + m_frm.WinLinkLabelTipoEncomenda.Width + 4
                        m_frm.WinLinkLabeInfo.Font = m_FontBold
                        m_frm.WinLinkLabeInfo.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo)
                    Else

                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    End If



                Case TipoNodo.Carpeta
                    ' ------ Explicación del nodo ------
                    ' Si el nodo seleccionado es un epigrafe --> cargamos el nombre del epígrafe.
                    m_frm.labelElementoExplicativo.Text = ObtenerValorAtributoEnNodo(nodeseleccionado.Parent, TipoAtributos.EstructuraTitulo) & " " & FormatearTextoEntregaHistorico(ObtenerValorAtributoEnNodo(nodeseleccionado, TipoAtributos.EstructuraTitulo))
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.LabelContenido.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False
                    ' Folder nodes show neither the state panel nor the actions box, and the flag
                    ' is set to True so the final step hides the action controls.
                    m_frm.PanelInfoEstado.Visible = False
                    'Vamos a asegurarnos de que no se pinta la barra rellena y ocultamos los botones de desplegar y ocultar información
                    m_frm.WinGroupBoxInfoAcciones.Visible = False
                    m_frm.listViewDetalles.Visible = True
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    bDesplegarControlesAcciones = True

                Case TipoNodo.Directorio
                    ' ------ Explicación del nodo ------
                    ' Si el nodo seleccionado es un directorio cargamos el nombre del directorio leido desde el
                    ' objeto treeview.
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinPictureBoxCatastro.Visible = False

                    ' Para poder visualizarlo debajo de la info del estado
                    ' Tooltip del nodo
                    If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Tooltip)) <> "" Then
                        m_frm.WinLinkLabeInfo.Font = m_FontBold
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabeInfo.Left = m_frm.LabelContenido.Left + 3
                        m_frm.WinLinkLabeInfo.LinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                        m_frm.WinLinkLabeInfo.LinkBehavior = LinkBehavior.AlwaysUnderline
                        m_frm.WinLinkLabeInfo.Text = ResourcesPool.GetString("Textcontenido")
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    Else
                        m_frm.WinLinkLabeInfo.Visible = False
                        m_frm.LabelContenido.Visible = False
                        m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    End If
                    m_frm.WinLinkLabeInfo.Refresh()

                    ' The state panel is filled whenever the node has a documentary group id;
                    ' without one it is hidden only when EnvioCompleto equals 1 and filled
                    ' otherwise.
                    If Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) Is Nothing Then
                        ' ------ Estado de la estructura del expediente, a la que corresponde el nodo
                        ' ------ seleccionado en el treeview. 
                        RellenarPanelInfoEstado(TipoNodo.Directorio)
                    Else
                        If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = 1 Then
                            m_frm.PanelInfoEstado.Visible = False
                        Else
                            ' ------ Estado de la estructura del expediente, a la que corresponde el nodo
                            ' ------ seleccionado en el treeview. 
                            RellenarPanelInfoEstado(TipoNodo.Directorio)
                        End If
                    End If
                    m_frm.PanelInfoEstado.Refresh()
                    If Not m_frm.listViewDetalles.Visible Then m_frm.listViewDetalles.Visible = True
                    'Mostrar información estado del nodo seleccionado
                    bDesplegarControlesAcciones = Not TORNERA OrElse RellenarPanelInfoAcciones(TipoNodo.Directorio, bDesplegarInfo)
                    m_frm.WinGroupBoxInfoAcciones.Refresh()
                    OcultarMostrarImagenUpDownAcciones(bDesplegarInfo, bDesplegarControlesAcciones)

                    ' The node image stays visible unless tracing is active.
                    If Not m_bActivarTraza Then
                        m_frm.pictureElemento.Visible = True
                    End If

                Case TipoNodo.Fichero
                    ' ------ Explicación del nodo ------
                    ' Si el nodo seleccionado es un fichero cargamos el nombre del fichero leido desde el
                    ' objeto treeview.
                    m_frm.labelElementoExplicativo.Text = m_frm.treeEstructura.SelectedNode.Text
                    m_frm.pictureElemento.Refresh()
                    m_frm.labelElementoExplicativo.Refresh()

                    ' Para poder visualizarlo debajo de la info del estado
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.LabelContenido.Visible = False
                    m_frm.WinLinkLabelTipoEncomenda.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False

                    ' ------ Estado de la estructura del expediente, a la que corresponde el nodo
                    ' ------ seleccionado en el treeview. 
                    If Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) Is Nothing Then
                        RellenarPanelInfoEstado(TipoNodo.Fichero)
                    Else
                        m_frm.PanelInfoEstado.Visible = False
                        m_frm.PanelInfoEstado.Refresh()
                    End If

                    ' File nodes are the only type that hides the details list, so the list-view
                    ' sizing step after the Select is skipped for them.
                    m_frm.listViewDetalles.Visible = False

                    'Mostrar información estado del nodo seleccionado
                    bDesplegarControlesAcciones = Not TORNERA OrElse RellenarPanelInfoAcciones(TipoNodo.Fichero, bDesplegarInfo)
                    m_frm.WinGroupBoxInfoAcciones.Refresh()
                    If Not TORNERA Then
                        bDesplegarControlesAcciones = True
                    End If
                    OcultarMostrarImagenUpDownAcciones(bDesplegarInfo, bDesplegarControlesAcciones)


                Case Else
                    ' Any other node type, including a temporary phase node, shows the
                    ' EstructuraTitulo of nodeseleccionado and gets no state panel and no actions
                    ' area.
                    m_frm.labelElementoExplicativo.Text = ObtenerValorAtributoEnNodo(nodeseleccionado, TipoAtributos.EstructuraTitulo)
                    m_frm.listViewDetalles.Visible = True
                    m_frm.WinPictureBoxCatastro.Visible = False
                    m_frm.PanelInfoEstado.Visible = False
                    m_frm.WinLinkLabelEstado.Visible = False
                    m_frm.WinLinkLabeInfo.Visible = False
                    m_frm.LabelContenido.Visible = False
                    bDesplegarControlesAcciones = True
            End Select
            ' The label colour is reset to black after the Select for every node type, whatever
            ' the branch set.
            m_frm.labelElementoExplicativo.ForeColor = Color.Black
            m_frm.labelElementoExplicativo.Visible = True
            ' The actions group box is laid out only when it is visible, the caller asked for the
            ' info to be shown, and the branch left the flag False. For example, with TORNERA
            ' False the flag is True, so the Else branch runs and the action controls are hidden.
            If m_frm.WinGroupBoxInfoAcciones.Visible And bDesplegarInfo And Not bDesplegarControlesAcciones Then
                EstablecerTopGroupBoxAcciones()
                If m_frm.listViewDetalles.Visible Then
                    ' The list view is resized only when the branch left it visible; the info
                    ' details area is recalculated in both paths.
                    EstablecerTopHeightListViewArchivos()
                End If
                EstablecerTopHeightInfoDetallesArchivos()
            Else
                EstablecerTopHeightInfoDetallesArchivos()
                OcultarControlesAcciones()
            End If
            ' Runs after the Select, so it overrides the bold font that the Expediente and
            ' Documento branches set on the encomenda label when TORNERA is on and work is not
            ' shown in a modal window.
            If TORNERA AndAlso Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                m_frm.WinLinkLabelTipoEncomenda.Font = m_FontNormal
                m_frm.WinLinkLabelTipoEncomenda.LinkBehavior = LinkBehavior.NeverUnderline
            End If
        Catch ex As LogSavedException
            ' An exception that has already been logged is rethrown as it is, so it does not
            ' produce a second remote log entry.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the remote log once, then replaced by a
            ' LogSavedException so that callers see it as already logged.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Always undoes the SuspendLayout at the start, including when an exception escapes.
            m_frm.ResumeLayout()
        End Try
    End Sub

End Class
