Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports Generic.UtilityForms
Imports System.Runtime.CompilerServices
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumentalHelper
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports System.IO

Partial Public Class FormEstructuraDocumentalCode

#Region " Declaraciones "
#End Region


#Region " Drag and Drop "

    ''' <summary>
    ''' Drag and Drop en el treeview estructura
    ''' Carpetas del EDI
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="sender"></param>
    ''' <remarks>
    ''' Creación: 23-06-06
    ''' Modificación:
    ''' </remarks>
    Friend Function TreeEstructuraListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) As String

        Dim bSucess As Boolean
        Dim sRutaOrigenAnhadirFicheroRemoto As String = ""
        Dim sRutaDestino As String = ""
        Dim sRutaOrigenTemporal As String = ""
        Dim sRutaRemota As String = ""

        Try
            'Si trae Archivo con el control listview
            If e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection).ToString, False) Then

                Dim vistaArbol As Windows.Forms.TreeView = DirectCast(sender, Windows.Forms.TreeView)
                Dim p As System.Drawing.Point = vistaArbol.PointToClient(New System.Drawing.Point(e.X, e.Y))

                Dim destinationNode As TreeNode = vistaArbol.GetNodeAt(p)
                'Si soltamos sobre archivo me quedo con el padre 
                If ObtenerValorAtributoEnNodo(destinationNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                    destinationNode = destinationNode.Parent
                End If

                Dim selectedNode As TreeNode
                Dim listaElementos As ListView.SelectedListViewItemCollection = CType(e.Data.GetData(GetType(ListView.SelectedListViewItemCollection)), ListView.SelectedListViewItemCollection)
                For Each li As ListViewItem In listaElementos

                    selectedNode = New TreeNode(li.Text)
                    selectedNode.Tag = li


                    ' The fourth column holds the full path to add. Each item is sent alone, so it
                    ' leaves the list only when its own insert succeeded.
                    Dim rutaOriginAnhade As String = li.SubItems(3).Text
                    Dim rutafichero() As String
                    ReDim rutafichero(0)
                    rutafichero(0) = rutaOriginAnhade

                    '19jul2010 Aviso de si ya existe el fichero cuando se hace drag and drop
                    bSucess = InsertarArchivoDragDrop(destinationNode, rutafichero)

                    If bSucess Then
                        If m_frm.treeEstructura.SelectedNode Is destinationNode = False Then
                            m_frm.treeEstructura.SelectedNode = destinationNode
                        End If
                        li.Remove()
                        ' Header refresh errors are swallowed so they never stop the loop. With
                        ' "Name:" and 3 items left, the header reads "Name (3)".
                        Try
                            If m_frm.PanelGestorArchivos.Visible And m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                                m_frm.ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") + " (" + CType(m_frm.ListViewModoArchivos.Items.Count, String) & ")"
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
                DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
            ElseIf e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = False Then ' Trae Archivos del Gestor Documental
                Dim objControl As Object
                Dim nodeToDrop, nodeToInsert As TreeNode
                Dim sArchivos() As String
                objControl = CType(sender, MultiSelectTreeview)
                nodeToDrop = DirectCast(objControl, MultiSelectTreeview).SelectedNode  'targetnode
                sArchivos = CType(e.Data.GetData("FileDrop", False), String())
                bSucess = InsertarArchivoDragDrop(nodeToDrop, sArchivos)

                ' The ignore flag is cleared before the selection is reassigned, so the
                ' reassignment below is not ignored.
                m_frm.m_bIgnorarEvento = False

                m_frm.treeEstructura.SelectedNode = m_frm.treeEstructura.SelectedNode
                DesplegarInfoEstadoDeDocumentoODirectorioOFichero()

            Else

                Dim objControl As Object
                objControl = CType(sender, MultiSelectTreeview)
                Dim targetNode As TreeNode = DirectCast(objControl, MultiSelectTreeview).SelectedNode
                Dim DropNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)

                ' Outside studio mode a tree node drop moves the node and its server path. In
                ' studio mode the file is re-added from a temp copy and the old node is deleted.
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    'Hacemos una reasignación de la estructura del nodo del Dragdrop
                    bSucess = InsertarNodoDrag(DirectCast(objControl, MultiSelectTreeview).SelectedNode, targetNode, DropNode)
                    DesplegarInfoEstadoDeDocumentoODirectorioOFichero()


                Else
                    ' Refuses a drop onto the node itself, onto its own parent, or onto a sibling file.
                    ' A file move therefore always goes to a different folder.
                    If targetNode IsNot DropNode And targetNode IsNot DropNode.Parent And Not (targetNode.Parent Is DropNode.Parent And ObtenerValorAtributoEnNodo(targetNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Then
                        Dim sRutaFicheroOriginalTemporal As String
                        ' GUARDAMOS EN UNA RUTA TEMPORAL EL FICHERO SELECCIONADO PARA PODER INSATACIARLO EN LA RUTA ENVIO  
                        sRutaFicheroOriginalTemporal = Path.Combine(Application.StartupPath, "temp")
                        If Not Directory.Exists(sRutaFicheroOriginalTemporal) Then
                            IO.Directory.CreateDirectory(sRutaFicheroOriginalTemporal)
                        End If

                        ' The target file's folder is taken only after the guard above, which
                        ' compared the original target.
                        If ObtenerValorAtributoEnNodo(targetNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                            targetNode = targetNode.Parent
                        End If

                        ' For example, base "\\srv\docs" and stored "P1\Planos\a.pdf" give
                        ' "\\srv\docs\P1\Planos\a.pdf", copied to "<startup>\temp\a.pdf".
                        sRutaRemota = m_sRutaBaseServidor + "\" & ObtenerValorAtributoEnNodo(DropNode, TipoAtributos.ArchivoRutaServidor)

                        'se crea una ruta temporal del archivo cliente
                        sRutaOrigenTemporal = sRutaFicheroOriginalTemporal + "\" + Generic.ServiceComponents.IOUtils.GetFileNameFromPath(CStr(ObtenerValorAtributoEnNodo(DropNode, TipoAtributos.ArchivoRutaServidor)))

                        ' Overwrite is True, so an earlier temp copy with the same name is
                        ' replaced.
                        System.IO.File.Copy(sRutaRemota, sRutaOrigenTemporal, True)
                        sRutaOrigenAnhadirFicheroRemoto = sRutaOrigenTemporal

                        If bCompruebaEsPosibleAnhadirFichero(targetNode, sRutaOrigenAnhadirFicheroRemoto, sRutaOrigenTemporal, True, "") Then


                            Dim nuevoNodoHijo As TreeNode

                            '05nov2010 29022 Estructura Documental: Al arrastrar un archivo entre dos carpetas del mismo tipo con diferentes niveles de permisos, se eliminan los registros
                            m_frm.treeEstructura.BeginUpdate()



                            sRutaOrigenAnhadirFicheroRemoto = sRutaOrigenTemporal

                            ' The new node is built from the temp copy. The original is removed
                            ' only if a node came back, so a failed add leaves the source in
                            ' place.
                            nuevoNodoHijo = AniadirFichero(targetNode, sRutaOrigenAnhadirFicheroRemoto, sRutaOrigenTemporal, ComponentesDeServidor.Constantes.TiposAcciones.Agregar)

                            If Not nuevoNodoHijo Is Nothing Then
                                BorrarNodoFichero(DropNode)
                                bSucess = True
                                m_frm.treeEstructura.SelectedNode = nuevoNodoHijo
                                RepintaSeleccionados()

                            End If

                            m_frm.treeEstructura.EndUpdate()

                        End If
                        DesplegarInfoEstadoDeDocumentoODirectorioOFichero()

                    End If

                End If

            End If

            If bSucess Then
                If sRutaOrigenTemporal <> "" Then
                    ' Returns the temp path only when the studio move branch succeeded, "ok" for
                    ' any other success, and Nothing when nothing was added.
                    Return sRutaOrigenTemporal
                Else
                    Return "ok"
                End If
            End If

        Catch ex As LogSavedException
            ' Already logged further down, so it is passed on without logging again.
            Throw ex

        Catch ex As Exception
            ' Any other error is logged once here and replaced by LogSavedException, so callers up
            ' the chain do not log it a second time.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Inserta uno o varios ficheros en un directorio o carpeta
    ''' </summary>
    ''' <param name="oNodoTmp">TreeNode Padre donde se desea insertar el archivo</param>
    ''' <param name="s">Array con las rutas completas de los ficheros</param>
    ''' <returns>True o False dependiendo si ha habido error o no</returns>
    ''' <remarks></remarks>
    Private Function InsertarArchivoDragDrop(ByVal oNodoTmp As TreeNode, ByVal s() As String) As Boolean
        Dim iAccion As ComponentesDeServidor.Constantes.TiposAcciones
        Dim strMensaje As String
        Try


            iAccion = ComponentesDeServidor.Constantes.TiposAcciones.Agregar

            ' Dropping on a file asks whether to replace it. "No" adds the files to its folder
            ' instead.
            If ObtenerValorAtributoEnNodo(oNodoTmp, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                    strMensaje = "¿Quiere sustituir " & oNodoTmp.Text & " por los archivos seleccionados?."
                ElseIf Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Galician Then
                    strMensaje = "¿Quere sustituir " & oNodoTmp.Text & " polos arquivos seleccionados?."
                End If
                If Gui.Forms.WinMsgForm.ShowQuestion(strMensaje, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    iAccion = ComponentesDeServidor.Constantes.TiposAcciones.Sustituir
                Else
                    oNodoTmp = oNodoTmp.Parent
                End If
            End If

            If iAccion = ComponentesDeServidor.Constantes.TiposAcciones.Agregar Then
                '14jul2008 cambio propuesto
                Return AnhadirFichero_Click(s.Length, s, oNodoTmp)
            ElseIf iAccion = ComponentesDeServidor.Constantes.TiposAcciones.Sustituir Then
                ' Replacement is given only the file list, not oNodoTmp.
                Return SustituirFichero_Click(s.Length, s)
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Comprueba la extensión del los ficheros que se van a añadir por el evento drag and drop
    ''' </summary>
    ''' <param name="e">Evento de drag and drop</param>
    ''' <returns>Devuelve un valor que indica si todos los ficheros que se van a añadir tienen la misma extensión</returns>
    ''' <remarks>
    ''' Creado: 15/10/08
    ''' </remarks>
    Private Function ComprobarExtensionFicherosDragAnDrop(ByVal e As System.Windows.Forms.DragEventArgs) As Boolean
        ' True when there is no FileDrop data or every path's extension equals
        ' EXTENSION_FICHERO_PDF. A single other extension makes it False, and all paths are
        ' checked.
        Dim iIndex As Integer
        Dim bExtensionesValidas As Boolean = True
        Dim filePaths() As String
        Try
            filePaths = CType(e.Data.GetData("FileDrop", False), String())

            If filePaths IsNot Nothing Then
                For iIndex = 0 To filePaths.Length - 1
                    If Not Generic.ServiceComponents.IOUtils.GetFileExtension(filePaths(iIndex)) = EXTENSION_FICHERO_PDF Then
                        bExtensionesValidas = False
                    End If
                Next
            End If

            Return bExtensionesValidas

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Inserta un nodo carpeta en otra, crea la carpeta en servidor y actualiza la base de datos.
    ''' </summary>
    ''' <param name="SelectedNode">Variable utilizada para saber el número de ficheros seleccionados</param> 
    ''' <param name="targetnode">Nodo al que se quiere insertar el nodo padre movido</param>
    ''' <param name="DropNode">Nodo a mover</param>
    ''' <remarks>
    ''' Creado: n/d
    ''' Modificación: 11oct2012
    ''' Se modifico la condición para poder insertar carpetas en el estudio
    ''' </remarks>
    Private Function InsertarNodoDrag(ByVal SelectedNode As TreeNode, ByVal targetnode As TreeNode, ByVal DropNode As TreeNode) As Object

        Dim lngIdCarpetaPadreAntigua As Integer
        Dim strRutaRelativaOrigen As String
        Dim strRutaRelativaDestino As String
        Dim strRutaArchivoOrigen As String
        Dim strRutaArchivoDestino As String
        Dim strRutaArchivoOrigenAbsoluta As String
        Dim strRutaArchivoDestinoAbsoluta As String

        Dim bAccionInsertarMoverRealizada As Boolean

        Dim tmpNode As TreeNode
        Dim objEstructuraDocumental As New EstructuraDocumental

        Try


            'Si el destino se el nodo "EDI Vol0" o no es carpeta, no se hace nada
            If ((ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.Directorio AndAlso (ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing)) Or ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.Fichero Or ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.EnvioCompleto) = 1)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(SelectedNode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(SelectedNode, TipoAtributos.EnvioCompleto) = 1)) Then
                Dim iIndiceInicioDropTarget As Integer

                ' Remembers the dropped-on file's position so the moved node is inserted there in
                ' the file's folder.
                If ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                    iIndiceInicioDropTarget = targetnode.Index
                    targetnode = targetnode.Parent
                End If

                'Cogemos la ruta relativa de la carpeta padre de la de origen, si esta es la misma que la carpeta de destino, no hará nada
                If DropNode IsNot Nothing Then
                    ' The relative paths are compared before the clash checks and the copy, so a
                    ' same-folder drop skips both.
                    strRutaRelativaOrigen = DameRutaRelativaCompletaEnNodoDirectorio(DropNode.Parent)
                End If
                strRutaRelativaDestino = DameRutaRelativaCompletaEnNodoDirectorio(targetnode)

                'COMPROBAMOS QUE LA CARPETA QUE QUIERE MOVER NO TENGA ATRIBUTO DE COPIA.SI NO LO TIENE,SE PERMITE LA INSERCIÓN DEL NODO 
                If Not ObtenerValorAtributoEnNodo(DropNode, TipoAtributos.EstructuraIdEstructuraOriginal) > 0 _
                    OrElse targetnode Is DropNode.Parent Then

                    ' The replacement node shares DropNode's Tag object, so it keeps all stored
                    ' attributes when DropNode is removed below.
                    tmpNode = New TreeNode()
                    If DropNode IsNot Nothing Then
                        tmpNode.Text = DropNode.Text
                        tmpNode.Tag = DropNode.Tag
                    End If

                    ' Equal relative paths mean a reorder inside the same folder. No server file
                    ' is touched and the return value stays False even though the tree changed.
                    If strRutaRelativaOrigen <> strRutaRelativaDestino Then
                        If Not ComponentesDeServidor.Constantes.TORNERA Then
                            If m_frm.bModoHistorico Then
                                ' In historic mode the delivery-folder prefix and colons are
                                ' stripped so both relative paths match the stored server paths.
                                strRutaRelativaOrigen = strRutaRelativaOrigen.Replace(ResourcesPool.GetString("TextPrefijoCarpetasEntrega"), "").Replace(":", "")
                                strRutaRelativaDestino = strRutaRelativaDestino.Replace(ResourcesPool.GetString("TextPrefijoCarpetasEntrega"), "").Replace(":", "")
                            End If
                        End If

                        strRutaArchivoOrigen = ObtenerValorAtributoEnNodo(DropNode, TipoAtributos.ArchivoRutaServidor)


                        ' Wrapping both relative paths in backslashes matches whole path segments
                        ' only. For example, "P1\Memoria\a.pdf" with origin "Memoria" and
                        ' destination "Planos\Detalle" becomes "P1\Planos\Detalle\a.pdf".
                        strRutaArchivoDestino = strRutaArchivoOrigen.Replace("\" + strRutaRelativaOrigen + "\", "\" + strRutaRelativaDestino + "\")
                        strRutaArchivoOrigenAbsoluta = objEstructuraDocumental.DameRutaBaseEstructuraDocumental & "\" & strRutaArchivoOrigen
                        strRutaArchivoDestinoAbsoluta = objEstructuraDocumental.DameRutaBaseEstructuraDocumental() & "\" & strRutaArchivoDestino

                        ' 19sep2008 tarea 14168 - Si se inserta una carpeta comprobar que no exista un archivo con el mismo nombre en la carpeta destino
                        If ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.Directorio _
                            AndAlso ComprobarExistenciaFicheroEnDirectorio(targetnode, DropNode.Text) Then
                            Gui.Forms.WinMsgForm.ShowError(Generic.ServiceComponents.IOUtils.GetFileNameFromPath(DropNode.Text) & ": " & ResourcesPool.GetString(KEY_TEXTO_ERROR_FICHERO_EXISTENTE) & targetnode.Text)
                            Exit Function
                        End If

                        ' 15oct2009 tarea 17476
                        ' 19sep2008 tarea 14168 - Si se inserta una carpeta comprobar que no exista un archivo con el mismo nombre en la carpeta destino
                        If ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal _
                            AndAlso ComprobarExistenciaFicheroEnDirectorio(targetnode.Parent, DropNode.Text) Then
                            Gui.Forms.WinMsgForm.ShowError(Generic.ServiceComponents.IOUtils.GetFileNameFromPath(DropNode.Text) & ": " & ResourcesPool.GetString(KEY_TEXTO_ERROR_FICHERO_EXISTENTE) & targetnode.Parent.Text)
                            Exit Function
                        End If

                        ' The copy is made before the tree or the database change, so a failed
                        ' copy aborts with both still pointing at the source.
                        If objEstructuraDocumental.ExisteArchivoEnEstructuraDocumental(strRutaArchivoOrigen) Then
                            Try
                                objEstructuraDocumental.CopiarArchivoEnEstructuraDocumental(strRutaArchivoOrigen, strRutaArchivoDestino, False)
                                bAccionInsertarMoverRealizada = True
                            Catch ex As Exception
                                Gui.Forms.WinMsgForm.ShowError("No se pudo mover el archivo. Compruebe que no se encuentra abierto el archivo " & strRutaArchivoOrigenAbsoluta)
                                Throw New LogSavedException
                            End Try
                        Else
                            Gui.Forms.WinMsgForm.ShowError("No existe el archivo " & ObtenerValorAtributoEnNodo(tmpNode, TipoAtributos.ArchivoRutaServidor))
                            Throw New LogSavedException
                        End If
                    End If

                    Dim oNodoPadreOrigen As TreeNode = DropNode.Parent
                    DropNode.Remove()

                    If Not targetnode Is Nothing Then
                        m_frm.treeEstructura.BeginUpdate()

                        ' tmpNode was just created and has no parent yet, so this always takes the
                        ' Insert branch: at the dropped-on file's index, or at index 0 (first
                        ' child) when the drop was on a folder.
                        If targetnode Is tmpNode.Parent Then
                            targetnode.Nodes.Add(tmpNode)
                        Else
                            targetnode.Nodes.Insert(iIndiceInicioDropTarget, tmpNode)
                        End If
                        m_frm.treeEstructura.EndUpdate()
                        ' Order numbers are reassigned in the folder that received the node.
                        ReasignarOrdenCarpeta(tmpNode.Parent)
                        ReasignarOrdenCarpeta(oNodoPadreOrigen)

                        'Si tenemos que actualizar la ruta del archivo lo hacemos
                        If strRutaRelativaOrigen <> strRutaRelativaDestino Then
                            ' These attributes must be written before
                            ' ReemplazaCarpetaEnEstructuraArchivo below, because that call reads
                            ' EstructuraIdEstructuraPadre and EstructuraIdDocumentacion back from
                            ' tmpNode.
                            AsignarAtributoANodo(tmpNode, "ArchivoRutacliente", TipoAtributos.ArchivoRutaCliente, False, GetType(String), strRutaArchivoDestinoAbsoluta)
                            AsignarAtributoANodo(tmpNode, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), strRutaArchivoDestino)
                            AsignarAtributoANodo(tmpNode, "EstructuraIdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, False, GetType(String), ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.EstructuraIdDocumentacion))
                            AsignarAtributoANodo(tmpNode, "EstructuraIdEstructuraPAdre", TipoAtributos.EstructuraIdEstructuraPadre, False, GetType(String), ObtenerValorAtributoEnNodo(targetnode, TipoAtributos.EstructuraIdEstructura))

                            objEstructuraDocumental.ReemplazaCarpetaEnEstructuraArchivo(Nothing, ObtenerValorAtributoEnNodo(tmpNode, TipoAtributos.EstructuraIdEstructura), ObtenerValorAtributoEnNodo(tmpNode, TipoAtributos.EstructuraIdEstructuraPadre), ObtenerValorAtributoEnNodo(tmpNode, TipoAtributos.EstructuraIdDocumentacion), "\" & strRutaRelativaOrigen & "\", "\" & strRutaRelativaDestino & "\", EstadoDeUsuario.UsuarioConectado, False)

                            ' The source is deleted only after the copy and the database update,
                            ' so a failure before this point leaves the file in both places rather
                            ' than in neither. Errors here are ignored so a locked source does not
                            ' undo a finished move.
                            Try
                                'Si se mueve el archivo con memoria física, se está dejando el archivo origen almacenado en la estructura documental
                                objEstructuraDocumental.EliminarArchivo(strRutaArchivoOrigenAbsoluta)
                            Catch ex As Exception
                            End Try

                        End If

                        ' A same-folder reorder only marks the structure as changed, and not in
                        ' historic mode.
                        If strRutaRelativaOrigen = strRutaRelativaDestino Then
                            If Not m_frm.bModoHistorico Then
                                m_frm.m_bCambiosEstructuraDocumental = True
                            End If
                        End If

                    End If

                    ComprobarFirmaRequeridaCompletaArchivosDedocumento(tmpNode)
                    tmpNode.EnsureVisible()

                    m_frm.treeEstructura.SelectedNode = tmpNode

                    RepintaSeleccionados()
                Else

                    ' A copy node may not change folder. Selection goes back to the dragged node.
                    Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCambiarCarpetaArchivosConsolidadosNoPermitido"))

                    m_frm.treeEstructura.SelectedNode = DropNode
                End If
            End If

            Return bAccionInsertarMoverRealizada

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            objEstructuraDocumental = Nothing
        End Try

    End Function

    ''' <summary>
    ''' A partir de un nodo padre devuelve el valor de su nodo directorio, si este es de primer o segundo nivel, formando una ruta relaitva a partir del directorio de entrega
    ''' Si el nodo pasado no es una directorio, previamente se toma su nodo padre
    ''' </summary>
    ''' <param name="oNode"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Creación: 06nov2010
    ''' </remarks>
    Private Function DameRutaRelativaCompletaEnNodoDirectorio(ByVal oNode As TreeNode) As String
        Try 'Si el hijo pasado es un directorio de fase temporal le asignamos su nodo padre
            If ObtenerValorAtributoEnNodo(oNode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                oNode = oNode.Parent
            End If

            'Si el nodo es un directorio, formamos la ruta con su texto y el de sus nodos padre directorio
            If ObtenerValorAtributoEnNodo(oNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                ' Builds up to three directory levels from the node upward. For example, Carpeta
                ' "Proyecto" > Directorio "Planos" gives "Proyecto\Planos", and "A" > "B" > "C"
                ' gives "A\B\C". Deeper levels are not included, and a non-directory returns
                ' Nothing.
                DameRutaRelativaCompletaEnNodoDirectorio = oNode.Text
                'Concatenamos la carpeta de segundo nivel con el texto de la de primer nivel
                If ObtenerValorAtributoEnNodo(oNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio _
                    Or ObtenerValorAtributoEnNodo(oNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Carpeta Then

                    DameRutaRelativaCompletaEnNodoDirectorio = oNode.Parent.Text & "\" & oNode.Text

                    ' A third level is added only when the grandparent is a Directorio. A Carpeta
                    ' counts only as the second level.
                    If ObtenerValorAtributoEnNodo(oNode.Parent.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                        DameRutaRelativaCompletaEnNodoDirectorio = oNode.Parent.Parent.Text & "\" & oNode.Parent.Text & "\" & oNode.Text
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    
    ''' <summary>
    ''' Comprueba que los nodos seleccionados cumplen las condiciones para poder ser movidos:
    ''' que tengan el mismo padre 
    ''' que tengan el mismo color (si están marcados como añadidos, modificados o eliminados se 
    ''' pueden mover o no, dependiendo de las condiciones para mover un nodo)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Creado: (Hace muchos) n/d
    ''' Modificado 10mar2010 tarea 17130: Añadir botón “Eliminar” en la estructura documental
    ''' </remarks>
    Friend Function ComprobarMultiSeleccion() As Byte
        'Si las condiciones son diferentes, se borran del multiselect y no se hace nada.
        'Si son iguales se dejan seleccionados
        '10/08/06
        '0: Todo Bien
        '1: Colores diferentes
        '2: Padres distintos
        Try
            ' Returns 0 when the selection is kept, 1 for a different colour, node type or
            ' non-file node, and 2 for a different parent or phase. Each node is compared with the
            ' first selected one.
            Dim oColor As Object
            Dim iEstructuraidEstructuraPadre As Integer
            Dim iFase As Integer
            Dim oTipoNodo As TipoNodo
            Dim i As Integer
            If m_frm.treeEstructura.SelectedNodes IsNot Nothing Then
                If m_frm.treeEstructura.SelectedNodes.Count > 0 Then
                    oColor = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(0), TipoAtributos.ForeColor)   'Color color
                    ' A null parent id on the first node leaves the comparison value at 0.
                    If Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(0), TipoAtributos.EstructuraIdEstructuraPadre) Is DBNull.Value Then
                        iEstructuraidEstructuraPadre = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(0), TipoAtributos.EstructuraIdEstructuraPadre)    'Etapa padre
                    End If
                    iFase = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(0), TipoAtributos.EstructuraIdFase)  'Fase
                    oTipoNodo = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(0), TipoAtributos.TipoNodo) 'Tiponodo
                    'Chequeamos que todo esté ok
                    If m_frm.treeEstructura.SelectedNodes.Count > 1 Then
                        ' In thematic or historic mode multi-selection is not allowed. Only the
                        ' first selected node is dropped per call, and the result stays 0.
                        If (m_frm.bModoVistatematica Or m_frm.bModoHistorico) Then
                            For i = 0 To m_frm.treeEstructura.SelectedNodes.Count - 1
                                m_frm.treeEstructura.RemoveNodeInSelectedNodes(m_frm.treeEstructura.SelectedNodes(i))
                                If i > 0 Then
                                    m_frm.treeEstructura.SelectedNodeInSelectedNodes = m_frm.treeEstructura.SelectedNodes(i - 1)
                                End If
                                Exit For
                            Next
                        Else
                            For i = 0 To m_frm.treeEstructura.SelectedNodes.Count - 1
                                ' Only files may be multi-selected. Any other node type, including
                                ' the first one, is dropped with result 1.
                                If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(i), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                                    'Si tenemos varios archivos, comprobamos que todos estén en la misma carpeta
                                    If Not oColor.Equals(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(i), TipoAtributos.ForeColor)) Then   '1. Si el color del nodo i no es igual al anterior,se eliminan del multiselect
                                        ComprobarMultiSeleccion = 1
                                        ' Only the first mismatch is removed per call because of
                                        ' the Exit For. Focus moves to the previous node, whose
                                        ' index is still valid after the removal at i.
                                        m_frm.treeEstructura.RemoveNodeInSelectedNodes(m_frm.treeEstructura.SelectedNodes(i))
                                        If i > 0 Then
                                            m_frm.treeEstructura.SelectedNodeInSelectedNodes = m_frm.treeEstructura.SelectedNodes(i - 1)
                                        End If
                                        Exit For
                                    End If
                                    If Not oTipoNodo = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(i), TipoAtributos.TipoNodo) Then  '2.Si el TipoNodo del nodo i no es igual al anterior,se eliminan del multiselect
                                        ComprobarMultiSeleccion = 1
                                        m_frm.treeEstructura.RemoveNodeInSelectedNodes(m_frm.treeEstructura.SelectedNodes(i))
                                        If i > 0 Then
                                            m_frm.treeEstructura.SelectedNodeInSelectedNodes = m_frm.treeEstructura.SelectedNodes(i - 1)
                                        End If
                                        Exit For
                                    End If
                                    If Not iEstructuraidEstructuraPadre = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(i), TipoAtributos.EstructuraIdEstructuraPadre) _
                                        OrElse Not iFase = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNodes(i), TipoAtributos.EstructuraIdFase) Then
                                        ComprobarMultiSeleccion = 2
                                        m_frm.treeEstructura.RemoveNodeInSelectedNodes(m_frm.treeEstructura.SelectedNodes(i))
                                        If i > 0 Then
                                            m_frm.treeEstructura.SelectedNodeInSelectedNodes = m_frm.treeEstructura.SelectedNodes(i - 1)
                                        End If
                                        Exit For
                                    End If
                                Else

                                    ComprobarMultiSeleccion = 1
                                    m_frm.treeEstructura.RemoveNodeInSelectedNodes(m_frm.treeEstructura.SelectedNodes(i))
                                    If i > 0 Then
                                        m_frm.treeEstructura.SelectedNodeInSelectedNodes = m_frm.treeEstructura.SelectedNodes(i - 1)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function

#End Region


End Class
