' Fills the information panels of the documentary-structure form for the selected tree node. One
' method decides which action panel and buttons are shown for a document, file or directory node
' and returns a flag. The other lays out and fills the status strip for document, file, record and
' directory nodes. Both start from treeEstructura.SelectedNode and, where they need document-level
' attributes, climb Parent links to the nearest ancestor whose TipoNodo attribute is Documento.
' Both rethrow an existing LogSavedException unchanged, and log any other exception remotely
' before replacing it with a new LogSavedException.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic
Imports Generic.Log
Imports Gui
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Documentacion
Imports SolteVan.ComponentesDeServidor.OutputServices
Imports System.Security.Permissions
Imports System.Data
Imports System.Xml.XPath
Imports SolteVan.ComponentesDeServidor.Avisos
Imports System.Drawing.Printing
Imports System.Linq

Imports MRG.Controls.UI
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
Imports Generic.UtilityForms.Geom
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Resources

Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex
Imports System.Web
Imports VIBlend.WinForms.Controls
Imports System.Runtime.CompilerServices

Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Returns True unless a branch below shows an action panel. Both Select blocks leave it True
    ''' for node types they don't list, such as Expediente. The first block sets it False for
    ''' Documento, Fichero and Directorio. The second block runs afterwards and can override that:
    ''' it gives False for Documento but True again for Fichero and Directorio. bDesplegarAcciones
    ''' only decides whether the chosen panel and WinGroupBoxInfoAcciones become visible; button
    ''' states are set either way.
    ''' </summary>
    Private Function RellenarPanelInfoAcciones(ByVal oTipoNodo As TipoNodo, ByVal bDesplegarAcciones As Boolean) As Boolean
        Dim bDiposiciones As Boolean = True
        Try

            Dim elNodo As TreeNode

            ' Precondition: the selected node must be a document or lie under one. The loop stops
            ' only at a node whose TipoNodo is Documento, so with no such ancestor it would run up
            ' to a Nothing parent.
            elNodo = m_frm.treeEstructura.SelectedNode

            While Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                elNodo = elNodo.Parent
            End While

            ' Actions are offered only while the document's EnvioCompleto attribute is 0 and the
            ' form is not in historic mode. Otherwise the whole actions group box is hidden.
            If Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.EnvioCompleto) = 0 And Not m_frm.bModoHistorico Then
                Select Case oTipoNodo
                    Case TipoNodo.Documento
                        m_frm.panelInfoDirectorio.Visible = False

                        m_frm.buttonInfoDocComunicacionesVisado.Enabled = True
                        ' Preparing for sending mirrors the state of the form's complete-send menu
                        ' item, so the button and the menu stay in step.
                        m_frm.buttonInfoDocPrepararParaEnviar.Enabled = m_frm.m_MenuEnvioCompleto.Enabled


                        m_frm.buttonInfoDocPrepararParaEnviar.Visible = True
                        m_frm.buttonInfoDocComunicacionesVisado.Visible = True


                        m_frm.buttonInfoDocFirmar.Enabled = True
                        m_frm.buttonInfoDocFirmar.Visible = True

                        m_frm.buttonInfoDocAutoRetencion.Visible = False
                        m_frm.buttonInfoDocAutoRetencion.Enabled = False

                        m_frm.buttonInfoAnadirArchivosTraballo.Visible = True
                        ' Adding working files is allowed only while the document has no
                        ' presentation mode yet, that is while the attribute is DBNull.
                        If m_frm.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.ModadalidadPresentacion) Is DBNull.Value Then
                            m_frm.buttonInfoAnadirArchivosTraballo.Enabled = True
                        Else
                            m_frm.buttonInfoAnadirArchivosTraballo.Enabled = False
                        End If

                        m_frm.buttonInfoDocVisadoUrgente.Visible = False
                        m_frm.buttonInfoDocVisadoUrgente.Enabled = False


                        m_frm.panelInfoDocumento.Visible = bDesplegarAcciones
                        m_frm.panelInfoFichero.Visible = False

                        m_frm.WinGroupBoxInfoAcciones.Visible = bDesplegarAcciones

                        bDiposiciones = False
                    Case TipoNodo.Fichero
                        m_frm.panelInfoDirectorio.Visible = False
                        m_frm.panelInfoDocumento.Visible = False
                        ' The replace-file menu item may not exist, so the button keeps its
                        ' current Enabled state when it is Nothing. The other file buttons copy
                        ' their menu items directly.
                        If Not m_frm.m_MenuSustituirFichero Is Nothing Then m_frm.buttonInfoFicheroSustituir.Enabled = m_frm.m_MenuSustituirFichero.Enabled
                        m_frm.buttonInfoFicheroExcluir.Enabled = m_frm.m_MenuBorrarFichero.Enabled
                        m_frm.buttonInfoFicheroFirmar.Enabled = m_frm.m_MenuFirmar.Enabled
                        m_frm.panelInfoFichero.Visible = bDesplegarAcciones

                        m_frm.WinGroupBoxInfoAcciones.Visible = bDesplegarAcciones
                        bDiposiciones = False
                    Case TipoNodo.Directorio
                        ' Deleting files is possible only when the details list currently shows at
                        ' least one item.
                        m_frm.buttonInfoDirectorioBorrarArchivos.Enabled = (m_frm.listViewDetalles.Items.Count <> 0)
                        m_frm.buttonInfoDirectoriofirmar.Enabled = m_frm.m_MenuFirmar.Enabled
                        m_frm.buttonInfoDirectorioAnadirfichero.Enabled = m_frm.m_MenuAniadirFichero.Enabled
                        m_frm.panelInfoDirectorio.Visible = bDesplegarAcciones
                        m_frm.panelInfoDocumento.Visible = False
                        m_frm.panelInfoFichero.Visible = False

                        m_frm.WinGroupBoxInfoAcciones.Visible = bDesplegarAcciones
                        bDiposiciones = False
                End Select
            Else
                m_frm.WinGroupBoxInfoAcciones.Visible = False
            End If
            ' This block runs after the first and overrides its settings for the same controls. It
            ' applies while the document awaits technical approval, has a workflow object id above
            ' 0, is not yet visado, has no technical modification pending, and the form is not
            ' historic. Because VB's And does not short-circuit, every attribute is read even when
            ' an earlier test already fails.
            If Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.PendienteAprobadoTecnico) And _
                Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.IdObjetoUnicoWorkflow) > 0 And _
                Not Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.Visado) And _
                Not Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.PendienteModificacionTecnica) And _
           Not m_frm.bModoHistorico Then
                Select Case oTipoNodo

                    Case TipoNodo.Documento
                        m_frm.panelInfoDirectorio.Visible = False
                        m_frm.buttonInfoDocComunicacionesVisado.Enabled = True
                        ' The communications button is enabled but hidden, and the prepare, sign
                        ' and add-files buttons are hidden too.
                        m_frm.buttonInfoDocComunicacionesVisado.Visible = False
                        m_frm.buttonInfoDocPrepararParaEnviar.Visible = False
                        m_frm.buttonInfoDocFirmar.Visible = False
                        m_frm.buttonInfoAnadirArchivosTraballo.Visible = False
                        ' The auto-retention button takes the place of the hidden add-files
                        ' button, and the urgent-visado button below takes the place of the hidden
                        ' sign button. BringToFront keeps each one above the control whose slot it
                        ' occupies.
                        m_frm.buttonInfoDocAutoRetencion.Top = m_frm.buttonInfoAnadirArchivosTraballo.Top
                        m_frm.buttonInfoDocAutoRetencion.Left = m_frm.buttonInfoAnadirArchivosTraballo.Left
                        m_frm.buttonInfoDocAutoRetencion.Visible = True
                        m_frm.buttonInfoDocAutoRetencion.BringToFront()
                        m_frm.buttonInfoDocAutoRetencion.Enabled = True

                        m_frm.buttonInfoDocVisadoUrgente.Top = m_frm.buttonInfoDocFirmar.Top
                        m_frm.buttonInfoDocVisadoUrgente.Left = m_frm.buttonInfoDocFirmar.Left
                        m_frm.buttonInfoDocVisadoUrgente.Visible = True
                        m_frm.buttonInfoDocVisadoUrgente.BringToFront()
                        m_frm.buttonInfoDocVisadoUrgente.Enabled = True

                        m_frm.panelInfoDocumento.Visible = bDesplegarAcciones
                        m_frm.panelInfoFichero.Visible = False
                        m_frm.WinGroupBoxInfoAcciones.Visible = bDesplegarAcciones
                        bDiposiciones = False

                    Case TipoNodo.Fichero
                        ' For files and directories awaiting technical approval, no action panel
                        ' is shown. WinGroupBoxInfoAcciones is not touched here, so it keeps
                        ' whatever visibility the first block gave it.
                        m_frm.panelInfoDirectorio.Visible = False
                        m_frm.panelInfoDocumento.Visible = False
                        m_frm.panelInfoFichero.Visible = False
                        bDiposiciones = True

                    Case TipoNodo.Directorio
                        m_frm.panelInfoDirectorio.Visible = False
                        m_frm.panelInfoDocumento.Visible = False
                        m_frm.panelInfoFichero.Visible = False
                        bDiposiciones = True

                End Select

            End If


        Catch Exp As LogSavedException
            ' An exception already logged passes through unchanged, so it is not logged a second
            ' time.
            Throw Exp
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bDiposiciones
    End Function

    ''' <summary>
    ''' Positions and fills the status label, status text box, date fields and address link for the
    ''' selected node's type, then shows PanelInfoEstado. Horizontal positions are computed left to
    ''' right from each control's Left and Width, so the order of assignments decides the final
    ''' layout.
    ''' </summary>
    Private Sub RellenarPanelInfoEstado(ByVal oTipoNodo As TipoNodo)
        Try

            m_frm.labelInfoDocumentoEstado.Left = 1

            ' Default layout: the label sits at x=1 and the text box starts one pixel after it.
            ' The branches below move both as needed.
            m_frm.TextBoxInfoEstado.Left = 1 + m_frm.labelInfoDocumentoEstado.Width + 1
            m_frm.TextBoxInfoEstado.BringToFront()

            Select Case oTipoNodo
                Case TipoNodo.Documento
                    If TORNERA Then
                        m_frm.TextBoxFechaEntrada.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaEntrada).ToShortDateString
                        ' The visado date box is filled only when Isnull gives a non-empty value.
                        ' Otherwise it is cleared, and that later hides its label and box.
                        If Isnull(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaVisado), "") = "" Then
                            m_frm.textboxFechaVisado.Text = ""
                        Else
                            m_frm.textboxFechaVisado.Text = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaVisado).ToShortDateString
                        End If

                        ' The entry date is shown only when it has text and the document has a
                        ' workflow object id above 0. When it is shown, the status label and box
                        ' are pushed 2 pixels to the right of it.
                        m_frm.labelFechaEntrada.Visible = m_frm.TextBoxFechaEntrada.Text <> "" And _
                                                       Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0
                        If m_frm.labelFechaEntrada.Visible Then
                            m_frm.labelInfoDocumentoEstado.Left = m_frm.TextBoxFechaEntrada.Left + m_frm.TextBoxFechaEntrada.Width + 2
                            m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width + 2
                        End If
                        m_frm.TextBoxFechaEntrada.Visible = m_frm.labelFechaEntrada.Visible

                        ' The caption of the second date depends on whether the node's display
                        ' text contains " (Re". One resource string is used for a registration
                        ' date and another for a visado date.
                        If m_frm.treeEstructura.SelectedNode.Text.Contains(" (Re") Then
                            m_frm.labelFechaVisado.Text = ResourcesPool.GetString("TextFEcharegistro")
                        Else
                            m_frm.labelFechaVisado.Text = ResourcesPool.GetString("TextFEchavisado")
                        End If
                        m_frm.labelFechaVisado.Visible = m_frm.textboxFechaVisado.Text <> ""
                        If m_frm.labelFechaVisado.Visible Then
                            ' This runs after the entry-date step, so when both dates are visible
                            ' the status label ends up right of the visado box. Example: with the
                            ' visado box at Left 200 and Width 80, the label moves to 282.
                            m_frm.labelInfoDocumentoEstado.Left = m_frm.textboxFechaVisado.Left + m_frm.textboxFechaVisado.Width + 2
                            m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width + 2
                        End If
                        m_frm.textboxFechaVisado.Visible = m_frm.labelFechaVisado.Visible

                        If m_frm.TextBoxFechaEntrada.Visible Then m_frm.TextBoxFechaEntrada.ChangeDisplayMode(DisplayModes.View)
                        If m_frm.textboxFechaVisado.Visible Then m_frm.textboxFechaVisado.ChangeDisplayMode(DisplayModes.View)
                    End If


                    ' The label width is then fixed at 48, and the text box is set flush against
                    ' the label with no gap. This replaces the +2 offset computed above, so in the
                    ' example the text box lands at 282+48=330.
                    m_frm.labelInfoDocumentoEstado.Width = 48
                    m_frm.labelInfoDocumentoEstado.Visible = True
                    m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width
                    ' The status text comes from DameEstadoDocumentoEnNodo for the selected node,
                    ' and the box is switched to view-only display mode.
                    m_frm.TextBoxInfoEstado.Text = DameEstadoDocumentoEnNodo(m_frm.treeEstructura.SelectedNode)

                    m_frm.TextBoxInfoEstado.ChangeDisplayMode(DisplayModes.View)

                    m_frm.labelInfoDocumentoEstado.Text = ResourcesPool.GetString("Textestado")


                Case TipoNodo.Fichero
                    Dim elNodo As TreeNode

                    elNodo = m_frm.treeEstructura.SelectedNode

                    ' The file branch climbs to the owning document only to read its
                    ' AgentesDocumento. All other attributes in this branch come from the file's
                    ' parent node.
                    While m_frm.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                        elNodo = elNodo.Parent
                    End While

                    m_frm.labelInfoDocumentoEstado.Text = ResourcesPool.GetString("TextFirmasRequeridas")
                    m_frm.labelInfoDocumentoEstado.Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                    m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width
                    m_frm.TextBoxInfoEstado.ChangeDisplayMode(DisplayModes.View)

                    Dim iIdGrupoDocumental As Integer
                    Try
                        ' Any failure while reading the parent's group id, for example a missing
                        ' attribute, is treated as 0. That sends the branch to the no-group path.
                        iIdGrupoDocumental = Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.EstructuraIdGrupoDocumental).value
                    Catch ex As Exception
                        iIdGrupoDocumental = 0


                    End Try
                    If iIdGrupoDocumental > 0 Then
                        m_frm.labelInfoDocumentoEstado.Visible = True
                        ' The required-signatures text comes in two steps. GetFuncionesCarpeta is
                        ' called with the parent's group id, documentation id,
                        ' previous-visado-modification flag and IdVisadoTramite, plus the
                        ' document's agents. MuestraFuncionesCarpetaDescripcion then turns that
                        ' result into text, using the parent's modification flag and its
                        ' DirectorioRequiereFirmaTortafen attribute.
                        m_frm.TextBoxInfoEstado.Text = MuestraFuncionesCarpetaDescripcion(GetFuncionesCarpeta(Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.EstructuraIdGrupoDocumental).value, Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.EstructuraIdDocumentacion), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.AgentesDocumento), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.IdVisadoTramite)), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.DirectorioRequiereFirmaTortafen))
                    Else
                        ' Without a group id, an informative message is shown only when the
                        ' parent's EstructuraIdDocumentacion equals 100. For any other value the
                        ' label is hidden and the text is cleared.
                        If Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.EstructuraIdDocumentacion) = 100 Then
                            m_frm.labelInfoDocumentoEstado.Visible = True
                            m_frm.labelInfoDocumentoEstado.Text = "Info:  "
                            m_frm.TextBoxInfoEstado.Text = ""
                            m_frm.labelInfoDocumentoEstado.Width = 48
                            m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width

                            ' The final caption and message set here are what the user sees. The
                            ' caption assigned a few lines earlier is replaced.
                            m_frm.labelInfoDocumentoEstado.Text = "Info:"

                            m_frm.TextBoxInfoEstado.Text = ResourcesPool.GetString("TextColumnArchivo") & " de carpeta eliminada en cambio de título"

                        Else
                            m_frm.labelInfoDocumentoEstado.Visible = False
                            m_frm.TextBoxInfoEstado.Text = ""
                        End If
                    End If
                    m_frm.TextBoxInfoEstado.ChangeDisplayMode(DisplayModes.View)

                    ' File nodes never show dates, so both date labels are hidden and both boxes
                    ' are emptied. The record and directory branches do the same.
                    m_frm.labelFechaEntrada.Visible = False
                    m_frm.labelFechaVisado.Visible = False
                    m_frm.TextBoxFechaEntrada.Text = ""
                    m_frm.textboxFechaVisado.Text = ""

                Case TipoNodo.Expediente

                    ' For the record (Expediente) node, the label becomes a 95-pixel location
                    ' caption. The status text box is hidden and reused only to hold the
                    ' georeference, while the visible address goes to WinLinkLabelEstado.
                    m_frm.labelInfoDocumentoEstado.Text = ResourcesPool.GetString("TextEmplazamiento") & ":"
                    m_frm.labelInfoDocumentoEstado.Width = 95
                    m_frm.labelInfoDocumentoEstado.Visible = True
                    m_frm.TextBoxInfoEstado.Text = ""
                    m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width
                    m_frm.TextBoxInfoEstado.ChangeDisplayMode(DisplayModes.View)
                    m_frm.TextBoxInfoEstado.Visible = False
                    ' Only the first row of the "direcciones" table is used. With no dataset or no
                    ' rows, both the text box and the link are cleared.
                    If Not Me.m_dSetExpediente Is Nothing AndAlso _
                       Me.m_dSetExpediente.Tables("direcciones").Rows.Count > 0 Then
                        m_frm.TextBoxInfoEstado.Text = Me.m_dSetExpediente.Tables("direcciones").Rows(0)("calle").trim
                        m_frm.TextBoxInfoEstado.Text &= ", " & Me.m_dSetExpediente.Tables("direcciones").Rows(0)("municipio")
                        ' The address is built from the trimmed street, ", ", and the
                        ' municipality. The two replacements shorten runs of spaces. Example:
                        ' "Mayor   1,  Vigo" becomes "Mayor 1, Vigo". A run of five spaces still
                        ' leaves two.
                        m_frm.TextBoxInfoEstado.Text = m_frm.TextBoxInfoEstado.Text.Replace("   ", " ").Replace("  ", " ")
                        m_frm.WinLinkLabelEstado.Text = m_frm.TextBoxInfoEstado.Text
                        m_frm.TextBoxInfoEstado.Text = ""

                        ' AndAlso makes sure the DBNull check comes before the string comparison.
                        ' A georeference that is DBNull or empty hides the cadastre picture and
                        ' puts the link 2 pixels left of the text box. When it is present, the
                        ' link moves right by the picture's width minus 2.
                        If Me.m_dSetExpediente.Tables("direcciones").Rows(0)("georeferencia") IsNot DBNull.Value AndAlso _
                           Me.m_dSetExpediente.Tables("direcciones").Rows(0)("georeferencia") <> "" Then

                            m_frm.TextBoxInfoEstado.Text = Me.m_dSetExpediente.Tables("direcciones").Rows(0)("georeferencia")
                            m_frm.WinPictureBoxCatastro.Visible = True
                            m_frm.WinLinkLabelEstado.Left = m_frm.TextBoxInfoEstado.Left + m_frm.WinPictureBoxCatastro.Width - 2
                        Else
                            m_frm.WinPictureBoxCatastro.Visible = False
                            m_frm.WinLinkLabelEstado.Left = m_frm.TextBoxInfoEstado.Left - 2
                        End If

                    Else
                        m_frm.TextBoxInfoEstado.Text = ""
                        m_frm.WinLinkLabelEstado.Text = ""
                    End If
                    ' The link label is made visible even when its text was just cleared.
                    m_frm.WinLinkLabelEstado.Visible = True
                    m_frm.labelFechaEntrada.Visible = False
                    m_frm.labelFechaVisado.Visible = False
                    m_frm.TextBoxFechaEntrada.Text = ""
                    m_frm.textboxFechaVisado.Text = ""

                Case TipoNodo.Directorio
                    Dim elNodo As TreeNode

                    elNodo = m_frm.treeEstructura.SelectedNode

                    While m_frm.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.TipoNodo) <> TipoNodo.Documento

                        elNodo = elNodo.Parent
                    End While
                    m_frm.labelInfoDocumentoEstado.Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                    m_frm.labelInfoDocumentoEstado.Visible = True
                    m_frm.TextBoxInfoEstado.Left = m_frm.labelInfoDocumentoEstado.Left + m_frm.labelInfoDocumentoEstado.Width
                    m_frm.TextBoxInfoEstado.ChangeDisplayMode(DisplayModes.View)
                    ' Only documents of the new model get a required-signatures caption. For any
                    ' other document both label and text are blank.
                    If CBool(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoNuevoModelo)) Then
                        m_frm.labelInfoDocumentoEstado.Text = ResourcesPool.GetString("TextFirmasRequeridas")
                        ' The group id attribute must be neither Nothing nor report isnothing
                        ' before its value is read. The group and documentation ids come from the
                        ' directory node itself, while the modification flag and IdVisadoTramite
                        ' passed to GetFuncionesCarpeta come from its parent.
                        If CBool(Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing AndAlso Not Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental).isnothing) Then
                            m_frm.TextBoxInfoEstado.Text = MuestraFuncionesCarpetaDescripcion(GetFuncionesCarpeta(Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental).value, Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Me.ObtenerValorAtributoEnNodo(elNodo, TipoAtributos.AgentesDocumento), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.IdVisadoTramite)), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Me.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DirectorioRequiereFirmaTortafen))
                        Else
                            m_frm.TextBoxInfoEstado.Text = ""
                        End If
                    Else
                        m_frm.labelInfoDocumentoEstado.Text = ""
                        m_frm.TextBoxInfoEstado.Text = ""
                    End If


                    m_frm.labelFechaEntrada.Visible = False
                    m_frm.labelFechaVisado.Visible = False
                    m_frm.TextBoxFechaEntrada.Text = ""
                    m_frm.textboxFechaVisado.Text = ""
            End Select
            ' Refresh forces an immediate repaint, so the repositioned controls appear at once
            ' rather than on the next paint cycle.
            m_frm.PanelInfoEstado.Visible = True
            m_frm.PanelInfoEstado.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


End Class
