' Supports a document-structure tree form: it finds TreeView nodes and builds the form's grouped
' context menu. Each node or ListViewItem keeps its attributes in a Hashtable in its Tag, keyed by
' TipoAtributos, holding AtributoEstructuraDocumental objects. The two attribute readers take the
' Valor from that table, and the recursive node searches compare against it. BuildContextMenu
' creates the context menu groups and stores each item in a field of m_frm so other code can
' enable, check or hide it later; the TORNERA constant and the user's permissions decide which
' groups and items exist. Every method logs an unexpected exception remotely and rethrows it as
' LogSavedException, but passes an incoming LogSavedException straight on, so an error raised deep
' in a recursion is logged once as it travels up.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log.Client
Imports Generic.Security


Partial Public Class FormEstructuraDocumentalCode

#Region "Busqueda de nodos"
    ''' <summary>
    '''   Busca recursivamente, a partir del nodo raíz, el nodo
    '''   cuyo texto coincide con el valor indicado
    ''' </summary>
    Friend Function BuscarNodoPorNombre(ByVal tNodeRaiz As TreeNode, ByVal Valor As String) As TreeNode
        ' Depth-first, pre-order search: the root is tested first, then each child subtree in
        ' order. Both sides are trimmed and lower-cased, so a Valor of " Planos " matches a node
        ' whose text is "planos". A Nothing Valor or root throws, which ends up as a
        ' LogSavedException.
        Dim resultado As TreeNode
        Try
            resultado = Nothing
            Dim i As Integer = 0
            ' A node with Nothing text is never a match, but its children are still searched.
            If Not tNodeRaiz.Text Is Nothing AndAlso tNodeRaiz.Text.Trim.ToLower = Valor.Trim.ToLower Then
                resultado = tNodeRaiz
            Else
                ' The loop stops at the first child subtree that returns a node, so with duplicate
                ' texts the earliest node in pre-order wins and later ones are never reached.
                While resultado Is Nothing AndAlso i < tNodeRaiz.Nodes.Count
                    resultado = BuscarNodoPorNombre(tNodeRaiz.Nodes(i), Valor)
                    i += 1
                End While
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        ' Nothing means no node in this subtree matched.
        Return resultado
    End Function
    ''' <summary>
    ''' Same pre-order search as BuscarNodoPorNombre, but a node matches only when both attributes
    ''' equal the given values. The values come from ObtenerValorAtributoEnNodo, which gives Nothing
    ''' for a node without a Tag or without the attribute.
    ''' </summary>
    Friend Function BuscarNodoPorAtributos(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo1 As TipoAtributos, ByVal iTipoAtributo2 As TipoAtributos, ByVal oValor1 As Object, ByVal oValor2 As Object) As TreeNode
        Dim result As TreeNode
        Try
            result = Nothing
            Dim i As Integer = 0
            ' The values are compared with late-bound = on Object, so numbers and strings match by
            ' value, not by reference. AndAlso skips reading the second attribute when the first
            ' one differs.
            If ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo1) = oValor1 AndAlso ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo2) = oValor2 Then
                result = tNodeRaiz
            Else
                ' The first matching subtree ends the loop, so only the first match in pre-order
                ' is returned.
                While result Is Nothing AndAlso i < tNodeRaiz.Nodes.Count
                    result = BuscarNodoPorAtributos(tNodeRaiz.Nodes(i), iTipoAtributo1, iTipoAtributo2, oValor1, oValor2)
                    i += 1
                End While
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Finds the first node in pre-order whose array-valued attribute equals oValor element by
    ''' element, using CompararVectores.
    ''' </summary>
    Friend Function BuscarNodoPorAtributoVector(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor() As Object) As TreeNode
        Dim result As TreeNode
        Try
            result = Nothing
            Dim i As Integer = 0
            ' The attribute value is assigned to an Object array. A value that is not an array
            ' raises InvalidCastException, which is logged and rethrown as LogSavedException and
            ' ends the whole search.
            Dim Vector() As Object = ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo)
            ' A node without the attribute gets Nothing here and is skipped; its children are
            ' still searched.
            If Not Vector Is Nothing AndAlso CompararVectores(Vector, oValor) Then
                result = tNodeRaiz
            Else
                While result Is Nothing AndAlso i < tNodeRaiz.Nodes.Count
                    result = BuscarNodoPorAtributoVector(tNodeRaiz.Nodes(i), iTipoAtributo, oValor)
                    i += 1
                End While
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when both arrays exist, have the same length and every pair of elements is
    ''' equal under late-bound =. For example, {1,"A"} against {1,"A"} gives True, and {1,"A"}
    ''' against {1,"B"} gives False at j = 1. Two empty arrays give False, because the loop never
    ''' runs and result keeps its default.
    ''' </summary>
    Private Function CompararVectores(ByVal v1() As Object, ByVal v2() As Object) As Boolean
        Dim result As Boolean
        Try
            ' A Nothing array on either side, or arrays of different lengths, leave result False.
            If Not v1 Is Nothing And Not v2 Is Nothing Then
                If v1.Length = v2.Length Then
                    Dim j As Integer
                    For j = 0 To v1.Length - 1
                        If v1(j) = v2(j) Then
                            result = True
                        Else
                            result = False
                            ' The first mismatch ends the loop, so a True from an earlier element
                            ' cannot survive.
                            Exit For
                        End If
                    Next
                End If
            End If
            Return result
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

#End Region

#Region "Funciones para obtener valores de atributos"
    ''' <summary>
    ''' Obtiene el valor de un atributo de un nodo
    ''' </summary>
    ''' <param name="oNodo">Nodo en donde buscamos el atributo</param>
    ''' <param name="iTipoAtributo">Identificador del tipo de atributo</param>
    ''' <returns>Objeto con el valor del atributo</returns>
    Friend Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object
        ' The Tag is expected to hold a Hashtable keyed by TipoAtributos whose values are
        ' AtributoEstructuraDocumental. The searches above rely on the Nothing returns here to
        ' mean "no value".
        Dim ht As Hashtable
        Dim oAtributo As AtributoEstructuraDocumental
        Try
            ' Comprobar que el nodo existe
            If oNodo Is Nothing Then
                Return Nothing
            Else
                ' Comprobar que el nodo tiene tag
                If oNodo.Tag Is Nothing Then
                    Return Nothing
                Else
                    ' The implicit conversion of Tag to Hashtable throws if the Tag holds another
                    ' type. That error is logged and rethrown as LogSavedException, which also
                    ' aborts any search that called this method.
                    ht = oNodo.Tag
                    ' Comprobar que la hashtable tiene el atributo buscado
                    If ht.ContainsKey(iTipoAtributo) Then
                        oAtributo = ht(iTipoAtributo)
                        Return oAtributo.Valor
                    Else
                        Return Nothing
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el valor de un atributo de un elemento del listview
    ''' </summary>
    ''' <param name="oItem">Item del listview en donde buscamos el atributo</param>
    ''' <param name="iTipoAtributo">Identificador del tipo de atributo</param>
    ''' <returns>Objeto con el valor del atributo</returns>
    Friend Function ObtenerValorAtributoEnListView(ByVal oItem As ListViewItem, ByVal iTipoAtributo As TipoAtributos) As Object
        ' Reads ListViewItem tags with the same contract as ObtenerValorAtributoEnNodo: a
        ' Hashtable keyed by TipoAtributos with AtributoEstructuraDocumental values. A missing
        ' item, Tag or key gives Nothing.
        Dim ht As Hashtable
        Dim oAtributo As AtributoEstructuraDocumental
        Try
            ' Comprobar que el item existe
            If oItem Is Nothing Then
                Return Nothing
            Else
                ' Comprobar que el item tiene tag
                If oItem.Tag Is Nothing Then
                    Return Nothing
                Else
                    ' A Tag that is not a Hashtable makes this conversion throw, and the error
                    ' surfaces as LogSavedException.
                    ht = oItem.Tag
                    ' Comprobar que la hashtable tiene el atributo buscado
                    If ht.ContainsKey(iTipoAtributo) Then
                        oAtributo = ht(iTipoAtributo)
                        Return oAtributo.Valor
                    Else
                        Return Nothing
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

#End Region

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Addimos al menu contextual de los nodos
    ''' los elementos activos asociados al menu contextual
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Friend Sub BuildContextMenu()
        ' A new menu collection replaces any previous one on every call. Groups are shown in the
        ' order AddContextMenu is called, not the order they are created. Items added only under
        ' one TORNERA branch are not assigned by this method in the other mode, so code using
        ' those m_frm fields must respect the same conditions.
        Try
            ' Preparar la colección que contendrá todos los elementos
            m_frm.m_oContextMenu = New Gui.Forms.WinXPContextMenuGroup

            ' Primer grupo
            Dim oGroup As New Gui.Forms.WinXPContextMenu
            ' KEY_TEXTO_VACIO is used for groups that have no visible heading.
            oGroup.ResourceKeyForText = KEY_TEXTO_VACIO
            m_frm.m_oContextMenu.AddContextMenu(oGroup)
            m_frm.m_MenuIrAExpediente = oGroup.AddMenuItem("TextIrAExpediente", AddressOf m_frm.m_MenuIrAExpediente_Click)

            ' In TORNERA mode the first group gets a new-encargo item, and a second untitled group
            ' holding the new-document item is added right after it.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frm.m_MenuNuevaEncomenda = oGroup.AddMenuItem("TextNuevaComunicacionEncargo", AddressOf m_frm.m_MenuNuevoEncargo_Click)
                m_frm.m_MenuNuevaEncomenda.ResourceKeyForPicture = "imgencargo"
                m_frm.m_MenuNuevaEncomenda.PictureVisible = True

                Dim oGroupNuevoDocumento As New Gui.Forms.WinXPContextMenu
                oGroupNuevoDocumento.ResourceKeyForText = KEY_TEXTO_VACIO
                oGroupNuevoDocumento.ResetText()
                m_frm.m_oContextMenu.AddContextMenu(oGroupNuevoDocumento)

                m_frm.m_MenuNuevoDocumento = oGroupNuevoDocumento.AddMenuItem("TextNuevoDocumento", AddressOf m_frm.m_MenuNuevoDocumento_Click)
                m_frm.m_MenuNuevoDocumento.ResourceKeyForPicture = "imgPequeDocumentoNuevo"
                m_frm.m_MenuNuevoDocumento.PictureVisible = True
            End If

            ' Segundo Grupo
            Dim oGroupDocumentos As New Gui.Forms.WinXPContextMenu
            oGroupDocumentos.ResourceKeyForText = "TextDocumentos"
            m_frm.m_oContextMenu.AddContextMenu(oGroupDocumentos)
            m_frm.m_MenuIrADocumento = oGroupDocumentos.AddMenuItem("TextIrADocumento", AddressOf m_frm.m_MenuIrADocumento_Click)
            ' The go-to-document item starts disabled; this method never enables it.
            m_frm.m_MenuIrADocumento.Enabled = False

            m_frm.m_MenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_frm.m_MenuIrAExpediente.PictureVisible = True
            m_frm.m_MenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_frm.m_MenuIrADocumento.PictureVisible = True

            m_oMenuIncidencias = oGroupDocumentos.AddMenuItem("TextSituacionesIncidencias", AddressOf m_frm.m_MenuIrAIncidencias_Click)
            m_oMenuIncidencias.ResourceKeyForPicture = "imgmenuIncidencias"
            m_oMenuIncidencias.PictureVisible = True

            m_frm.m_MenuIrADatosTecnicos = oGroupDocumentos.AddMenuItem("TextDatosTecnicos", AddressOf m_frm.m_MenuIrADatosTecnicos_Click)
            m_frm.m_MenuIrADatosTecnicos.ResourceKeyForPicture = "imgcorrectomenu"
            m_frm.m_MenuIrADatosTecnicos.PictureVisible = True

            m_frm.m_MenuIrADatosEconomicos = oGroupDocumentos.AddMenuItem("TextconceptosEconomicos", AddressOf m_frm.m_MenuIrADatosEconomicos_Click)
            m_frm.m_MenuIrADatosEconomicos.ResourceKeyForPicture = "imgcorrectomenu"
            m_frm.m_MenuIrADatosEconomicos.PictureVisible = True

            ' Only the technical-data item is disabled here; the economic-data item keeps whatever
            ' state AddMenuItem gives it.
            m_frm.m_MenuIrADatosTecnicos.Enabled = False

            If ComponentesDeServidor.Constantes.TORNERA Then
                ' The delete item exists only in TORNERA mode. In that mode the incidences item
                ' also starts disabled.
                m_frm.m_MenuEliminarTrabajo = oGroupDocumentos.AddMenuItem("TextDocumentoEliminar", AddressOf m_frm.m_MenuEliminarDocumento_Click)
                m_frm.m_MenuEliminarTrabajo.Enabled = False
                m_frm.m_MenuEliminarTrabajo.ResourceKeyForPicture = "iconobotoneliminar"
                m_frm.m_MenuEliminarTrabajo.PictureVisible = True
                m_oMenuIncidencias.Enabled = False
            End If

            ' Tercer Grupo
            Dim oGroupSituacionYEnvio As New Gui.Forms.WinXPContextMenu
            ' This group is filled with all its conditional items first and added to the menu only
            ' afterwards, so it always follows the Documentos group.
            oGroupSituacionYEnvio.ResourceKeyForText = "TextMenuTramitaciontrabajo"

            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frm.m_MenuFirmar = oGroupSituacionYEnvio.AddMenuItem("TextFirmar", AddressOf m_frm.m_MenuFirmar_Click)
                m_frm.m_MenuFirmar.Enabled = False
                m_frm.m_MenuFirmar.ResourceKeyForPicture = "imgmenufirmar"
                m_frm.m_MenuFirmar.PictureVisible = True
            End If

            ' The handler is MuestraComunicacionesVisado on this class, not on m_frm. The picture
            ' shows only in TORNERA mode.
            m_frm.m_oMenuComunicacionesVisado = oGroupSituacionYEnvio.AddMenuItem("TextComunicacionesVisado", AddressOf MuestraComunicacionesVisado)
            m_frm.m_oMenuComunicacionesVisado.Enabled = False
            m_frm.m_oMenuComunicacionesVisado.ResourceKeyForPicture = "imgmenusobre"
            m_frm.m_oMenuComunicacionesVisado.PictureVisible = ComponentesDeServidor.Constantes.TORNERA

            If ComponentesDeServidor.Constantes.TORNERA Then
                ' The complete-send item starts unchecked and disabled in TORNERA mode.
                m_frm.m_MenuEnvioCompleto = oGroupSituacionYEnvio.AddMenuItem("TextEnvioCompleto", AddressOf m_frm.m_MenuEnvioCompleto_click)
                m_frm.m_MenuEnvioCompleto.Checked = False
                m_frm.m_MenuEnvioCompleto.Enabled = False

                m_frm.m_MenuRetenerDocumento = oGroupSituacionYEnvio.AddMenuItem("TextRetenerdocumentoTorneRa", AddressOf m_frm.m_MenuRetenerDocumentoTorneRa_Click)
                m_frm.m_MenuRetenerDocumento.Enabled = False
            End If

            m_frm.m_MenuVisadoUrgente = oGroupSituacionYEnvio.AddMenuItem("Textvisadourgente", AddressOf MuestraVisadoUrgente)
            m_frm.m_MenuVisadoUrgente.Enabled = False
            m_frm.m_MenuVisadoUrgente.PictureVisible = False

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Outside TORNERA mode the advisory item starts enabled and the in-review item
                ' starts disabled.
                m_frm.m_MenuAsesoria = oGroupSituacionYEnvio.AddMenuItem("TextConsultasRelacionadas", AddressOf m_frm.m_MenuAsesoria_Click)
                m_frm.m_MenuAsesoria.Enabled = True
                m_frm.m_MenuEnRevision = oGroupSituacionYEnvio.AddMenuItem("TextMenuEnRevision", AddressOf m_frm.m_MenuEnRevision_Click)
                m_frm.m_MenuEnRevision.Enabled = False
            End If


            'Borrado de entrega 
            If Not ComponentesDeServidor.Constantes.TORNERA AndAlso _
                    (Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorDocumental)) Then

                ' The undo-retention item needs non-TORNERA mode plus either the Visado or the
                ' GestorDocumental permission. Its click runs m_MenuCerrarEntrega_Click.
                m_frm.m_MenuDeshacerRetencion = oGroupSituacionYEnvio.AddMenuItem("TextMenuDeshacerRetencion", AddressOf m_frm.m_MenuCerrarEntrega_Click)
                m_frm.m_MenuDeshacerRetencion.Enabled = False
            End If

            If Not ComponentesDeServidor.Constantes.TORNERA AndAlso Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorDocumental) Then
                ' Deleting a delivery needs only the GestorDocumental permission, outside TORNERA
                ' mode.
                m_frm.m_MenuBorrarEntrega = oGroupSituacionYEnvio.AddMenuItem("TextMenuBorrarEntrega", AddressOf m_frm.m_MenuBorrarEntrega_Click)
                m_frm.m_MenuBorrarEntrega.Enabled = False
            End If

            m_frm.m_oContextMenu.AddContextMenu(oGroupSituacionYEnvio)

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'Cuarto grupo. añadir y borrar fichero 
                If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorDocumental) Then

                    ' This file group is built only outside TORNERA mode and with
                    ' GestorDocumental, and its items start enabled. The TORNERA block below
                    ' assigns the same two fields but starts them disabled. The two blocks exclude
                    ' each other, so each field is set at most once per call.
                    Dim oGroupFich As New Gui.Forms.WinXPContextMenu
                    oGroupFich.ResourceKeyForText = "TextFichero"

                    m_frm.m_MenuAniadirFichero = oGroupFich.AddMenuItem("TextAñadirFichero", AddressOf m_frm.m_MenuAniadirFichero_Click)
                    m_frm.m_MenuAniadirFichero.Enabled = True
                    m_frm.m_MenuAniadirFichero.ResourceKeyForPicture = "imgmenuanadir"
                    m_frm.m_MenuAniadirFichero.PictureVisible = True

                    m_frm.m_MenuBorrarFichero = oGroupFich.AddMenuItem("TextBorrarFichero", AddressOf m_frm.m_MenuBorrarFichero_Click)
                    m_frm.m_MenuBorrarFichero.Enabled = True
                    m_frm.m_MenuBorrarFichero.ResourceKeyForPicture = "iconobotoneliminar"
                    m_frm.m_MenuBorrarFichero.PictureVisible = True

                    m_frm.m_oContextMenu.AddContextMenu(oGroupFich)
                End If
            End If

            Dim oGroupFichero As Gui.Forms.WinXPContextMenu


            If ComponentesDeServidor.Constantes.TORNERA Then

                oGroupFichero = New Gui.Forms.WinXPContextMenu
                oGroupFichero.ResourceKeyForText = "TextFichero"


                m_frm.m_MenuAniadirFichero = oGroupFichero.AddMenuItem("TextAñadirFichero", AddressOf m_frm.m_MenuAniadirFichero_Click)
                m_frm.m_MenuAniadirFichero.Enabled = False
                m_frm.m_MenuAniadirFichero.ResourceKeyForPicture = "imgmenuanadir"
                m_frm.m_MenuAniadirFichero.PictureVisible = True

                ' TORNERA is already true inside this block, so only m_bActivarTraza decides
                ' whether the replace-file item is created.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    If m_bActivarTraza Then
                        m_frm.m_MenuSustituirFichero = oGroupFichero.AddMenuItem("TextSustituirFichero", AddressOf m_frm.m_MenuSustituirFichero_Click)
                        m_frm.m_MenuSustituirFichero.Enabled = False
                    End If
                End If
                m_frm.m_MenuBorrarFichero = oGroupFichero.AddMenuItem("TextBorrarFichero", AddressOf m_frm.m_MenuBorrarFichero_Click)
                m_frm.m_MenuBorrarFichero.Enabled = False
                m_frm.m_MenuBorrarFichero.ResourceKeyForPicture = "iconobotoneliminar"
                m_frm.m_MenuBorrarFichero.PictureVisible = True

                m_frm.m_oContextMenu.AddContextMenu(oGroupFichero)

            End If

            'Una opcion del menu contextual de inicio al estudio 
            ' y dependiendo del valor en la tabla de versiones permite la exportacion pdf del trabajo completo 
            ' o si el la copia de archivos 
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' In TORNERA mode a utilities group adds the full-work compendium item and the
                ' export-to-disk item; export starts unchecked.
                Dim oGroupFichero3 As Gui.Forms.WinXPContextMenu
                oGroupFichero3 = New Gui.Forms.WinXPContextMenu
                oGroupFichero3.ResourceKeyForText = "TextUtilidades"

                m_frm.m_MenuGenerarCompendioTorneRa = oGroupFichero3.AddMenuItem("TextMenuVerTraballoCompletoTorneRa", AddressOf MenuGenerarCompendioTorneRa_Click)
                m_frm.m_MenuExportarADisco = oGroupFichero3.AddMenuItem("TextExportarADisco", AddressOf m_MenuSeleccionarTipoExportacionaDisco)
                m_frm.m_MenuExportarADisco.Checked = False
                m_frm.m_MenuExportarADisco.ResourceKeyForPicture = "imgestructura"
                m_frm.m_MenuExportarADisco.PictureVisible = True

                m_frm.m_oContextMenu.AddContextMenu(oGroupFichero3)
            End If


            'Quinto Grupo

            Dim oGroupVisado As New Gui.Forms.WinXPContextMenu
            oGroupVisado.ResourceKeyForText = "TextVisado"

            ' The Visado and Verificar groups are built in both modes, so their item fields are
            ' always assigned; in TORNERA mode they are hidden at the end instead of being left
            ' out.
            m_frm.m_MenuVisar = oGroupVisado.AddMenuItem("TextVisarOK", AddressOf m_frm.m_MenuVisar_Click)
            m_frm.m_MenuVisar.Enabled = False

            m_frm.m_oContextMenu.AddContextMenu(oGroupVisado)

            Dim oGroupVerificacion As New Gui.Forms.WinXPContextMenu
            oGroupVerificacion.ResourceKeyForText = "TextVerificar"

            m_frm.m_MenuVerificarIncorrecto = oGroupVerificacion.AddMenuItem("TextIncorrecto", AddressOf m_frm.m_MenuVerificarIncorrecto_Click)
            m_frm.m_MenuVerificarVerificado = oGroupVerificacion.AddMenuItem("TextRevisado", AddressOf m_frm.m_MenuVerificarVerificado_Click)
            m_frm.m_MenuAbrirCompendio = oGroupVerificacion.AddMenuItem("TextCompendioEstructura", AddressOf m_frm.m_MenuAbrirCompendio_Click)
            m_frm.m_MenuAbrirCompendio.Enabled = False

            ' The PDF picture key is set only for that connected user name; its visibility is not
            ' changed here.
            If EstadoDeUsuario.UsuarioConectado = "usuariodemo" Then
                m_frm.m_MenuAbrirCompendio.ResourceKeyForPicture = "imgiconopdf_16"
            End If
            m_frm.m_MenuGenerarCompendio = oGroupVerificacion.AddMenuItem("TextGenerarCompendio", AddressOf m_frm.m_MenuGenerarCompendio_Click)
            m_frm.m_MenuGenerarCompendio.ResourceKeyForPicture = "imgcorrectomenu"
            ' The generate-compendium item gets a picture key but keeps it hidden, and it starts
            ' disabled.
            m_frm.m_MenuGenerarCompendio.PictureVisible = False
            m_frm.m_MenuGenerarCompendio.Enabled = False


            m_frm.m_oContextMenu.AddContextMenu(oGroupVerificacion)

            'Sexto Grupo 

            Dim oGroupVistas As New Gui.Forms.WinXPContextMenu
            oGroupVistas.ResourceKeyForText = "TextVistas"

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The expand/collapse item is not kept in any field, so nothing else can toggle it
                ' through m_frm.
                oGroupVistas.AddMenuItem("TextExpandirContraerNodo", AddressOf m_frm.m_MenuExpandirContraer_Click)
            End If

            ' When m_bHayTrabajoProfesional is set, five view items are added. Both history items
            ' share m_MenuVistaHistorico_Click, and the versions and as-of-date items start
            ' disabled.
            If m_bHayTrabajoProfesional Then

                m_frm.m_MenuVistaDocumentos = oGroupVistas.AddMenuItem("TextVistadocumentos", AddressOf m_frm.m_MenuVistaDocumentos_Click)
                m_frm.m_MenuVistaHistoricoenvios = oGroupVistas.AddMenuItem("TextHistoricoenvios", AddressOf m_frm.m_MenuVistaHistorico_Click)
                m_frm.m_MenuVistaTematica = oGroupVistas.AddMenuItem("TextVistatematica", AddressOf m_frm.m_MenuVistaTematica_Click)
                m_frm.m_MenuVistaHistoricoversions = oGroupVistas.AddMenuItem("TextHistoricoversiones", AddressOf m_frm.m_MenuVistaHistorico_Click)
                m_frm.m_MenuVistaHistoricoversions.Enabled = False
                m_frm.m_MenuDocumentacionaFecha = oGroupVistas.AddMenuItem("TextVistaTematicaafecha", AddressOf m_frm.m_MenuDocumentacionaFechaDe_Click)
                m_frm.m_MenuDocumentacionaFecha.Enabled = False
            Else
                ' Otherwise only the document and send-history views are added, both with the same
                ' picture.
                m_frm.m_MenuVistaDocumentos = oGroupVistas.AddMenuItem("TextDocumentos", AddressOf m_frm.m_MenuVistaDocumentos_Click)
                m_frm.m_MenuVistaDocumentos.ResourceKeyForPicture = "imgMenuvista"
                m_frm.m_MenuVistaDocumentos.PictureVisible = True
                m_frm.m_MenuVistaHistoricoenvios = oGroupVistas.AddMenuItem("TextHistoricoenvios", AddressOf m_frm.m_MenuVistaHistorico_Click)
                m_frm.m_MenuVistaHistoricoenvios.ResourceKeyForPicture = "imgMenuvista"
                m_frm.m_MenuVistaHistoricoenvios.PictureVisible = True

            End If
            m_frm.m_oContextMenu.AddContextMenu(oGroupVistas)


            'Septimo grupo
            'una entrada para que quepa la opcion de selladormanualoperador e incidenciaaviso

            Dim oGroupSelladorManual As New Gui.Forms.WinXPContextMenu
            ' Untitled group for manual sealing, next/previous record navigation and refresh.
            oGroupSelladorManual.ResourceKeyForText = KEY_TEXTO_VACIO

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The same permission is tested on both sides of Or, so VisadoDigital alone
                ' decides whether the manual sealing item exists.
                If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.VisadoDigital) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.VisadoDigital) Then
                    m_frm.m_MenuSelladorManual = oGroupSelladorManual.AddMenuItem("TextSellarManual", AddressOf m_frm.MenuSellar)
                End If
            End If

            m_frm.m_MenuSiguiente = oGroupSelladorManual.AddMenuItem("TextExpedienteSiguiente", AddressOf m_frm.MenuNextExpediente)
            m_frm.m_MenuAnterior = oGroupSelladorManual.AddMenuItem("TextExpedienteAnterior", AddressOf m_frm.MenuPreviousExpediente)
            ' Next gets the left-arrow picture and previous gets the right-arrow picture.
            m_frm.m_MenuSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
            m_frm.m_MenuSiguiente.PictureVisible = True
            m_frm.m_MenuAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
            m_frm.m_MenuAnterior.PictureVisible = True

            'refrescar

            m_frm.m_MenuRefrescar = oGroupSelladorManual.AddMenuItem("TextRefrescar", AddressOf m_frm.Refrescar)
            m_frm.m_MenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_frm.m_MenuRefrescar.PictureVisible = True

            m_frm.m_oContextMenu.AddContextMenu(oGroupSelladorManual)

            'Octavo grupo

            'menu contextual con documentacion cfo 

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The CFO group is added only outside TORNERA mode and when bHayMenuCFO() returns
                ' True. Its name "CFO" and its fields on m_frm let other code find it.
                If bHayMenuCFO() Then
                    m_frm.WinMenuCFO = New Gui.Forms.WinXPContextMenu
                    m_frm.WinMenuCFO.ResourceKeyForText = KEY_TEXTO_VACIO
                    m_frm.WinMenuCFO.Name = "CFO"
                    m_frm.WinMenuCFOTramitacion = m_frm.WinMenuCFO.AddMenuItem("TextDocumentacionCFO", AddressOf MenuTramitacionCFO)

                    m_frm.m_oContextMenu.AddContextMenu(m_frm.WinMenuCFO)
                End If
            End If


            'ELIMINACION DE OPCIONES DEL MENU QUE APARECE NORMALMENTE 
            'En COAGESTUIO Mienstras se 
            'eliminaran aunque sera 
            'necesario para diferenciarlos 
            'para DELETE OPTIONS 
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' Hiding rather than removing keeps these groups and their item fields in place
                ' while they stay invisible in TORNERA mode.
                oGroupVisado.Visible = False
                oGroupVerificacion.Visible = False
            Else

            End If
        Catch ex As Generic.Log.LogSavedException
            ' An exception already logged further down is passed on without being logged again.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

End Class
