' Lets a document-structure tree form replace selected file nodes with new files and assimilate
' files listed in a file list view into their destination folders. SustituirFichero_Click checks
' that every new name can be added next to the first selected node. It then adds one node per
' file, copies structure ids and action rows from the selection onto each new node, and finally
' deletes the selected nodes. MostrarAsimilacionArchivos shows a confirmation dialog over the list
' view's files, rebinds the list view to the confirmed table, and sends each selected item with a
' destination folder through AnhadirFichero_Click. Every method works on the shared m_frm form
' (its tree, list view, cursor and change flag). Unexpected errors are written once to the remote
' log and turned into LogSavedException, while already logged ones pass through.
Imports Gui.Forms
Imports Generic.Resources

Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Arquitectos

Imports Generic
Imports Generic.Log
Imports Generic.Log.Client

Imports SolteVan.EvlaRex.InformesEImpresion

Partial Public Class FormEstructuraDocumentalCode

#Region " Sección de declaraciones "

    ' Formulario (vista) board de la clase (lógica de la vista)

#End Region


#Region " Métodos y Funciones "

    ''' <summary>
    ''' Copies the child texts of oNodoDirectorio into an array, sorts a list copy and writes the
    ''' unsorted and sorted lists to the console; the tree nodes themselves are left in their
    ''' original order. For children "b","a" it prints "   b   a" and then "   a   b".
    ''' </summary>
    Private Sub ReordenarNodos(ByVal oNodoDirectorio As TreeNode)
        Dim arrArray() As String
        ' The array is sized to the child count; with no children ReDim(-1) gives an empty array
        ' and both listings print nothing.
        ReDim arrArray(oNodoDirectorio.Nodes.Count - 1)

        Try
            For iContador As Integer = 0 To oNodoDirectorio.Nodes.Count - 1
                arrArray(iContador) = oNodoDirectorio.Nodes(iContador).Text
            Next

            ' The unsorted list is displayed.
            Dim ListaNodos As New List(Of String)
            ListaNodos.AddRange(arrArray)
            Console.WriteLine("List in unsorted order: ")
            For Each Nodo As String In ListaNodos
                Console.Write("   {0}", Nodo)
            Next
            Console.WriteLine(ControlChars.CrLf)

            ' The list is sorted and displayed.
            ListaNodos.Sort()
            Console.WriteLine("List in sorted order: ")
            For Each Nodo As String In ListaNodos
                Console.Write("   {0}", Nodo)
            Next
            Console.WriteLine()
        Catch ex_Saved As LogSavedException
            ' An exception already saved in the remote log is rethrown unchanged so it is not
            ' logged twice; any other exception is logged here and replaced by a
            ' LogSavedException, which does not carry the original exception.
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            Throw ex_Saved
        Catch ex As Exception
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block restores the default cursor on every exit path, success included.
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns the form-wide m_bCambiosEstructuraDocumental flag, not a local result, so it can be
    ''' True from earlier edits even when this call changed nothing. It needs at least one selected
    ''' tree node, because SelectedNodes(0) is read without a check.
    ''' </summary>
    Friend Function SustituirFichero_Click(ByVal iNumFileNames As Integer, _
                            ByVal sFileNames() As String) As Boolean

        Dim oNodoProcedenciaFichero As TreeNode 'nodo arrastrado
        Dim oNodoFichero As TreeNode 'nodo añadido

        Dim arrArray As Array
        Dim sFichero As String

        Dim iNodo As Integer
        Dim iContadorFichero As Integer
        Dim dtDatosAccionesEstructura As DataTable
        Dim dRow As DataRow
        Dim bProcesar As Boolean = True
        Dim iCarpetaOriginal As Integer
        Dim arCarpetasOrigen() As String
        Dim oCacheBDCliente As CacheBDCliente
        Dim iNumero As Integer
        Dim arSelectedNodes() As String
        Dim i As Integer
        Dim exOrden As Exception
        Dim oNodoSeleccionado As TreeNode
        Dim oNodoPadre As TreeNode
        Dim oNodoProcedenciaFicheroHijo As TreeNode

        Dim dtEstructuraDestino As DataTable
        Dim sNombreFichero As String
        Dim iFicherosPosibles As Integer

        Try
            'Xprobamos si el directorio destino contiene ya un fichero con el mismo nombre

            ReDim Preserve arSelectedNodes(m_frm.treeEstructura.SelectedNodes.Count - 1)

            ' Collects the texts of all selected nodes in selection order.
            For i = 0 To m_frm.treeEstructura.SelectedNodes.Count - 1
                arSelectedNodes(i) = m_frm.treeEstructura.SelectedNodes(i).Text
            Next

            ' The first selected node is the reference: its parent is the folder the names are
            ' checked against, and its attributes are copied to each new node.
            oNodoSeleccionado = m_frm.treeEstructura.SelectedNodes(0)
            dtEstructuraDestino = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosAccionesEstructura), DataTable)

            ' Each incoming name is checked against the reference node's parent, passing the
            ' reference node's text; iFicherosPosibles counts the names that pass.
            For Each sFichero In sFileNames
                sNombreFichero = sFichero
                If bCompruebaEsPosibleAnhadirFichero(oNodoSeleccionado.Parent, sNombreFichero, sFichero, False, oNodoSeleccionado.Text) Then
                    m_frm.Refresh()
                    iFicherosPosibles += 1
                End If
            Next

            ' All or nothing: with 3 names of which only 2 pass, no node is added, and the method
            ' only refreshes the tree and returns the flag.
            If iNumFileNames = iFicherosPosibles Then
                oNodoProcedenciaFichero = oNodoSeleccionado
                ' oNodoPadre is set only when the reference node's parent is a temporary-phase
                ' directory; otherwise it stays Nothing.
                If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                    oNodoPadre = oNodoSeleccionado.Parent 'carperta destino
                End If

                ' Climbs from the reference node through its parents to the nearest node, itself
                ' included, whose TipoNodo is Directorio.
                While Not m_frm.ObtenerValorAtributoEnNodo(oNodoProcedenciaFichero, TipoAtributos.TipoNodo) = TipoNodo.Directorio
                    oNodoProcedenciaFichero = oNodoProcedenciaFichero.Parent
                End While

                ' Searches that folder for a node whose EstructuraIdEstructuraOriginal is 0.
                oNodoProcedenciaFicheroHijo = BuscarNodoPorAtributo(oNodoProcedenciaFichero, TipoAtributos.EstructuraIdEstructuraOriginal, 0, True)

                If bProcesar Then
                    ' Sized to the selection count here, but it is resized to the action-row count
                    ' for each file below.
                    ReDim Preserve arCarpetasOrigen(m_frm.treeEstructura.SelectedNodes.Count - 1)

                    Try
                        ' Files are processed in ascending order when OrdenAscendente succeeds; if
                        ' it throws, the caller's order is used and processing continues.
                        arrArray = OrdenAscendente(sFileNames)
                    Catch exOrden
                        arrArray = sFileNames
                    End Try

                    For Each sFichero In arrArray

                        iNodo += 1

                        sNombreFichero = sFichero

                        ' Creates the node for this file from the reference node with the
                        ' Sustituir action; the attributes set next overwrite its bookkeeping.
                        oNodoFichero = AniadirFichero(oNodoSeleccionado, sNombreFichero, sFichero, ComponentesDeServidor.Constantes.TiposAcciones.Sustituir)

                        ' New nodes start as not imported (0) and inherit the original and parent
                        ' structure ids from the reference node. The stored IdTipoAccion is
                        ' Agregar even though AniadirFichero received Sustituir.
                        AsignarAtributoANodo(oNodoFichero, _
                            "ImportadaVersionProcedencia", TipoAtributos.ImportadaVersionProcedencia, False, _
                            GetType(Byte), 0)

                        AsignarAtributoANodo(oNodoFichero, _
                            "EstructuraIdEstructuraOriginal", TipoAtributos.EstructuraIdEstructuraOriginal, False, _
                            GetType(Integer), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginal))

                        AsignarAtributoANodo(oNodoFichero, _
                           "IdTipoAccion", TipoAtributos.IdTipoAccion, False, _
                           GetType(String), ComponentesDeServidor.Constantes.TiposAcciones.Agregar)

                        AsignarAtributoANodo(oNodoFichero, _
                            "EstructuraIdEstructuraPadre", TipoAtributos.EstructuraIdEstructuraPadre, False, _
                            GetType(Integer), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraPadre))

                        ' A fresh action table is built for every file, so rows never carry over
                        ' from one new node to the next.
                        dtDatosAccionesEstructura = CrearTablaDatosAccionesNodoFichero()

                        ' If the reference node was imported (value 1), this is assimilation: the
                        ' reference node's own id becomes
                        ' EstructuraIdEstructuraOriginalEnEntregaActual, and one Agregar row is
                        ' added per selected node.
                        If ObtenerValorAtributoEnNodo( _
                            oNodoSeleccionado, TipoAtributos.ImportadaVersionProcedencia) _
                                = 1 Then
                            ' Asimilando
                            AsignarAtributoANodo(oNodoFichero, _
                                "EstructuraIdEstructuraOriginalEnEntregaActual", TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual, False, _
                                GetType(Integer), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructura))

                            ' This loop reuses oNodoSeleccionado as its variable, so afterwards it
                            ' holds the last selected node until it is set back to
                            ' SelectedNodes(0) once this file's branch ends.
                            For Each oNodoSeleccionado In m_frm.treeEstructura.SelectedNodes
                                ' Each row ties the new node's id and text to one selected node's
                                ' text, id, original id and server path, with no end date.
                                AniadirFilaEnTablaDatosAccionesEstructura(dtDatosAccionesEstructura, _
                                    ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.EstructuraIdEstructura), _
                                    oNodoFichero.Text, _
                                    oNodoSeleccionado.Text, _
                                    ComponentesDeServidor.Constantes.TiposAcciones.Agregar, _
                                    ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructura), _
                                    ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginal), _
                                    Nothing, ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoRutaServidor))
                            Next

                            AsignarAtributoANodo(oNodoFichero, _
                                "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, False, _
                                GetType(DataTable), dtDatosAccionesEstructura)

                        Else
                            ' For a non-imported reference node the new node inherits its
                            ' EstructuraIdEstructuraOriginalEnEntregaActual, and the action rows
                            ' already stored on the selected nodes are merged.
                            AsignarAtributoANodo(oNodoFichero, _
                                "EstructuraIdEstructuraOriginalEnEntregaActual", TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual, False, _
                                GetType(Integer), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual))

                            ' Selected nodes without a DatosAccionesEstructura table add nothing,
                            ' so the merged table can stay empty.
                            For Each oNodoSeleccionado In m_frm.treeEstructura.SelectedNodes
                                dtEstructuraDestino = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosAccionesEstructura), DataTable)

                                If Not dtEstructuraDestino Is Nothing Then

                                    For Each dRow In dtEstructuraDestino.Rows
                                        ' A row is added only if no row with the same
                                        ' id_estructura and id_estructura_anterior pair exists
                                        ' yet. If two selected nodes both carry (10, 5), one row
                                        ' results. The values are concatenated into the filter
                                        ' text unquoted, so they are expected to be numeric.
                                        If dtDatosAccionesEstructura.Select("id_estructura=" & dRow("id_estructura") & " And id_estructura_anterior=" & dRow("id_estructura_anterior")).GetLength(0) = 0 Then
                                            AniadirFilaEnTablaDatosAccionesEstructura(dtDatosAccionesEstructura, _
                                            dRow("id_estructura"), _
                                            dRow("titulo"), _
                                            dRow("titulo_anterior"), _
                                            ComponentesDeServidor.Constantes.TiposAcciones.Agregar, _
                                            dRow("id_estructura_anterior"), _
                                            dRow("id_estructura_original"), _
                                            IIf(dRow("Fecha_Final") Is DBNull.Value, Nothing, dRow("Fecha_Final")), dRow("Ruta_Anterior"))
                                        End If
                                    Next
                                End If
                            Next

                            AsignarAtributoANodo(oNodoFichero, _
                                "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, False, _
                                GetType(DataTable), dtDatosAccionesEstructura)

                            ' After the loop, oNodoSeleccionado holds the last selected node, so
                            ' only that node is marked Agregar here.
                            AsignarAtributoANodo(oNodoSeleccionado, _
                                "IdTipoAccion", TipoAtributos.IdTipoAccion, False, _
                                GetType(String), ComponentesDeServidor.Constantes.TiposAcciones.Agregar)
                        End If

                        ' Restores the reference node for the next file, because both inner loops
                        ' reuse this variable.
                        oNodoSeleccionado = m_frm.treeEstructura.SelectedNodes(0)

                        ' With action rows, the new node is marked as replacing: it gets the
                        ' replacing color, Sustituida status and the list of previous structure
                        ' ids. With zero rows it gets the normal color and Anhadida status.
                        If dtDatosAccionesEstructura.Rows.Count > 0 Then
                            ' The array is resized to exactly the row count, e.g. 3 rows give
                            ' indices 0 to 2, each filled with that row's id_estructura_anterior.
                            ReDim Preserve arCarpetasOrigen(dtDatosAccionesEstructura.Rows.Count - 1)
                            iCarpetaOriginal = 0

                            For Each dRow In dtDatosAccionesEstructura.Rows
                                arCarpetasOrigen(iCarpetaOriginal) = dRow("id_estructura_anterior")
                                iCarpetaOriginal += 1
                            Next

                            AsignarAtributoANodo(oNodoFichero, "EstructurasIdsEstructurasAnteriores", TipoAtributos.EstructurasIdsEstructurasAnteriores, False, GetType(String), arCarpetasOrigen)
                            oNodoFichero.ForeColor = m_colorNodoEstructuraSustituyendoImportada
                            AsignarAtributoANodo(oNodoFichero, "Forecolor", TipoAtributos.ForeColor, False, GetType(Color()), m_colorNodoEstructuraSustituyendoImportada)
                            AsignarAtributoANodo(oNodoFichero, "EstatusTraza", TipoAtributos.EstatusTraza, False, GetType(ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Sustituida)
                        Else
                            oNodoFichero.ForeColor = m_colorNodoNormal
                            AsignarAtributoANodo(oNodoFichero, "Forecolor", TipoAtributos.ForeColor, False, GetType(Color()), m_colorNodoNormal)
                            AsignarAtributoANodo(oNodoFichero, "EstatusTraza", TipoAtributos.EstatusTraza, False, GetType(ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Anhadida)
                        End If

                        iContadorFichero += 1

                        ' Lets the form repaint and handle pending messages between files, so a
                        ' long batch keeps the window responsive.
                        Application.DoEvents()

                        ' The form-wide change flag is raised once a file has been added; it is
                        ' what the method returns.
                        m_frm.m_bCambiosEstructuraDocumental = True
                    Next

                    ' oNodoFichero is still Nothing only if no file was processed, and then the
                    ' selection is left untouched.
                    If Not oNodoFichero Is Nothing Then
                        iNumero = m_frm.treeEstructura.SelectedNodes.Count

                        If iNumero > 0 Then
                            i = 1
                            oNodoSeleccionado = m_frm.treeEstructura.SelectedNodes(0)

                            While i <= iNumero
                                ' Deletes the selected nodes from the last index to the first;
                                ' with 3 selected it visits indices 2, 1 and 0, so any shrinking
                                ' of SelectedNodes by a deletion leaves the lower indices still
                                ' pointing at unvisited nodes.
                                oNodoSeleccionado = m_frm.treeEstructura.SelectedNodes(iNumero - i)
                                BorrarNodoFichero(oNodoSeleccionado)
                                i = i + 1
                            End While

                        End If

                        ' The last node added becomes the tree's selection.
                        m_frm.treeEstructura.SelectedNode = oNodoFichero

                    End If

                End If
            End If

            ' The tree is refreshed whether or not any file was processed.
            m_frm.treeEstructura.Refresh()

            Return m_frm.m_bCambiosEstructuraDocumental
        Catch ex_Saved As LogSavedException
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            Throw ex_Saved
        Catch ex As Exception
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            oCacheBDCliente = Nothing
        End Try
    End Function

  
#Region " Gestión de asimilación de archivos "

    '''<summary>
    ''' Muestra el formulario de confirmación de incorporación de archivos con los archivos del listview de archivos e incorpora
    ''' los archivos seleccionados en sus carpetas destino.
    ''' </summary>
    ''' <B>Fecha de creación: </B>07/05/2009
    ''' <B>Fecha de modificación: </B>21/03/2013
    ''' <returns>True si se incorporó algún archivo</returns>
    Friend Function MostrarAsimilacionArchivos() As Boolean
        Dim oFormEstructuraDocumentalConfirmacionIncorporacionArchivos As FormEstructuraDocumentalConfirmacionIncorporacionArchivos
        Dim bSeAniadioFichero As Boolean
        Dim dTableArchivos As New DataTable
        Dim iContador As Integer
        Dim dRowFichero As DataRow
        Dim oListViewItem As ListViewItem
        Dim iId_Documento As Integer
        Dim bCambios As Boolean
        Dim oNodoSeleccionado As TreeNode
        Dim oNodoCarpetaOriginal As TreeNode
        Dim oNodoCarpetaDestino As TreeNode
        Dim oNodoTitulo As TreeNode

        Try

            ' Uses a wait cursor while building the file table; the Finally block restores the
            ' default cursor and ends the tree update on every exit.
            m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor

            oNodoSeleccionado = m_frm.treeEstructura.SelectedNode

            'Añadimos al dataTable de archivos los archivos seleccionados en el listview de archivos
            'que representa la carpeta origen de la que se quieren asimilar archivos
            dTableArchivos.TableName = "Archivos"
            ' The table mirrors list view sub-items 0 to 3 (name, last modified, path, full path)
            ' and is handed to the confirmation dialog.
            dTableArchivos.Columns.Add("Nombre_Archivo", Type.GetType("System.String"))
            dTableArchivos.Columns.Add("Ult. Mod.", Type.GetType("System.DateTime"))
            dTableArchivos.Columns.Add("ruta", Type.GetType("System.String"))
            dTableArchivos.Columns.Add("rutacompleta", Type.GetType("System.String"))
            For iContador = 0 To m_frm.ListViewModoArchivos.Items.Count - 1
                dRowFichero = dTableArchivos.NewRow
                ' DataRow column lookup ignores case when names are unique, so "Nombre_archivo"
                ' reaches the Nombre_Archivo column.
                dRowFichero("Nombre_archivo") = m_frm.ListViewModoArchivos.Items(iContador).SubItems(0).Text
                dRowFichero("Ult. Mod.") = m_frm.ListViewModoArchivos.Items(iContador).SubItems(1).Text
                dRowFichero("ruta") = m_frm.ListViewModoArchivos.Items(iContador).SubItems(2).Text
                ' La ruta desde el servidor puede no coincidir con el id estructura
                dRowFichero("rutacompleta") = m_frm.ListViewModoArchivos.Items(iContador).SubItems(3).Text
                dTableArchivos.Rows.Add(dRowFichero)
            Next

            ' The selected node's document id is used to find, from the tree root, the node whose
            ' text is passed to the dialog; the same search is repeated later to get the folder
            ' that is expanded.
            iId_Documento = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento)
            oNodoTitulo = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.IdDocumento, iId_Documento)

            ' The dialog receives that node's text, the expediente id, the document ids, the file
            ' table, and the selected node's structure id, title and documentation id.
            oFormEstructuraDocumentalConfirmacionIncorporacionArchivos = New FormEstructuraDocumentalConfirmacionIncorporacionArchivos(oNodoTitulo.Text, m_frm.m_iIdExpediente, _
            ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento), dTableArchivos, _
            ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructura), ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraTitulo), _
            ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion))

            ' Localizes the dialog with the shared resource manager before it is shown.
            oFormEstructuraDocumentalConfirmacionIncorporacionArchivos.ChangeLanguage(ResourcesPool.Manager)

            ' CASO 3510:
            oFormEstructuraDocumentalConfirmacionIncorporacionArchivos.ChangeColor()

            ' Only OK continues; on cancel nothing changes and the method returns False.
            If oFormEstructuraDocumentalConfirmacionIncorporacionArchivos.ShowDialog() = Windows.Forms.DialogResult.OK Then
                m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor

                ' The list view is rebound to the dialog's table, which supplies the columns 4 to
                ' 6 read below.
                m_frm.ListViewModoArchivos.Bind(oFormEstructuraDocumentalConfirmacionIncorporacionArchivos.dTableArchivos)
                ' The header shows the item count, e.g. 12 items give the resource text with its
                ' colons removed followed by " (12)".
                m_frm.ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") _
                & " (" & m_frm.ListViewModoArchivos.Items.Count & ")"



                ' Se marcan los archivos sin carpeta destino
                For Each oListViewItem In m_frm.ListViewModoArchivos.Items
                    ' Every item first gets the last trace image, which marks a file as not yet
                    ' handled.
                    oListViewItem.ImageIndex = oArrayRecursosImagenesTraza.Length - 1
                Next

                Me.EstablecerAnchoColumnasListViewArchivos()

                ' dataTable de archivos que se van a incorporar/sustituir en una carpeta destino
                '(caso default) no hay
                m_frm.ListViewModoArchivos.Columns(4).Width = 0
                ' Columns 4 to 6 stay in the list view for their values but are hidden by zero
                ' width.
                m_frm.ListViewModoArchivos.Columns(5).Width = 0
                m_frm.ListViewModoArchivos.Columns(6).Width = 0

                'Si ya tuvieran el estado traza marcada como sustituída/incorporada/etc la borramos y ponemos la de archivo no tratado
                For Each oListViewItem In m_frm.ListViewModoArchivos.Items
                    ' Items whose column 5 holds a value other than "" and "0" get the not-handled
                    ' image again; those that also have column 4 filled are selected and
                    ' highlighted, and these selected items are the ones processed below.
                    If oListViewItem.SubItems(5).Text <> "" AndAlso oListViewItem.SubItems(5).Text <> "0" Then
                        oListViewItem.ImageIndex = oArrayRecursosImagenesTraza.Length - 1
                        If oListViewItem.SubItems(4).Text <> "" Then
                            oListViewItem.Selected = True
                            oListViewItem.BackColor = SystemColors.Highlight
                            oListViewItem.ForeColor = SystemColors.HighlightText
                        End If
                    End If
                Next

                ' With no item selected, no file is added and the method returns False.
                If m_frm.ListViewModoArchivos.SelectedItems.Count > 0 Then

                    oNodoCarpetaOriginal = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.IdDocumento, iId_Documento)

                    ' Tengo que seleccionar el título porque si no no coge el nodo carpeta que ha seleccionado del expand.
                    m_frm.treeEstructura.SelectedNode = oNodoCarpetaOriginal

                    ' The folder is expanded before its descendants are searched and the files are
                    ' added.
                    oNodoCarpetaOriginal.ExpandAll()

                    For Each oListViewItem In m_frm.ListViewModoArchivos.SelectedItems
                        ' Items whose column 5 is "0" have no destination and are just deselected.
                        If oListViewItem.SubItems(5).Text <> "0" Then

                            'Buscamos la carpeta destino del archivo comparando dos id_estructura
                            oNodoCarpetaDestino = m_frm.BuscarNodoPorAtributo(oNodoCarpetaOriginal, TipoAtributos.EstructuraIdDocumentacion, oListViewItem.SubItems(5).Text)

                            ' The destination is the descendant of the folder whose
                            ' EstructuraIdDocumentacion equals column 5; without one, an error
                            ' naming the column 6 folder is shown and the item is kept.
                            If Not oNodoCarpetaDestino Is Nothing Then

                                ' Adds the single file from the item's full path (column 3) into
                                ' the destination folder.
                                bSeAniadioFichero = AnhadirFichero_Click(1, New String() {oListViewItem.SubItems(3).Text}, oNodoCarpetaDestino)

                                ' A successful add removes the item from the list and marks the
                                ' result as changed; a refused one only loses its highlight and
                                ' selection.
                                If bSeAniadioFichero Then
                                    ' The wait cursor is set again for the following items.
                                    m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
                                    bCambios = True
                                    oListViewItem.Remove()

                                Else
                                    oListViewItem.BackColor = SystemColors.Control
                                    oListViewItem.ForeColor = SystemColors.ControlText
                                    oListViewItem.Selected = False
                                End If

                                Try
                                    ' Refreshes the header count after each item; any error here
                                    ' is ignored so the remaining items are still processed.
                                    If m_frm.PanelGestorArchivos.Visible And m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                                        m_frm.ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") _
                                        & " (" & m_frm.ListViewModoArchivos.Items.Count & ")"
                                    End If
                                Catch ex1 As Exception
                                End Try

                            Else
                                WinMsgForm.ShowError("Carpeta " & oListViewItem.SubItems(6).Text & " inexistente en " & oNodoCarpetaOriginal.Text)

                            End If
                        Else
                            oListViewItem.Selected = False
                        End If
                    Next ' Each oListViewItem In ...

                End If
                m_frm.Cursor = System.Windows.Forms.Cursors.Default
            End If

            ' True once any file was added during this call.
            Return bCambios
        Catch ex_Saved As LogSavedException
            Throw ex_Saved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
            m_frm.treeEstructura.EndUpdate()
        End Try

    End Function


    Private Function InsertarArchivosEnCarpetasDestinoAsimilacion(ByVal iIdDocumento As Integer, ByVal dTableArchivos As DataTable) As Boolean

        Dim dvArchivos As New DataView(dTableArchivos)
        Dim dRowFila As DataRowView

        Dim oNodoCarpetaOriginal As TreeNode
        Dim oNodoCarpetaDestino As TreeNode

        Try

        Catch ex_Saved As LogSavedException
            ' Exceptions already written to the remote log are rethrown unchanged; others are
            ' logged once and replaced by LogSavedException.
            Throw ex_Saved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            m_frm.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Function

#End Region

#End Region

End Class
