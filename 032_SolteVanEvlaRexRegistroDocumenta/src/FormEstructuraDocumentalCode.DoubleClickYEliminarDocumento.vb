' Handles the double-click, Enter, label-edit, incident, technical-data and delete actions of the
' document-structure form, working on the tree and list views of the form held in m_frm. Values
' stored on tree nodes and list items are read back through ObtenerValorAtributoEnNodo and
' ObtenerValorAtributoEnListView, then passed to file-opening helpers, modal dialogs or the
' Documento server class. Deletion asks for confirmation, calls BorrarDocumento, turns its result
' code into a message and, on success, removes the physical files and the tree node. Every method
' uses the same error pattern: a LogSavedException is rethrown unchanged, and any other exception
' is logged remotely once and replaced by a new LogSavedException.
Imports Generic
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Pool
Imports SolteVan.EvlaRex.DocumentoSafyc
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Syncfusion.Windows.Forms.Edit.Enums

Imports System.Text
Imports SolteVan.Generacion
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormEstructuraDocumentalCode

#Region " Variables Miembro" 


#End Region

#Region " Subs y Funciones" 

#Region "De la tabla"


#End Region

    ''' <summary>
    ''' Runs when the selection in the details list changes. With exactly one item selected, it
    ''' finds the tree node for that item's file and shows that file's information. With zero or
    ''' several items selected, it only disables the delete-file menu entry.
    ''' </summary>
    Friend Sub InicializarMenuListViewDetalles()
        Try
            If m_frm.listViewDetalles.SelectedItems.Count = 1 Then
                Dim item As ListViewItem
                Dim oIdFichero As Object
                Dim iIdFichero As Integer

                Dim tFormato As ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento

                'obtenemos el flujo(formato)
                item = m_frm.listViewDetalles.SelectedItems.Item(0)
                tFormato = ObtenerValorAtributoEnListView(item, TipoAtributos.Formato)
                oIdFichero = ObtenerValorAtributoEnListView(item, TipoAtributos.ArchivoIdArchivo)

                If Not oIdFichero Is Nothing Then
                    iIdFichero = CType(oIdFichero, Integer)

                    If Not (m_frm.ObtenerValorAtributoEnListView(item, TipoAtributos.EnvioCompleto) = 1) Then
                    End If
                Else
                    iIdFichero = -1
                End If

                Dim nodoAEnfocar As TreeNode
                ' Searches down from the root node for the node whose ArchivoIdCliente attribute
                ' equals the one stored on the selected list item. That node is what
                ' MostrarInfoDeFichero displays.
                nodoAEnfocar = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnListView(item, TipoAtributos.ArchivoIdCliente), False)
                MostrarInfoDeFichero(nodoAEnfocar)
            Else
                ' The delete-file entry stays enabled only while a single item is selected.
                ' Selecting nothing or several items turns it off.
                Me.m_frm.m_MenuBorrarFichero.Enabled = False
            End If

        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Links the first selected details item to its node in the structure tree, rebuilds the file
    ''' menus for that node and selects it. The found node is returned. The function returns Nothing
    ''' when nothing is selected or when the item's format is not Digital, because nodoAEnfocar is
    ''' never assigned in those cases.
    ''' </summary>
    Friend Function SeleccionarArchivoDeDetalleEnEstructura() As TreeNode
        Dim nodoAEnfocar As TreeNode
        Try
            Dim item As ListViewItem
            If m_frm.listViewDetalles.SelectedItems.Count > 0 Then
                Dim tFormato As ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento
                Dim oIdFichero As Object
                Dim iIdFichero As Integer

                item = m_frm.listViewDetalles.SelectedItems.Item(0)
                tFormato = ObtenerValorAtributoEnListView(item, TipoAtributos.Formato)

                'NO EXISTE INFO EN ESTRUCTURA PARA CARPETAS. SI EXISTE PARA DOCUMENTOS
                If tFormato = ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento.Digital Then
                    oIdFichero = ObtenerValorAtributoEnListView(item, TipoAtributos.ArchivoIdArchivo)

                    If Not oIdFichero Is Nothing Then
                        iIdFichero = CType(oIdFichero, Integer)
                    Else
                        iIdFichero = -1
                    End If

                    nodoAEnfocar = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnListView(item, TipoAtributos.ArchivoIdCliente), False)
                    ' The menus are built for the found node before it becomes the tree's
                    ' SelectedNode, so they already match when selection events fire.
                    InicializaMenusFicheros(nodoAEnfocar)

                    'Se selecciona el nodo para que se coloree
                    m_frm.treeEstructura.SelectedNode = nodoAEnfocar
                End If
            End If

        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The cursor is reset here even though this method never sets a wait cursor. A caller
            ' that set one gets it back to default on every exit path.
            m_frm.Cursor = Cursors.Default
        End Try

        Return nodoAEnfocar
    End Function

    ''' <summary>
    ''' Double-clicking a file node opens every item in the details list, not only the selected
    ''' ones. For any other node type nothing happens.
    ''' </summary>
    Friend Sub treeEstructura_DoubleClick()

        Try
            Dim nodoSeleccionado As TreeNode = m_frm.treeEstructura.SelectedNode
            'Fichero
            If m_frm.ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                For Each item As ListViewItem In m_frm.listViewDetalles.Items
                    AbrirArchivoListViewDetalles(item)
                Next
            End If
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The tree allows several selected nodes. For each selected file node, the file is opened only
    ''' when the details list holds exactly one item. Nothing is passed as the item, so
    ''' AbrirArchivoListViewDetalles must choose the item itself. Two selected file nodes repeat the
    ''' same open call twice.
    ''' </summary>
    Friend Sub treeEstructura_KeyEnter()

        Try
            Dim nodoSeleccionado As TreeNode


            'para todos los nodos seleccionados...
            For Each nodoSeleccionado In m_frm.treeEstructura.SelectedNodes

                'Si es Fichero...
                If m_frm.ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then

                    'compruebo que solo hay uno seleccionado en el detalle
                    If m_frm.listViewDetalles.Items.Count = 1 Then
                        AbrirArchivoListViewDetalles(Nothing)
                    End If

                End If
            Next

        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Opens only the first selected item, even when several are selected. The wait cursor set
    ''' before opening is restored in Finally, whether the open succeeds or fails.
    ''' </summary>
    Friend Sub listViewDetalles_DoubleClick()
        Try
            If m_frm.listViewDetalles.SelectedItems.Count > 0 Then
                Dim item As ListViewItem
                item = m_frm.listViewDetalles.SelectedItems(0)

                m_frm.Cursor = Cursors.WaitCursor

                AbrirArchivoListViewDetalles(item)

            End If
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the details double-click, but on the actions list and through
    ''' AbrirArchivoListViewAcciones.
    ''' </summary>
    Friend Sub listViewAcciones_DoubleClick()
        Try
            If m_frm.WinListViewAcciones.SelectedItems.Count > 0 Then
                Dim item As ListViewItem
                item = m_frm.WinListViewAcciones.SelectedItems(0)

                m_frm.Cursor = Cursors.WaitCursor

                AbrirArchivoListViewAcciones(item)

            End If
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens a modal dialog with the details of the signature selected in the signatures list. The
    ''' file id comes from the selected details item. If no details item is selected, the first item
    ''' is used; if the details list is empty, Items.Item(0) throws, and the error is logged and
    ''' rethrown as a LogSavedException.
    ''' </summary>
    Friend Sub WinListViewFirmasArchivos_DoubleClick()
        Dim item As ListViewItem
        Try
            If m_frm.WinListViewFirmasArchivo.SelectedItems.Count > 0 Then
                If m_frm.listViewDetalles.SelectedItems.Count = 0 Then
                    item = m_frm.listViewDetalles.Items.Item(0)
                Else
                    item = m_frm.listViewDetalles.SelectedItems.Item(0)
                End If

                Dim oIdFichero As Object
                Dim sTipoFirma As String
                Dim sCertificado As String
                Dim sFechaFirma As String
                Dim sHashValor As String
                Dim sFirma As String
                Dim sProveedor As String
                Dim itemF As ListViewItem
                Dim oFechaVisado As String

                itemF = Me.m_frm.WinListViewFirmasArchivo.SelectedItems(0)

                oIdFichero = ObtenerValorAtributoEnListView(item, TipoAtributos.ArchivoIdArchivo)
                ' Signature columns are read by position: 0 provider, 1 signature type, 3
                ' certificate, 4 signing date, 5 hash, 6 signature. Column 2 is not read. Changing
                ' the column order of WinListViewFirmasArchivo means changing these indexes.
                sTipoFirma = itemF.SubItems(1).Text
                sCertificado = itemF.SubItems(3).Text
                sFechaFirma = itemF.SubItems(4).Text
                sHashValor = itemF.SubItems(5).Text
                sFirma = itemF.SubItems(6).Text
                sProveedor = itemF.SubItems(0).Text

                ' oFechaVisado is assigned only when the node's FechaVisado is not DBNull.
                ' Otherwise it stays Nothing, and the dialog receives Nothing for that date.
                If ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaVisado) IsNot DBNull.Value Then
                    oFechaVisado = ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaVisado)
                End If

                Dim objForm As FormEstructuraDocumentalDetalleFirmas
                ' The expediente text, the document id and the entry date come from the tree's
                ' selected node. The first subitem text of the details item is passed last. An
                ' empty string goes in the fourth position.
                objForm = New FormEstructuraDocumentalDetalleFirmas(oIdFichero, Me.m_frm.textBoxExpediente.Text, ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), "", ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaEntrada), oFechaVisado, sTipoFirma, sProveedor, sCertificado, sFechaFirma, sHashValor, sFirma, item.SubItems(0).Text)
                objForm.ShowDialog()
            End If
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an in-place rename of a tree node may start by setting e.CancelEdit. When
    ''' the selected node differs from the last remembered one, the edit is marked restricted and
    ''' the new node is remembered in m_tNodeUltimoNodoSeleccionado.
    ''' </summary>
    Friend Sub treeEstructura_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        Try
            Dim bEstaRestringido As Boolean
            Dim bEscrituraRestringida As Boolean = False
            Dim objEnviado As Object
            Dim tipoNodoo As TipoNodo
            Dim tipoEstructura As TiposEstructuras

            Dim nodoSeleccionado As TreeNode
            nodoSeleccionado = Me.m_frm.treeEstructura.SelectedNode


            'si el Nodo Seleccionado no es el ultimo que tenia el foco pongo a false el flag
            If Not nodoSeleccionado.Equals(Me.m_tNodeUltimoNodoSeleccionado) Then
                'si es otro NO intentará renombrarlo
                bEscrituraRestringida = True
                Me.m_tNodeUltimoNodoSeleccionado = nodoSeleccionado
            End If

            ' EnvioCompleto may be missing. Nothing, or a value that converts to False, both count
            ' as not sent.
            objEnviado = ObtenerValorAtributoEnNodo(e.Node, TipoAtributos.EnvioCompleto)
            tipoNodoo = CType(ObtenerValorAtributoEnNodo(e.Node, TipoAtributos.TipoNodo), TipoNodo)
            tipoEstructura = CType(ObtenerValorAtributoEnNodo(e.Node, TipoAtributos.EstructuraIdTipoEstructura), TiposEstructuras)
            'Si No Ha sido enviado
            If (objEnviado Is Nothing) OrElse (Not CBool(objEnviado)) Then

                ' For nodes not yet sent, folder, document and expediente nodes are restricted.
                ' Any other node type is restricted only when its structure type is Directorio. A
                ' sent node is always restricted.
                Select Case tipoNodoo
                    Case TipoNodo.Carpeta
                        bEstaRestringido = True
                    Case TipoNodo.Documento
                        bEstaRestringido = True
                    Case TipoNodo.Expediente
                        bEstaRestringido = True
                    Case Else
                        bEstaRestringido = tipoEstructura = TiposEstructuras.Directorio
                End Select

            Else
                bEstaRestringido = True

            End If
            'Cancelo la edición del texto.
            If bEstaRestringido = True Then
                bEscrituraRestringida = True
            End If

            bEscrituraRestringida = True
            e.CancelEdit = bEscrituraRestringida
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Builds a file-dialog filter from the tipos_archivos table as alternating description and
    ''' pattern parts joined by "|". For example, rows Word/.doc and PDF/.pdf give "Word
    ''' (*.doc)|*.doc|PDF (*.pdf)|*.pdf". An empty table gives an empty string.
    ''' </summary>
    Private Function sConstruirFiltroFicheros() As String

        Dim sbFiltro As StringBuilder
        Try
            sbFiltro = New StringBuilder

            For i As Integer = 0 To m_frm.m_dSetTipos.Tables("tipos_archivos").Rows.Count - 1
                ' The separator goes before every entry except the first, so the string never
                ' starts or ends with "|".
                If i > 0 Then
                    sbFiltro.Append("|")
                End If
                sbFiltro.Append(m_frm.m_dSetTipos.Tables("tipos_archivos").Rows(i).Item("nombre"))
                sbFiltro.Append(" (*")
                sbFiltro.Append(m_frm.m_dSetTipos.Tables("tipos_archivos").Rows(i).Item("extension"))
                sbFiltro.Append(")|*")
                sbFiltro.Append(m_frm.m_dSetTipos.Tables("tipos_archivos").Rows(i).Item("extension"))
            Next
        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sbFiltro.ToString
    End Function


    ''' <summary>
    ''' Opens the incidents form for the selected document node. The incident type passed in is not
    ''' used in the body. The code shown to the form joins the expediente text and the document id
    ''' with ", ", so expediente A1 and document 7 give "A1, 7".
    ''' </summary>
    Friend Sub MuestraIncidencias(ByVal iTipoIncidencias As ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias)

        Try

            Dim IncidenciaDocumento As FormIncidenciasDocumentoNuevo
            Dim nodoSeleccionado As TreeNode = Me.m_frm.treeEstructura.SelectedNode
            Dim sCodigoDocumento As String = m_frm.textBoxExpediente.Text & ", " & ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.IdDocumento)
            Dim itfDocumento As ComponentesDeServidor.Constantes.TiposFormatos = ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.Formato)
            Dim iTipoTituloDocumento As Integer
            ' A DBNull title type is skipped and iTipoTituloDocumento stays 0. The delegation
            ' value, by contrast, is read without a DBNull check.
            If ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) IsNot DBNull.Value Then
                iTipoTituloDocumento = ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.IdTipoTituloDocumento)
            End If
            Dim iDelegacion As Integer = ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.IdDelegacionTramite)

            IncidenciaDocumento = New FormIncidenciasDocumentoNuevo(Me.m_frm.m_iIdExpediente, ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), itfDocumento, iTipoTituloDocumento, iDelegacion)
            IncidenciaDocumento.CodigoDocumento = sCodigoDocumento

            ' The form is shown through the host form's OnFormShow with True. The remaining flow
            ' is left to that method.
            m_frm.OnFormShow(IncidenciaDocumento, True)

        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected document after confirmation and returns its id when the server reports
    ''' success (1). It returns 0, the Integer default, when the user declines, when an error code
    ''' is shown, or when an unlisted code such as -5 comes back.
    ''' </summary>
    Friend Function MenuDocumentoEliminar(ByVal sender As System.Object, ByVal e As System.EventArgs) As Integer

        Try

            Dim sPregunta As String = ResourcesPool.GetString("TextMessageEliminarDocumento")

            ' A node whose title type equals 219 gets a different confirmation text. The deletion
            ' steps that follow are the same for both texts.
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento) = 219 Then
                sPregunta = ResourcesPool.GetString("TextMessageEliminarEncargo")
            End If

            If WinMsgForm.ShowQuestion(sPregunta, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Dim Documento As New Documento
                Dim resultado As Integer

                m_frm.Cursor = Cursors.WaitCursor
                ' Refresh repaints the form so the wait cursor shows before the blocking server
                ' calls that follow.
                m_frm.Refresh()

                Dim iIdDocumento As Integer = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
                Dim dSetArchivos As New DataSet

                ' The physical file paths are read before BorrarDocumento runs. They are used only
                ' on success, to delete the files from disk.
                dSetArchivos = Documento.ObtenerRutasFicherosFisicos(m_frm.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.TiposBorrado.BorradoDeDocumento, iIdDocumento)

                ' Deleting without checks is offered only to the "userwebcall" user
                ' (case-insensitive) when TORNERA is on, or to holders of DocumentosAdmin
                ' when it is off. Declining the second question still deletes, with checks.
                If (SolteVan.ComponentesDeServidor.Constantes.TORNERA And EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") Or (Not ComponentesDeServidor.Constantes.TORNERA AndAlso PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)) Then
                    If WinMsgForm.ShowQuestion("¿Estás seguro de borrar el documento sin hacer comprobaciones haciendo uso de tu condición de administrador?", System.Windows.Forms.MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        resultado = Documento.BorrarDocumento(m_frm.m_iIdExpediente, iIdDocumento, True)
                    Else
                        resultado = Documento.BorrarDocumento(m_frm.m_iIdExpediente, iIdDocumento, False)
                    End If
                Else
                    resultado = Documento.BorrarDocumento(m_frm.m_iIdExpediente, iIdDocumento, False)
                End If
                ' With TORNERA set, a web service call runs after every delete attempt, whatever
                ' the result code. It passes the Documento type name, a method name, and the
                ' expediente and document ids. Any exception from this call is caught and dropped,
                ' so the result handling below still runs.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                    Dim mejoraServicioWebTortafen As New SolteVan.ComponentesDeServidor.RegistroDocumental.MejoraServicioWebTortafenRF.MejoraServicioWebTortafen
                    Dim exandidade As String
                    'This functions must be invoke
                    Try
                        exandidade = mejoraServicioWebTortafen.Ejecutar(GetType(Documento).Name, "GetPreviousSecuenciaDocumentoEnExpediente", -1, -1, New Object() {m_frm.m_iIdExpediente.ToString, iIdDocumento})
                    Catch ex As Exception

                    End Try
                End If


                ' Each known negative code shows its own resource message. The cursor is reset
                ' first so the message box does not show a wait cursor.
                If resultado = -1 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento1"))
                ElseIf resultado = -2 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento2"))
                ElseIf resultado = -3 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento3"))
                ElseIf resultado = -4 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextDocumentoExistenteEnServidor"))
                ElseIf resultado = -6 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento6"))
                ElseIf resultado = -9 Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextHayTrabajosCreadosapartirEncargo"))
                ElseIf resultado = 1 Then
                    Try
                        ' Physical deletion follows the database deletion that succeeded. Any
                        ' failure here is ignored, so the tree node is removed even if files
                        ' remain on disk.
                        Documento.BorrarDocumentosYCarpetasFisicos(dSetArchivos, m_frm.textBoxExpediente.Text.Trim, ComponentesDeServidor.RegistroDocumental.Constantes.TiposBorrado.BorradoDeDocumento, iIdDocumento, False)
                    Catch ex As Exception

                    End Try
                    'eliminamos el nodo
                    m_frm.treeEstructura.SelectedNode.Remove()
                    'seleccionamos el ultimo, restauramos campos de info y actualizamos la carpeta

                    If Me.m_frm.treeEstructura.Nodes(0).LastNode IsNot Nothing Then
                        ' After removal, the last child of the root becomes selected. When the
                        ' root has no children left, the root itself is selected, its
                        ' TipologiaTrabajo attribute is cleared to an empty string, its info panel
                        ' is redrawn and the content label and info link are hidden.
                        Me.m_frm.treeEstructura.SelectedNode = Me.m_frm.treeEstructura.Nodes(0).LastNode
                    Else
                        Me.m_frm.treeEstructura.SelectedNode = Me.m_frm.treeEstructura.Nodes(0)

                        Me.m_frm.AsignarAtributoANodo(Me.m_frm.treeEstructura.SelectedNode, "TipologiaTrabajo", TipoAtributos.TipologiaTrabajo, True, GetType(System.String), "")
                        DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
                        Me.m_frm.LabelContenido.Visible = False
                        Me.m_frm.WinLinkLabeInfo.Visible = False

                    End If
                    ' Assigning the function name sets the return value: the deleted document id.
                    MenuDocumentoEliminar = iIdDocumento
                    m_frm.Cursor = Cursors.Default
                End If

            End If

        Catch exGeneric As LogSavedException
            ' The cursor is reset in each Catch and again in Finally. The Finally reset alone
            ' already covers every exit path.
            m_frm.Cursor = Cursors.Default
            Throw exGeneric
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try

    End Function


    ''' <summary>
    ''' Opens the technical-data form for the selected node. It only acts on nodes whose TipoNodo
    ''' value is at or above Documento, so it depends on the numeric order of the TipoNodo enum.
    ''' </summary>
    Friend Sub MuestraDatosTecnicos()

        Try
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.Refresh()

            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) >= TipoNodo.Documento Then
                Dim DatoTecnicoDocumento As WinForm

                ' Nine attributes of the selected node, plus a final 0, go to IrADatosTecnicos.
                ' When it returns Nothing, no form is shown and the method ends quietly.
                DatoTecnicoDocumento = Utilidades.IrADatosTecnicos(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaEntrada), m_frm.m_iIdExpediente, ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), m_frm.textBoxExpediente.Text, ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoTrabajo), ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto), ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite), 0)
                If DatoTecnicoDocumento IsNot Nothing Then
                    m_frm.OnFormShow(DatoTecnicoDocumento, True)
                End If
            End If

        Catch exGeneric As LogSavedException
            Throw exGeneric
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try


    End Sub

#End Region

End Class
