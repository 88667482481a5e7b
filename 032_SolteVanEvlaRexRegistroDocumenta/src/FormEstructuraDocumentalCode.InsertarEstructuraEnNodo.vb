' Fills a Windows Forms TreeView with a document structure held in a DataSet, one level per call.
' InsertarEstructuraEnNodo reads the attributes stored on a node, filters the EstructuraDocumental
' table to that node's children, and adds a child node for each row. It tags each child with
' attributes and then calls itself on that child, so the tree is built depth-first. Which rows are
' shown and where they hang depends on shared form state: m_frm.bModoHistorico,
' m_frm.bModoVistatematica and the trace flag m_bActivarTraza. ColoreaCarpeta recolours an
' existing folder node from its stored attributes, and FormatearTextoEntregaHistorico turns a
' numeric delivery title into display text, each logging unexpected errors once and rethrowing
' them as LogSavedException.
#Region " Imports "

Option Explicit On

Imports Generic.Log
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica


Imports Syncfusion.GridHelperClasses
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.UtilityForms

Imports Generic
Imports Generic.Security
Imports Generic.Resources
Imports Generic.ServiceComponents

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports System.Data.SqlClient


#End Region


Partial Public Class FormEstructuraDocumentalCode

#Region " Variables privadas de la clase "


#End Region

#Region " Atributos "

    'Esta variable servirá en un principio para activar trazas. Para activar trazas cambiar la siguiente 
    'variable
    'Pasará a ser una opción del formulario 

    'Colores estructura documental

    'Al colorear las carpetas teniendo en cuenta si los ficheros han sido entregados o no, hemos creado un colores para los directorios carpeta que no haga falta entregar

    'La Propiedad siguiente se utiliza para contar los nodos que se añade al arbol en InsertaEstructuraEnNodo. De momento se utiliza para verificar
    'que se añaden todos los nodos


#End Region


#Region " Métodos Privados "


    ''' <summary>
    ''' Adds the children of oNodo from dSetEstructura and recurses into each one. The caller passes
    ''' the node whose subtree is to be filled. A node without an EstructuraIdEstructura value is
    ''' treated as the top level. The same DataSet is passed down unchanged, each added node's
    ''' attributes become the filter keys for the next level, and every added node increments
    ''' m_iContadorNodos.
    ''' </summary>
    Private Sub InsertarEstructuraEnNodo(ByVal dSetEstructura As DataSet, _
                                         ByVal oNodo As System.Windows.Forms.TreeNode)


        Dim oDataView As DataView

        Dim oDataViewFases As DataView

        Dim sfiltro As String

        Dim i As Integer

        Dim j As Integer

        Dim oTipoNodo As TipoNodo

        Dim newNode As TreeNode

        ' Set only when an Entrega row is attached under restore-action nodes. Being non-Nothing
        ' later tells the method that the file attributes were already added there. It is reset to
        ' Nothing for each row that is added.
        Dim newNodeAccionName As TreeNode

        'Como es lento el tratamiento del treview.Para evitar el Treeview.beginupdate y el endupdate utilizamos un filtro en el dataview de estructura y un control en el procedimiento de refresco del frente

        Dim dbModoHistorico As Boolean

        ' Server component created only in the Entrega branch to fetch restore actions, and
        ' released in Finally.
        Dim oEstructuraesDocumental As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

        Try

            ' Read once per call. The historical flag decides both which rows pass and whether the
            ' top level is collapsed to a single delivery.
            dbModoHistorico = m_frm.bModoHistorico

            Dim idEstructura As Object

            idEstructura = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)

            Dim ivalor As Object

            ivalor = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion)

            Dim itipodoc As Object

            itipodoc = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdTipoTituloDocumento)

            Dim btrtematica As Boolean

            ' Builds the RowFilter. btrtematica marks the top level of the current view: it is
            ' True when the node has no structure id (hierarchical view) or no documentation id
            ' (thematic view), and it turns on the root-only rules below.
            If Not m_frm.bModoVistatematica Then 'Vista jerarquica por estructura

                sfiltro = "id_estructura_padre"

                If idEstructura Is Nothing Then
                    sfiltro = sfiltro & " Is null"
                    btrtematica = True
                Else
                    ' For idEstructura 42 the filter becomes id_estructura_padre = 42, selecting
                    ' only the direct children.
                    sfiltro = sfiltro & " = " & CInt(idEstructura)
                    btrtematica = False
                End If

            Else 'Vista temática

                If ivalor Is Nothing Then
                    ' At the thematic top level, every row that has a documentation id qualifies,
                    ' whatever its parent.
                    sfiltro = "id_documentacion Is  Not null  "
                    btrtematica = True
                Else
                    sfiltro = "id_estructura_padre"
                    sfiltro = sfiltro & " = " & CInt(idEstructura)
                    btrtematica = False
                End If

            End If

            If m_bActivarTraza Then
                oDataViewFases = New DataView(dSetEstructura.Tables("TpFases"))
                oDataViewFases.RowFilter = sfiltro
            End If

            ' A new DataView is created on each call, so the filter and sort set at one recursion
            ' level do not disturb the views that callers higher up are still iterating.
            oDataView = New DataView(dSetEstructura.Tables("EstructuraDocumental"))
            oDataView.RowFilter = sfiltro

            'Si utilizamos el filtro en la estructura el iremos añadiendo la estructura en el orden de los números de entrega.Inicialmente vamos del más actual al último
            '08/07/201- Traza. En todas las entregas toda la estructura ya viene ordenada de más actual a más antiguo por entrega.
            If m_bActivarTraza Then
                ' Sorting is applied only in trace mode and below the top level; otherwise rows
                ' keep the table order. In historical mode, rows with the highest
                ' importada_version_procedencia come first, then by orden and fecha_inicial.
                If Not idEstructura Is Nothing Then
                    If Not m_frm.bModoHistorico Then
                        oDataView.Sort = "orden,fecha_inicial"
                    Else
                        oDataView.Sort = "importada_version_procedencia desc,orden,fecha_inicial"
                    End If
                End If
            End If

            ' At the top level outside historical mode, only one delivery is shown. In the
            ' hierarchical view the root rows titled ENTREGA are tried first, since LIKE without
            ' wildcards matches the whole title. The thematic view keeps its own filter.
            If btrtematica And Not dbModoHistorico Then

                If Not m_frm.bModoVistatematica Then
                    oDataView.RowFilter = "id_estructura_padre Is null And titulo Like 'ENTREGA'"
                Else

                End If

                ' Fallback when no row matched: among all root rows, pick the title that sorts
                ' last and show only the roots with that title.
                If oDataView.Count = 0 Then
                    oDataView.RowFilter = "id_estructura_padre is null"
                    If oDataView.Count > 0 Then
                        Dim stituloComparador As String
                        Dim stituloActual As String
                        'En el primer elemento del dataset ya se coloca la primera entrega
                        stituloComparador = CType(oDataView(0).Item("titulo"), String)
                        ' String.Compare here is a case-sensitive text comparison, not a numeric
                        ' one. For titles 95 and 120, 95 wins because 9 sorts after 1, so the
                        ' expected order only holds for titles of equal length.
                        For i = 0 To oDataView.Count - 1
                            stituloActual = CType(oDataView(i).Item("titulo"), String)
                            If String.Compare(stituloActual, stituloComparador, False) > 0 Then
                                stituloComparador = CType(oDataView(i).Item("titulo"), String)
                            End If
                        Next
                        ' Single quotes are doubled so the title can sit inside the RowFilter
                        ' string literal.
                        oDataView.RowFilter = "titulo LIKE '" & Replace(stituloComparador, "'", "''") & "'"
                    End If
                End If

            End If

            ' Builds one child node for each row that passes the visibility rules below. Rows that
            ' fail them are skipped without recursion.
            For j = 0 To oDataView.Count - 1

                Dim oRow As DataRowView

                oRow = oDataView(j)

                Dim bnodo As Boolean

                bnodo = False

                ' bnodo decides visibility. In the hierarchical view it allows open rows (no
                ' fecha_final), or every row in historical mode. At the thematic top level it
                ' allows rows with no id_documentacion_padre, and at thematic lower levels only
                ' open rows.
                If Not m_frm.bModoVistatematica And (dbModoHistorico Or oRow("fecha_final") Is System.DBNull.Value) Then
                    bnodo = True
                End If

                'Aquí se comprueba que no accedemos a documentos cuando estamos en vista temática y no estamos en la raíz
                If m_frm.bModoVistatematica AndAlso btrtematica AndAlso oRow("id_documentacion_padre") Is System.DBNull.Value Then
                    bnodo = True
                End If

                If m_frm.bModoVistatematica AndAlso Not btrtematica And oRow("fecha_final") Is System.DBNull.Value Then
                    bnodo = True
                End If

                'Comprueba que solo añadimos estructura de carpeta que no está marcada como borrado
                If bnodo Then
                    Dim oNodoFase As TreeNode

                    oNodoFase = Nothing

                    newNodeAccionName = Nothing

                    'Estudia el caso en el que estamos en el modo traza en el que necesitamos situarnos en el lugar donde se crea la estructura que está borrada y que aparece en la entrega actual
                    If m_bActivarTraza Then
                        ' In trace mode, a row with a phase that belongs to the same document as
                        ' oNodo is moved under the matching phase node. That node is searched
                        ' among the siblings when oNodo is a temporary phase folder, and among its
                        ' own children when oNodo is a directory.
                        If Not oRow("id_fase") Is System.DBNull.Value AndAlso oRow("id_documento") = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento) Then
                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                oNodoFase = BuscarNodoPorAtributo(oNodo.Parent, TipoAtributos.EstructuraIdFase, oRow("id_fase").ToString, False)
                            Else
                                If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                                    oNodoFase = BuscarNodoPorAtributo(oNodo, TipoAtributos.EstructuraIdFase, oRow("id_fase").ToString, False)
                                End If
                            End If
                            If Not oNodoFase Is Nothing Then
                                ' oNodo itself is reassigned, so every later row in this loop is
                                ' also added under the phase node found here.
                                oNodo = oNodoFase
                            End If
                        Else
                            If Not m_frm.bModoVistatematica Then
                                'Sube en la jerarquía porque el documento se ha borrado
                                If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                    ' Climbs to the parent for rows without a phase or from
                                    ' another document. This also applies to the remaining rows of
                                    ' the loop.
                                    oNodo = oNodo.Parent
                                End If
                            End If
                        End If

                    End If

                    ' id_tipo_estructura chooses the node's placement, colours and extra
                    ' attributes. The oTipoNodo set here is written as the TipoDeNodo attribute
                    ' after the Select.
                    Select Case oRow.Item("id_tipo_estructura")

                        Case TiposEstructuras.Directorio

                            newNode = oNodo.Nodes.Add(oRow("titulo"))
                            oTipoNodo = TipoNodo.Directorio
                            newNode.ForeColor = m_colorNodoDirectorio

                            'Inicialmente, la traza de estructura documental estará restringida a ADMIN
                            'Activiamos el resto de la traza de carpetas entregadas y no entregadas
                            If m_bActivarTraza Or ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoNuevoModelo) Then
                                ' The group id is kept only in trace mode or when the parent node
                                ' is flagged DocumentoNuevoModelo; otherwise an empty Number is
                                ' passed. itipodoc is read from the parent node, so child
                                ' directories receive the parent's title type.
                                AsignarAtributosTipoDirectorio(newNode, _
                                                               CType(oRow.Item("id_documentacion"), Integer), _
                                                               New Number(oRow.Item("id_grupo_documental")), _
                                                               CInt(itipodoc))
                            Else
                                'Si no es ADMIN, el tipo de documento no se enseña
                                AsignarAtributosTipoDirectorio(newNode, _
                                                               CType(oRow.Item("id_documentacion"), Integer), _
                                                              New Number, _
                                                              CInt(itipodoc))
                            End If


                        Case TiposEstructuras.Directorio

                            newNode = oNodo.Nodes.Add(oRow("titulo"))
                            oTipoNodo = TipoNodo.Directorio
                            newNode.ForeColor = m_colorNodoDirectorio
                            newNode.BackColor = m_colorFondoNodoBasico

                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoNuevoModelo) Then
                                AsignarAtributosTipoDirectorio(newNode, _
                                                               CType(oRow.Item("id_documentacion"), Integer), _
                                                               New Number(oRow.Item("id_grupo_documental")), _
                                                               CInt(itipodoc))
                            Else
                                AsignarAtributosTipoDirectorio(newNode, _
                                                               CType(oRow.Item("id_documentacion"), Integer), _
                                                               New Number, _
                                                               CInt(itipodoc))
                            End If


                        Case TiposEstructuras.Entrega

                            If m_bActivarTraza Then

                                ' Applies only in trace plus historical mode. A delivery row is
                                ' linked to the nodes of the structure it was restored from when
                                ' it derives from an original structure still present in the
                                ' current delivery, is not itself imported, and its parent already
                                ' has children.
                                If m_frm.bModoHistorico AndAlso _
                                    oNodo.Nodes.Count > 0 AndAlso _
                                        Not oRow("id_estructura_original") Is System.DBNull.Value AndAlso _
                                        CInt(oRow("id_estructura_original")) > 0 AndAlso _
                                        Not oRow("id_estructura_original_en_entrega_actual") Is System.DBNull.Value AndAlso _
                                        CInt(oRow("id_estructura_original_en_entrega_actual")) > 0 AndAlso _
                                        (oRow("importada_version_procedencia") Is System.DBNull.Value OrElse _
                                            CInt(oRow("importada_version_procedencia") = 0)) _
                                                Then


                                    'Concadenar todos los nodos que representan a esa estructura en las entregas procedentes

                                    oEstructuraesDocumental = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()

                                    Dim oDataTableAcciones As DataTable

                                    ' Fetches the Restaurar actions for this structure from the
                                    ' server. Each action row gives an id_estructura_anterior to
                                    ' look for under oNodo.
                                    oDataTableAcciones = oEstructuraesDocumental.DameAccionesDeEstructura(CInt(oRow.Item("id_estructura")), SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Restaurar).Tables(0)

                                    newNode = Nothing

                                    If oDataTableAcciones.Rows.Count > 0 Then
                                        'Hay que traerse todos los nodos cuya estructura previa sea la de oRow
                                        Dim oRowAccion As DataRow
                                        For Each oRowAccion In oDataTableAcciones.Rows
                                            ' Looks under oNodo for a node whose structure id is
                                            ' the previous id and whose
                                            ' ImportadaVersionProcedencia is 1. The row is added
                                            ' as a file under each node found, with its attributes
                                            ' and icon set at once, so one row can yield several
                                            ' nodes.
                                            newNodeAccionName = BuscarNodoPorAtributos(oNodo, TipoAtributos.EstructuraIdEstructura, TipoAtributos.ImportadaVersionProcedencia, oRowAccion("id_estructura_anterior"), 1)
                                            If Not newNodeAccionName Is Nothing Then
                                                newNode = newNodeAccionName.Nodes.Add(oRow("titulo"))
                                                AsignarAtributoANodo(newNode, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Fichero)
                                                AnhadirAtributosNodoFichero(newNode, dSetEstructura, oRow)
                                                PonIconoSegunNodo(newNode)
                                            End If
                                        Next
                                    End If

                                    ' If no linked node was found, the row is added under oNodo as
                                    ' usual. Otherwise newNode is the last copy added and
                                    ' newNodeAccionName is its parent, so the attribute steps
                                    ' below apply to that copy only.
                                    If newNode Is Nothing Then
                                        newNode = oNodo.Nodes.Add(oRow("titulo"))
                                    Else
                                        newNodeAccionName = newNode.Parent
                                    End If
                                Else
                                    newNode = oNodo.Nodes.Add(oRow("titulo"))
                                End If
                            Else
                                newNode = oNodo.Nodes.Add(oRow("titulo"))
                            End If


                            ' Every delivery row becomes a file node, whichever branch placed it.
                            oTipoNodo = TipoNodo.Fichero
                            newNode.ForeColor = m_colorNodoFichero


                        Case TiposEstructuras.Fichero

                            newNode = oNodo.Nodes.Add(oRow("titulo"))
                            oTipoNodo = TipoNodo.Fichero
                            newNode.ForeColor = m_colorNodoFichero
                            newNode.BackColor = m_colorFondoNodoBasico

                        Case TiposEstructuras.Directorio

                            If IsNumeric(oRow("titulo")) Then
                                ' FormatearTextoEntregaHistorico logs its own failure and throws
                                ' LogSavedException. Catching it here falls back to the raw title,
                                ' for example for a numeric title shorter than 12 digits.
                                Try
                                    newNode = oNodo.Nodes.Add(FormatearTextoEntregaHistorico(oRow("titulo")))
                                Catch ex As Exception
                                    newNode = oNodo.Nodes.Add(oRow("titulo"))
                                End Try
                            Else
                                newNode = oNodo.Nodes.Add(oRow("titulo"))
                            End If
                            oTipoNodo = TipoNodo.Carpeta
                            newNode.ForeColor = m_colorNodoFichero
                            newNode.BackColor = m_colorFondoNodoBasico

                        Case Else

                            newNode = oNodo.Nodes.Add(oRow("titulo"))

                    End Select

                    ' Common attributes for every added node follow. The recursive call reads
                    ' IdEstructura and IdDocumentacion back from them to build the next level's
                    ' filter.
                    AsignarAtributoANodo(newNode, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), oTipoNodo)

                    ' oNodo may already be the phase node or parent chosen in trace mode. The
                    ' phase id is stored only when that node is a temporary phase folder or a file
                    ' node.
                    If m_bActivarTraza And _
                        ( _
                        ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Or _
                        ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Fichero _
                        ) Then
                        AsignarAtributoANodo(newNode, "IdFase", TipoAtributos.EstructuraIdFase, True, GetType(Integer), oRow("id_fase"))
                    End If

                    AsignarAtributoANodo(newNode, "EstructuraTitulo", TipoAtributos.EstructuraTitulo, False, GetType(String), oRow("titulo"))

                    Dim enviocompleto As Integer

                    ' The column is converted implicitly to Integer. A DBNull value raises an
                    ' exception that reaches the outer Catch, which logs it and ends the whole
                    ' insertion with LogSavedException.
                    enviocompleto = oRow("envio_completo")

                    AsignarAtributoANodo(newNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), enviocompleto)

                    ' Applied after the type colour, so a completely sent item shows
                    ' m_colorNodoEnvioCompleto instead of its type colour.
                    If enviocompleto = 1 Then
                        newNode.ForeColor = m_colorNodoEnvioCompleto
                    End If


                    AsignarAtributoANodo(newNode, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), oRow("id_estructura"))

                    AsignarAtributoANodo(newNode, "IdTipoEstructura", TipoAtributos.EstructuraIdTipoEstructura, False, GetType(TiposEstructuras), oRow("id_tipo_estructura"))

                    AsignarAtributoANodo(newNode, "FechaInicial", TipoAtributos.EstructuraFechaInicial, False, GetType(Date), oRow("fecha_inicial"))

                    AsignarAtributoANodo(newNode, "FechaFinal", TipoAtributos.EstructuraFechaFinal, False, GetType(Date), oRow("fecha_final"))

                    ' Stored only when present. The recursive call reads it back as ivalor to
                    ' choose the thematic filter.
                    If Not oRow("id_documentacion") Is System.DBNull.Value Then
                        AsignarAtributoANodo(newNode, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), oRow("id_documentacion"))
                    End If

                    AsignarAtributoANodo(newNode, "IdEstructuraDocumentalPadre", TipoAtributos.EstructuraIdEstructuraPadre, True, GetType(Integer), oRow("id_estructura_padre"))

                    'Facilita el trabajo para resetear el color del fichero
                    AsignarAtributoANodo(newNode, "ForeColor", TipoAtributos.ForeColor, False, GetType(Color()), newNode.ForeColor)

                    ' Skipped for delivery copies placed under restore-action nodes, because those
                    ' already received these attributes inside the action loop.
                    If oTipoNodo = TipoNodo.Fichero And newNodeAccionName Is Nothing Then

                        'Añadimos la información general del fichero
                        AnhadirAtributosNodoFichero(newNode, dSetEstructura, oRow)

                    End If

                    m_iContadorNodos += 1

                    ' Depth-first recursion: this child's whole subtree is filled before the next
                    ' sibling row is processed. It stops at rows that have no children under the
                    ' filter.
                    InsertarEstructuraEnNodo(dSetEstructura, newNode)

                    ' At the hierarchical top level outside historical mode, the chosen delivery
                    ' node is only a wrapper. It is removed after being filled, and its children
                    ' are re-added directly under oNodo.
                    If btrtematica And Not dbModoHistorico And Not m_frm.bModoVistatematica Then

                        oNodo.Nodes.Remove(newNode)
                        'Añade los hijos del nodo padre
                        Dim k As Integer

                        For k = 0 To newNode.Nodes.Count - 1
                            oNodo.Nodes.Add(newNode.Nodes(k))
                        Next

                    End If

                End If

                ' The icon is chosen after the node's attributes and children are in place.
                If Not newNode Is Nothing Then
                    PonIconoSegunNodo(newNode)
                End If

            Next

        Catch ex As LogSavedException
            ' Already-logged errors pass up through every recursion level unchanged. Any other
            ' error is logged once, at the level where it occurs, and replaced by
            ' LogSavedException.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

            oEstructuraesDocumental = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Recolours a folder node from its stored attributes and records the colour in its ForeColor
    ''' attribute so it can be restored later. The order of precedence is: fully sent, then required
    ''' archive in bold black, then the optional folder colour.
    ''' </summary>
    Private Sub ColoreaCarpeta(ByVal onodoTmp As System.Windows.Forms.TreeNode)

        Try


            ' Fully sent folders take the sent colour with a normal font. This branch leaves the
            ' stored ForeColor attribute unchanged.
            If ObtenerValorAtributoEnNodo(onodoTmp, TipoAtributos.EnvioCompleto) Then
                onodoTmp.ForeColor = m_colorNodoEnvioCompleto
                onodoTmp.NodeFont = m_FontNormal
            Else
                'Si el directorio es actualmente el Archivo requerido entonces las vemos en Negrita
                If ObtenerValorAtributoEnNodo(onodoTmp, TipoAtributos.DirectorioArchivoRequerido) Then

                    onodoTmp.ForeColor = Color.Black
                    onodoTmp.NodeFont = m_FontBold

                    'Color Padre
                    If ObtenerValorAtributoEnNodo(onodoTmp.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                        ' A required folder also turns its parent directory bold black. The
                        ' parent's stored ForeColor is overwritten with that tone so a later
                        ' recolouring keeps it.
                        onodoTmp.Parent.ForeColor = Color.Black
                        onodoTmp.Parent.NodeFont = m_FontBold
                        'Le indicamos al atributo ForeColor el tono utilizado para la subcarpeta para que rescate dicho tono cuando colorea las carpetas
                        AsignarAtributoANodo(onodoTmp.Parent, "ForeColor", TipoAtributos.ForeColor, False, GetType(Color()), onodoTmp.ForeColor)

                    End If
                Else 'Carpetas infrecuentes
                    onodoTmp.ForeColor = m_colorNodoCarpetaOpcional
                    onodoTmp.NodeFont = m_FontNormal
                End If
                ' Runs for both the required and optional cases, saving the colour just applied.
                AsignarAtributoANodo(onodoTmp, "ForeColor", TipoAtributos.ForeColor, False, GetType(Color()), onodoTmp.ForeColor)

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Turns a numeric delivery title into display text. It places the resource prefix before the
    ''' first 12 characters, splits them into groups of 4, 2, 2, 2 and 2, adds the rest, and joins
    ''' everything with colons.
    ''' </summary>
    Private Function FormatearTextoEntregaHistorico(ByVal stextoentrega As String) As String

        Try

            ' The comparison ignores case, so ENTREGA, Entrega or entrega are returned unchanged.
            If stextoentrega.ToUpper <> "ENTREGA" Then
                ' Example: 12345678901234 gives the prefix, then 1234:56:78:90:12:34. With exactly
                ' 12 characters the last group is empty and the text ends with a colon. With
                ' fewer, Substring throws, and the error is logged and rethrown as
                ' LogSavedException.
                stextoentrega = ResourcesPool.GetString("TextPrefijoCarpetasEntrega") & _
                                stextoentrega.Substring(0, 4) & ":" & _
                                stextoentrega.Substring(4, 2) & ":" & _
                                stextoentrega.Substring(6, 2) & ":" & _
                                stextoentrega.Substring(8, 2) & ":" & _
                                stextoentrega.Substring(10, 2) & ":" & _
                                stextoentrega.Substring(12)
            End If

            Return stextoentrega

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function
#End Region

End Class
