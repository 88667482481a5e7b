' Maintains the form's document-structure tree. It downloads a thematic structure into a section
' node the first time it is needed, then removes empty sections and directories along with any
' ancestors left empty. It also clears the children of the branch or section that matches a given
' branch type and id, and adds file nodes that inherit heritable attributes from their parent and
' carry upload, type, order and signature attributes. Node state lives in attribute collections
' that are read with ObtenerValorAtributoEnNodo and written with AsignarAtributoANodo. The pruning
' routines walk the TreeView recursively and save the next sibling before recursing, because the
' visited node may be removed. Every method passes LogSavedException through and turns any other
' exception into a remote log entry followed by a new LogSavedException.
Imports System.Xml
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports System.Data.SqlClient
Imports System.Collections
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Averigua si tiene que descargarse o no 
    ''' Cuando se expande por primera vez y obtiene la estructura temática
    ''' Una vez traida ya se encarga el bCargaEstructuraTemrática
    ''' </summary>
    Friend Sub DescargaDocTematicoSiNecesario(ByVal oNodoSeccion As TreeNode, ByVal iIdRama As Integer, ByVal iIdSeccion As Integer, ByVal iIdAgrupacion As Integer, ByVal iIdVersion As Integer)

        Dim dSetEstructura As DataSet
        Dim oEstDoc As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

        Try
            ' The fetch, pruning, expansion and repaint all happen only while the node's
            ' RamaDescargada attribute is False; otherwise the call does nothing.
            If m_frm.ObtenerValorAtributoEnNodo(oNodoSeccion, TipoAtributos.RamaDescargada) = False Then
                oEstDoc = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                dSetEstructura = oEstDoc.DameEstructuraTematica(iIdRama, iIdSeccion, iIdAgrupacion, _
                                                                iIdVersion)

                If dSetEstructura IsNot Nothing Then
                    ' A Nothing DataSet skips insertion, but the pruning, expansion and repaint
                    ' below still run.
                    Me.InsertarEstructuraEnDocumento(dSetEstructura, oNodoSeccion)
                End If

                ' Pruning starts at the first root node and covers the whole tree, not just the
                ' new section. A pruning failure only shows a message, so the node is still
                ' expanded and repainted.
                Try
                    Me.bBorrarRamasAgrupacionesSeccionesSinArchivos(m_frm.treeEstructura.Nodes.Item(0))
                Catch ex As Exception
                    WinMsgForm.ShowMsg("Non foi posible excluir as seccións que non teñen pdfs")
                End Try
                oNodoSeccion.Expand()
                Me.RepintaSeleccionados()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oEstDoc = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Recursively removes section or directory nodes that have no children, then removes their
    ''' parent and grandparent if those become empty. The only Boolean it ever returns is True,
    ''' because the base case returns True and the loop only copies the results of recursive calls;
    ''' real failures leave as exceptions.
    ''' </summary>
    Private Function bBorrarRamasAgrupacionesSeccionesSinArchivos(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Try
            Dim bContinuar As Boolean = True
            Dim tNodo As TreeNode
            Dim tNodoSiguiente As TreeNode
            Dim iTipoNodo As Integer

            bContinuar = True
            iTipoNodo = Me.ObtenerValorAtributoEnNodo(tNodeSeleccionado, _
                                                      TipoAtributos.TipoNodo)
            ' A childless section or directory has no files under it. This branch reads
            ' Parent.Parent, so a matching node on the first or second level would throw here, and
            ' that exception ends up logged as a LogSavedException.
            If (iTipoNodo = TipoNodo.Seccion Or iTipoNodo = TipoNodo.Directorio) AndAlso tNodeSeleccionado.Nodes.Count = 0 Then 'si no tiene hijo no tiene pdf
                ' Both ancestors are saved before Remove, because a removed node no longer has a
                ' Parent.
                Dim nodoRama As TreeNode = tNodeSeleccionado.Parent.Parent
                Dim nodoAgrupacion As TreeNode = tNodeSeleccionado.Parent
                tNodeSeleccionado.Remove()

                'hay que eliminar el padre si no tienen hijos
                If nodoAgrupacion.Nodes.Count = 0 Then
                    ' The parent is removed only when this removal emptied it. The grandparent
                    ' check below then sees the tree after that removal, so a chain section →
                    ' grouping → branch with a single path collapses completely.
                    nodoAgrupacion.Remove()
                End If
                'hay que eliminar el abuelo si no tiene hijos
                If nodoRama.Nodes.Count = 0 Then
                    nodoRama.Remove()
                End If

            Else
                ' The loop condition uses the type of the first child, read once here and never
                ' updated. If the first child is a file, none of the children are visited;
                ' otherwise every child is visited, whatever its own type.
                tNodo = tNodeSeleccionado.FirstNode
                iTipoNodo = Me.ObtenerValorAtributoEnNodo(tNodo, _
                                                          TipoAtributos.TipoNodo)
                While bContinuar AndAlso Not tNodo Is Nothing AndAlso Not iTipoNodo = TipoNodo.Fichero
                    ' The next sibling is saved before recursing, because the recursive call may
                    ' remove the current node, and a removed node no longer gives its NextNode.
                    tNodoSiguiente = tNodo
                    tNodo = tNodo.NextNode
                    bContinuar = Me.bBorrarRamasAgrupacionesSeccionesSinArchivos(tNodoSiguiente)
                End While

            End If
            Return bContinuar
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Removes childless directories anywhere below the given node, and also removes the immediate
    ''' parent when that parent is a directory left empty. It looks only one level up, and like the
    ''' function above it returns True unless an exception is thrown.
    ''' </summary>
    Private Function EliminarDirectoriosSinArchivos(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Try
            Dim bContinuar As Boolean = True
            Dim tNodo As TreeNode, tNodoSiguiente As TreeNode
            Dim iTipoNodo As Integer

            bContinuar = True
            iTipoNodo = ObtenerValorAtributoEnNodo(tNodeSeleccionado, _
                                                   TipoAtributos.TipoNodo)
            'Si es un directorio sin nodos hijos, lo eliminamos
            If iTipoNodo = TipoNodo.Directorio AndAlso tNodeSeleccionado.Nodes.Count = 0 Then
                ' The parent is saved before removal and checked only once. A grandparent
                ' directory emptied by this step stays in the tree during this pass.
                Dim tNodoPadre As TreeNode = tNodeSeleccionado.Parent

                tNodeSeleccionado.Remove()
                'Miramos si el padre es un directorio para eliminarlo si no tiene hijos
                If ObtenerValorAtributoEnNodo(tNodoPadre, TipoAtributos.TipoNodo) = _
                                TipoNodo.Directorio Then
                    If tNodoPadre.Nodes.Count = 0 Then
                        tNodoPadre.Remove()
                    End If
                End If

            Else
                ' Unlike the section pruning above, every child is recursed into regardless of the
                ' first child's type. File nodes fall through to this loop, find no children and
                ' return True.
                tNodo = tNodeSeleccionado.FirstNode
                While bContinuar AndAlso Not tNodo Is Nothing
                    tNodoSiguiente = tNodo
                    tNodo = tNodo.NextNode
                    bContinuar = EliminarDirectoriosSinArchivos(tNodoSiguiente)
                End While

            End If
            Return bContinuar
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Searches depth-first for the node whose EstructuraIdTipoRama and EstructuraIdRama both match
    ''' the arguments, and deletes all of that node's children while keeping the node itself. When
    ''' the branch type is 3 only a Seccion node qualifies; for any other type only a Rama node
    ''' does.
    ''' </summary>
    Private Function EliminarDirectoriosDeSeccionesConTipoDeRama(ByVal tNodeSeleccionado As TreeNode, ByVal iIdtipoRama As Integer, _
                                                      ByVal iIdRama As Integer) As Boolean
        Try
            Dim bContinuar As Boolean = True
            Dim tNodo As TreeNode, tNodoSiguiente As TreeNode
            Dim iTipoNodo As Integer

            bContinuar = True
            iTipoNodo = ObtenerValorAtributoEnNodo(tNodeSeleccionado, _
                                                   TipoAtributos.TipoNodo)
            'Si es una sección con el tipo de rama obtenido tenemos que borrar sus hijos
            'si no es documentación asociada borramos los hijos
            'si es documentación asociada borramos las secciones
            If CBool(iIdtipoRama = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdTipoRama) And _
                     iIdRama = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdRama)) AndAlso _
               ((iIdtipoRama <> 3 AndAlso iTipoNodo = TipoNodo.Rama) OrElse (iIdtipoRama = 3 AndAlso iTipoNodo = TipoNodo.Seccion)) Then

                ' Example: with type 3 and branch 7, a Seccion whose attributes are 3 and 7 is
                ' emptied here. A Rama carrying the same ids does not match, so the search
                ' descends into it. The two attribute comparisons use And, not AndAlso, so both
                ' attributes are read every time.
                If tNodeSeleccionado.Nodes.Count > 0 Then
                    tNodo = tNodeSeleccionado.Nodes(0)
                    ' The next sibling is saved before Remove, so the loop keeps walking the
                    ' original child list.
                    While Not tNodo Is Nothing
                        tNodoSiguiente = tNodo
                        tNodo = tNodo.NextNode
                        tNodoSiguiente.Remove()
                    End While
                End If

            Else
                ' A node that does not match is searched further. A matched node's removed
                ' children are not, so nested matches under it are never visited.
                tNodo = tNodeSeleccionado.FirstNode
                While bContinuar AndAlso Not tNodo Is Nothing

                    tNodoSiguiente = tNodo
                    tNodo = tNodo.NextNode
                    bContinuar = EliminarDirectoriosDeSeccionesConTipoDeRama(tNodoSiguiente, iIdtipoRama, iIdRama)

                End While
            End If
            Return bContinuar
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' The menu item shares its behaviour with the checkbox handler by calling it directly.
    ''' </summary>
    Friend Sub m_MenuExpandirContraer_Click()
        Try
            chkExpandir_CheckedChanged()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try

    End Sub

    Friend Sub chkExpandir_CheckedChanged()

        Try
            ' Unchecking does not collapse anything here. Both states reset the selection to the
            ' root and refresh the list view and context menu.
            If m_frm.chkExpandir.Checked Then
                Me.ExpandirNodos(m_frm.treeEstructura.Nodes(0))
            End If
            m_frm.treeEstructura.SelectedNode = m_frm.treeEstructura.Nodes(0)
            Me.ActualizarListView()
            Me.ActualizarItemsMenuCtxt()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Sub

    Private Sub InsertarEstructuraEnDocumento(ByVal dSetEstructura As DataSet, ByVal oNodo As TreeNode)
        Dim bEstructuraCreada As Boolean

        Try
            ' EstructuraCreada is True only with more than one row. For example, a single row
            ' gives False but is still inserted below, and zero rows gives False with no
            ' insertion. A missing "EstructuraDocumental" table throws and is logged.
            bEstructuraCreada = dSetEstructura.Tables("EstructuraDocumental").Rows.Count > 1
            Me.AsignarAtributoANodo(oNodo, _
                                    "EstructuraCreada", _
                                    TipoAtributos.EstructuraCreada, _
                                    False, _
                                    GetType(Boolean), _
                                    bEstructuraCreada)
            If dSetEstructura.Tables("EstructuraDocumental").Rows.Count > 0 Then
                Me.InsertarEstructuraEnNodo(dSetEstructura, _
                                            oNodo)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub


    Private Function AniadirFichero(ByVal oNodoSeleccionado As TreeNode, _
                                    ByVal sNombreFileInsertar As String, _
                                    ByVal sNombreFileOrigen As String, _
                                    ByVal iIdTipoAccion As TiposAcciones) As TreeNode
        Dim oNodoHijo As TreeNode
        Dim objAtributo As New AtributoEstructuraDocumental()
        Dim colAtributos As Hashtable
        Dim objAtributoHijo As AtributoEstructuraDocumental
        Dim enumEnumeradorHashTable As IDictionaryEnumerator
        Dim cteTORTAFEN As SolteVan.EvlaRex.Seguridad.CertificadoTORTAFEN
        Dim iIdTipoArchivo As Integer
        Dim bFirma As Boolean

        Try
            ' For Agregar the file becomes the last child of the selected node. For any other
            ' action it is inserted into the selected node's parent at the selected node's index,
            ' which puts it immediately before the selected node.
            If Not iIdTipoAccion = TiposAcciones.Agregar Then

                ' DOCUMENTACION ASOCIADA A LA SECCION Y DOCUMENTACIÓN TEMÁTICA (Secciones y directorios)
                oNodoHijo = oNodoSeleccionado.Parent.Nodes.Insert(oNodoSeleccionado.Index, _
                                                                  Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sNombreFileInsertar))
            Else
                ' CARGA INICIAL LEYENDOD EL XML
                oNodoHijo = oNodoSeleccionado.Nodes.Add(Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sNombreFileInsertar))
                oNodoHijo.Text = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sNombreFileInsertar)
            End If

            'Tratamiento para pasar los atributos del padre si procede
            If iIdTipoAccion = TiposAcciones.Agregar Then
                'Genera la estructura de carga inicial
                colAtributos = oNodoSeleccionado.Tag
            Else
                'Añade un directorio u otro fichero seleccionado
                colAtributos = oNodoSeleccionado.Parent.Tag
            End If

            ' The attributes are inherited from whichever node becomes the new node's parent: the
            ' selected node for Agregar, otherwise the selected node's parent. Only entries marked
            ' Heredable are copied, and a Tag of Nothing copies none.
            If Not colAtributos Is Nothing Then
                enumEnumeradorHashTable = colAtributos.GetEnumerator()
                enumEnumeradorHashTable.Reset()
                While enumEnumeradorHashTable.MoveNext()
                    objAtributoHijo = colAtributos.Item(enumEnumeradorHashTable.Key)
                    If objAtributoHijo.Heredable Then AsignarAtributoANodo(objAtributoHijo, oNodoHijo)
                End While
            End If

            'Si lo estamos leyendo del XML tratamiento como fichero
            If iIdTipoAccion = TiposAcciones.Agregar Then AsignarAtributoANodo(oNodoHijo, "EstructuraDocumentalIdEstructura", TipoAtributos.EstructuraIdEstructura, _
                                                                                         False, GetType(Integer), Nothing)

            ' For Agregar the structure id was just set to Nothing above, so the file counts as
            ' having no server-side identity yet.
            AsignarAtributoANodo(oNodoHijo, "RutaFichero", TipoAtributos.ArchivoRutaCliente, _
                                 False, GetType(String), sNombreFileOrigen)

            ' The upload flag is False only for Eliminar; Agregar and every other action mark the
            ' file for upload.
            If Not iIdTipoAccion = TiposAcciones.Eliminar Then
                AsignarAtributoANodo(oNodoHijo, "SubirAServidor", TipoAtributos.ArchivoSubirAServidor, _
                                 False, GetType(Boolean), True)

            Else
                AsignarAtributoANodo(oNodoHijo, "SubirAServidor", TipoAtributos.ArchivoSubirAServidor, _
                                  False, GetType(Boolean), False)
            End If

            ' The current value of m_iContadorNodos is the client-side file id. The counter is
            ' incremented after the type lookup, so each file added through here gets a distinct
            ' id.
            AsignarAtributoANodo(oNodoHijo, "IdFicheroCliente", TipoAtributos.ArchivoIdCliente, _
                                 False, GetType(Integer), m_iContadorNodos)

            ' PONEMOS EL ID_TIPO_ARCHIVO RECOGIDO DEL FORMULARIO
            For iIdTipoArchivo = 0 To m_frm.m_dSetTipos.Tables("TIPOS_Archivos").Rows.Count - 1
                If m_frm.m_dSetTipos.Tables("TIPOS_Archivos").Rows(iIdTipoArchivo).Item("Extension") = Generic.ServiceComponents.IOUtils.GetFileExtension(sNombreFileOrigen) Then
                    AsignarAtributoANodo(oNodoHijo, _
                                         "ArchivoTipo", _
                                         TipoAtributos.ArchivoTipo, _
                                         False, _
                                         GetType(Integer), _
                                         m_frm.m_dSetTipos.Tables("TIPOS_Archivos").Rows(iIdTipoArchivo)("TIPOS_ARCHIVOS.id_tipo_archivo"))

                End If
            Next

            m_iContadorNodos += 1
            AsignarAtributoANodo(oNodoHijo, "TipoDeNodo", TipoAtributos.TipoNodo, _
                                 False, GetType(TipoNodo), TipoNodo.Fichero)
            AsignarAtributoANodo(oNodoHijo, "IdTipoEstructura", TipoAtributos.EstructuraIdTipoEstructura, False, GetType(ComponentesDeServidor.RegistroDocumental.TiposEstructuras), ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Fichero)
            AsignarAtributoANodo(oNodoHijo, "FechaInicial", TipoAtributos.EstructuraFechaInicial, False, GetType(Date), Now)

            'Pongo aquí la comprobación para poder incluir la firma
            '------------------------------
            bFirma = False
            ' bFirma becomes True only when the parent has a documentary group id and
            ' GetFuncionesCarpeta returns zero rows for it.
            If Not ObtenerValorAtributoEnNodo(oNodoHijo.Parent, TipoAtributos.EstructuraIdGrupoDocumental).IsNothing Then
                bFirma = IIf(GetFuncionesCarpeta(ObtenerValorAtributoEnNodo(oNodoHijo.Parent, TipoAtributos.EstructuraIdGrupoDocumental).Value, _
                                             ObtenerValorAtributoEnNodo(oNodoHijo.Parent, TipoAtributos.EstructuraIdDocumentacion), _
                                             False).Rows.Count = 0, True, False)
            End If

            ' When bFirma is True, any failure while reading signature information from the file
            ' is ignored and the file is still added. Otherwise such a failure leaves this
            ' function as a logged LogSavedException.
            If bFirma Then
                Try
                    AnadirInformacionDeFirmaANodoArchivoDesdeArchivo(oNodoHijo, sNombreFileOrigen)
                Catch ex As Exception

                End Try
            Else
                AnadirInformacionDeFirmaANodoArchivoDesdeArchivo(oNodoHijo, sNombreFileOrigen)
            End If
            ' This check runs after the signature data has been attached, so its result reflects
            ' whatever signature information was found.
            AsignarAtributoANodo(oNodoHijo, "FirmaRequeridaCompletada", TipoAtributos.FirmaRequeridaCompletada, False, GetType(Boolean), ComprobarFirmaRequeridaCompletaArchivo(oNodoHijo))

            'FIN: Pongo aquí la comprobación para poder incluir la firma
            oNodoHijo.ForeColor = m_colorNodoFichero

            'Ponemos el orden en función del nodo
            AsignarAtributoANodo(oNodoHijo, "Orden", TipoAtributos.Orden, False, GetType(Integer), oNodoHijo.Index + 1)
            ' Orden, set just above, is 1-based: a node placed at index 2 gets Orden 3. It records
            ' the position at insertion time only.
            AsignarAtributoANodo(oNodoHijo, "IdTipoAccion", TipoAtributos.IdTipoAccion, _
                                 False, GetType(Integer), iIdTipoAccion)
            AsignarAtributoANodo(oNodoHijo, "Forecolor", TipoAtributos.ForeColor, False, GetType(Color()), m_colorNodoNormal)
            AsignarAtributoANodo(oNodoHijo, "EstatusTraza", TipoAtributos.EstatusTraza, False, GetType(ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Anhadida)


            'si es un fichero y estamos en una fase temporal añadimos el id de la fase, hay que hacerlo
            'al añadir porque en el xml ya llevan el idfase.
            If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                ' The phase id comes from the selected node, which is not necessarily the new
                ' node's parent when the action is not Agregar.
                AsignarAtributoANodo(oNodoHijo, "IdFase", TipoAtributos.EstructuraIdFase, False, GetType(Integer), _
                                     ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdFase))
            End If


            Me.PonIconoSegunNodo(oNodoHijo)

            ' The selected node is expanded and the list view refreshed, so the new file is
            ' visible straight away.
            Me.ExpandirNodos(oNodoSeleccionado)
            Me.ActualizarListView()
            Return oNodoHijo
        Catch ex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' The cursor is reset on every exit path, so a caller that set a wait cursor before
            ' calling never leaves it stuck.
            m_frm.Cursor = Cursors.Default
            cteTORTAFEN = Nothing
        End Try

    End Function

End Class
