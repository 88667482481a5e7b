' Fills the details list view from the structure tree, sizes its columns by screen width, maps a
' node's trace status to a text, repaints selected tree nodes and writes a verification status
' onto the selected node. MostrarHijosEnListView walks a subtree and adds a row for each file
' node, calling EstablecerAnchoColumnasListViewArchivos after each row. The two verification
' handlers attach an inheritable attribute to the selected node, refresh the list and set the
' change flag on m_frm; chequearVerificado reads that attribute back over a subtree. Every method
' logs an unexpected exception remotely and throws LogSavedException, but passes an existing
' LogSavedException on untouched, so an error is logged only once as it climbs through recursive
' calls.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class FormEstructuraDocumentalCode


#Region "Rutina que muestra los hijos de los nodos elegidos e en el listview"
    ''' <summary>
    ''' Depth-first and pre-order: the node is handled first, then each child in order. Only file
    ''' nodes produce a row; folders contribute only through the recursion. Rows are appended and
    ''' the list is never cleared here, so any clearing is up to the caller.
    ''' </summary>
    Friend Sub MostrarHijosEnListView(ByVal oNodoActual As TreeNode, ByVal bPintarArchivosRutasInvalidas As Boolean)
        '-----------------------------------------------------------------------------------------'
        ' Descripción : Rutina que muestra los hijos del nodo elegido en el listview             '
        '-----------------------------------------------------------------------------------------'

        Try
            Dim oListViewItem As ListViewItem
            Dim oListViewSubItem As ListViewItem.ListViewSubItem
            Dim i As Integer
            Dim oTreeNodoArchivo As TreeNode
            Dim oTreeNode As TreeNode
            Dim oIdArchivo As Object
            Dim oRutaInvalida As Object


            oTreeNode = oNodoActual
            ' Runs for every node visited, folders included, before the file check and before the
            ' node's ImageIndex is copied into the row.
            PonIconoSegunNodo(oNodoActual)

            If ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                oListViewItem = New ListViewItem
                oListViewItem.Text = oTreeNode.Text
                ' The row carries the node's own Tag object.
                oListViewItem.Tag = oTreeNode.Tag
                oListViewItem.ImageIndex = oTreeNode.ImageIndex
                oIdArchivo = ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.ArchivoIdArchivo)
                ' The folder and status columns are only filled for files that have an id; a file
                ' without one gets a row showing just its name.
                If oIdArchivo IsNot Nothing Then
                    oListViewSubItem = New ListViewItem.ListViewSubItem
                    oListViewItem.SubItems.Add(oListViewSubItem)
                    ' The second column shows the parent node's text; a file node with no parent
                    ' would throw here and surface as LogSavedException.
                    oListViewSubItem.Text = oTreeNode.Parent.Text
                    oListViewSubItem = New ListViewItem.ListViewSubItem
                    oListViewItem.SubItems.Add(oListViewSubItem)
                    ' Late-bound Or on the attribute values: the row counts as complete when
                    ' either the required signature is completed or the file is marked as visado.
                    If ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.FirmaRequeridaCompletada) Or _
                    ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.Visado) Then
                        oListViewSubItem.Text = "Completos"
                    Else
                        ' Otherwise the two EstructuraIdDocumentacion values tested here also
                        ' count as complete; any other value shows the pending text.
                        If ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstructuraIdDocumentacion) = 8 Or _
                        ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstructuraIdDocumentacion) = -1 Then
                            oListViewSubItem.Text = "Completos"
                        Else
                            ' The pending resource text gets an "s" appended, matching the plural
                            ' "Completos".
                            oListViewSubItem.Text = ResourcesPool.GetString("TextPendiente") & "s"
                        End If
                    End If
                End If
                'Si el archivo es una ruta inválida que aparezca en Rojo:
                If bPintarArchivosRutasInvalidas Then
                    ' The attribute may be missing (Nothing); only a present value that converts
                    ' to True turns the row red.
                    oRutaInvalida = ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.ArchivoRutaInvalida)
                    If oRutaInvalida IsNot Nothing Then
                        If CBool(oRutaInvalida) Then oListViewItem.ForeColor = Drawing.Color.Red
                    End If
                End If

                m_frm.listViewDetalles.Items.Add(oListViewItem)
                ' This color is taken from the current node's ForeColor attribute and is applied
                ' after the item has been added to the list, unless the item is painted red above.
                If oListViewItem.ForeColor <> Drawing.Color.Red Then oListViewItem.ForeColor = CType(ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.ForeColor), System.Drawing.Color)
                ' Widths are recomputed after each file row, so a subtree with n files sizes the
                ' columns n times and one with no files never does.
                Call EstablecerAnchoColumnasListViewArchivos()
            End If
            ' Children are visited whatever the node's type, so any nodes hanging under a file
            ' node are listed too.
            For i = 0 To oNodoActual.Nodes.Count - 1
                oTreeNodoArchivo = oNodoActual.Nodes(i)
                Call MostrarHijosEnListView(oTreeNodoArchivo, bPintarArchivosRutasInvalidas)
            Next i
        Catch ex As LogSavedException
            ' Already logged further down, so it is passed on without logging again.
            Throw ex
        Catch ex As Exception
            ' Unexpected errors are logged once and replaced by LogSavedException, which every
            ' caller above just rethrows.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
    ''' <summary>
    ''' Column widths are chosen from the width of the screen that contains point (0,0). The
    ''' file-mode list is only sized when it already has columns, and then it needs at least four,
    ''' since the fourth is set to width 0 at the end to hide it.
    ''' </summary>
    Friend Sub EstablecerAnchoColumnasListViewArchivos()
        Try
            ' Example: a 1366-pixel screen skips this branch and takes the next one (200, 140,
            ' CONST_ANCHO5_COLUMNA_LISTVIEW); only below 1280 is the third column a fixed 80.
            If Screen.GetBounds(New Point(0, 0)).Width < 1280 Then
                m_frm.listViewDetalles.Columns(0).Width = 170
                m_frm.listViewDetalles.Columns(1).Width = 130
                m_frm.listViewDetalles.Columns(2).Width = 80
                If m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                    m_frm.ListViewModoArchivos.Columns(0).Width = 170
                    m_frm.ListViewModoArchivos.Columns(1).Width = 140
                    m_frm.ListViewModoArchivos.Columns(2).Width = 700
                End If
            ElseIf Screen.GetBounds(New Point(0, 0)).Width >= 1280 And Screen.GetBounds(New Point(0, 0)).Width < 1440 Then
                m_frm.listViewDetalles.Columns(0).Width = 200
                m_frm.listViewDetalles.Columns(1).Width = 140
                m_frm.listViewDetalles.Columns(2).Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                If m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                    m_frm.ListViewModoArchivos.Columns(0).Width = 170
                    m_frm.ListViewModoArchivos.Columns(1).Width = 140
                    m_frm.ListViewModoArchivos.Columns(2).Width = 700
                End If
            ElseIf Screen.GetBounds(New Point(0, 0)).Width >= 1440 And Screen.GetBounds(New Point(0, 0)).Width < 1600 Then
                m_frm.listViewDetalles.Columns(0).Width = 270
                m_frm.listViewDetalles.Columns(1).Width = 180
                m_frm.listViewDetalles.Columns(2).Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                If m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                    m_frm.ListViewModoArchivos.Columns(0).Width = 250
                    m_frm.ListViewModoArchivos.Columns(1).Width = 140
                    m_frm.ListViewModoArchivos.Columns(2).Width = 700
                End If
            ElseIf Screen.GetBounds(New Point(0, 0)).Width >= 1600 And Screen.GetBounds(New Point(0, 0)).Width < 1680 Then
                m_frm.listViewDetalles.Columns(0).Width = 290
                m_frm.listViewDetalles.Columns(1).Width = 200
                m_frm.listViewDetalles.Columns(2).Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                If m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                    m_frm.ListViewModoArchivos.Columns(0).Width = 250
                    m_frm.ListViewModoArchivos.Columns(1).Width = 140
                    m_frm.ListViewModoArchivos.Columns(2).Width = 700
                End If
            Else
                ' Reached at 1680 pixels and wider, e.g. 1920 gives 320 and 280 for the first two
                ' columns.
                m_frm.listViewDetalles.Columns(0).Width = 320
                m_frm.listViewDetalles.Columns(1).Width = 280
                m_frm.listViewDetalles.Columns(2).Width = CONST_ANCHO5_COLUMNA_LISTVIEW
                If m_frm.ListViewModoArchivos.Columns.Count > 0 Then
                    m_frm.ListViewModoArchivos.Columns(0).Width = 320
                    m_frm.ListViewModoArchivos.Columns(1).Width = 140
                    m_frm.ListViewModoArchivos.Columns(2).Width = 700
                End If
            End If
            If m_frm.ListViewModoArchivos.Columns.Count > 0 Then m_frm.ListViewModoArchivos.Columns(3).Width = 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

#End Region
#Region "Funciones "
    ''' <summary>
    ''' Maps the node's EstatusTraza attribute to a localized text. Tramitada and Excluida both give
    ''' the "TextExcluido" text, and any value not listed, including a missing attribute, falls to
    ''' the last case.
    ''' </summary>
    Private Function DameEstadoArchivoSegunEstatusTrazaEnNodo(ByVal oTreeNode As TreeNode) As String
        Try
            Dim EstatusTraza As Object
            EstatusTraza = ObtenerValorAtributoEnNodo(oTreeNode, TipoAtributos.EstatusTraza)

            Select Case EstatusTraza
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Anhadida
                    Return ResourcesPool.GetString("TextAnhadido")
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Importada
                    Return ResourcesPool.GetString("TextImportadoVersionAnterior")
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.SustituyendoImportada
                    Return ResourcesPool.GetString("TextSustituyeImportado")
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Sustituida
                    Return ResourcesPool.GetString("TextSustituido")
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Tramitada
                    Return ResourcesPool.GetString("TextExcluido")
                Case ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Excluida
                    Return ResourcesPool.GetString("TextExcluido")
                Case Else
                    Return ResourcesPool.GetString("Texttramitado")
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try


    End Function
    ''' <summary>
    ''' First restores each deselected node to the colour stored in its ForeColor attribute,
    ''' skipping nodes that are still selected, then paints every selected node with the system
    ''' highlight text colour. The second pass means a node in both lists always ends up
    ''' highlighted.
    ''' </summary>
    Friend Sub RepintaSeleccionados()
        Try
            If m_frm.treeEstructura.DeSelectedNodes IsNot Nothing AndAlso _
                m_frm.treeEstructura.DeSelectedNodes.Count > 0 Then
                For Each oNodo As TreeNode In m_frm.treeEstructura.DeSelectedNodes
                    If Not m_frm.treeEstructura.SelectedNodes.Contains(oNodo) Then
                        oNodo.ForeColor = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ForeColor), System.Drawing.Color)
                    End If
                Next
            End If
            If m_frm.treeEstructura.SelectedNodes IsNot Nothing AndAlso _
                 m_frm.treeEstructura.SelectedNodes.Count > 0 Then
                For Each oNodo As TreeNode In m_frm.treeEstructura.SelectedNodes
                    oNodo.ForeColor = Drawing.SystemColors.HighlightText
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Expands the tree starting from its first root node. Only while m_bFormLoad is set and a node
    ''' is selected, a selected node marked Contraido is collapsed again and the mark is cleared, so
    ''' later visibility changes leave it expanded; the view is then scrolled to the first root.
    ''' </summary>
    Friend Sub OnVisibleChanged()
        Try
            If m_frm.treeEstructura.Nodes.Count > 0 Then
                Call ExpandirNodos(m_frm.treeEstructura.Nodes(0))
                If m_bFormLoad AndAlso m_frm.treeEstructura.SelectedNode IsNot Nothing Then
                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Contraido) Then
                        m_frm.treeEstructura.SelectedNode.Collapse()
                        m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "Contraido", TipoAtributos.Contraido, False, GetType(Boolean), False)
                    End If
                    m_frm.treeEstructura.Nodes(0).EnsureVisible()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "Imprimir Hoja de Firmantes y Verificadores y Hoja de Información del expediente."
    ''' <summary>
    ''' Post-order: each node's children are added to m_oArrayNodosBorrados before the node itself,
    ''' so every node follows all of its descendants in that list. A childless node adds only
    ''' itself.
    ''' </summary>
    Private Sub IntroducirNodosEnListaBorrados(ByVal oNodoRaiz As TreeNode)
        Try
            Dim iNumNodosNivel1 As Integer
            Dim i As Integer
            Dim oTreeNodoHijo As TreeNode
            iNumNodosNivel1 = oNodoRaiz.Nodes.Count - 1

            For i = 0 To iNumNodosNivel1
                oTreeNodoHijo = oNodoRaiz.Nodes(i)
                Call IntroducirNodosEnListaBorrados(oTreeNodoHijo)
            Next i
            m_oArrayNodosBorrados.Add(oNodoRaiz)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "Evento manejador: asignar el estado de verificado"
    ''' <summary>
    ''' Builds an ArchivoEstatusVerificado attribute with the value Verificado, marked Heredable,
    ''' and assigns it to the selected node before refreshing the list.
    ''' </summary>
    Friend Sub m_MenuVerificarVerificado_Click()
        Try
            Dim oNodoActual As TreeNode
            oNodoActual = m_frm.treeEstructura.SelectedNode
            If oNodoActual IsNot Nothing Then
                'Tenemos que poner el NodoSeleccionado a verificado, por el atributo:
                Dim oAtributoVerificadoIncorrecto As AtributoEstructuraDocumental
                oAtributoVerificadoIncorrecto = New AtributoEstructuraDocumental
                oAtributoVerificadoIncorrecto.TipoDeAtributo = TipoAtributos.ArchivoEstatusVerificado
                oAtributoVerificadoIncorrecto.TipoValor = GetType(TiposEstadoVerificado)
                oAtributoVerificadoIncorrecto.Valor = TiposEstadoVerificado.Verificado
                oAtributoVerificadoIncorrecto.Nombre = "Verificado"
                oAtributoVerificadoIncorrecto.Heredable = True
                AsignarAtributoANodo(oAtributoVerificadoIncorrecto, oNodoActual)
                Call ActualizarListView()
            End If
            ' The change flag is set even when no node is selected and nothing was written.
            m_frm.m_bCambiosEstructuraDocumental = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "Evento manejador: asignar el estado de verificado incorrecto"
    ''' <summary>
    ''' Same as the Verificado handler, but the stored value is TiposEstadoVerificado.Revisado.
    ''' </summary>
    Friend Sub m_MenuVerificarIncorrecto_Click()
        Try
            Dim oNodoActual As TreeNode
            oNodoActual = m_frm.treeEstructura.SelectedNode
            If oNodoActual IsNot Nothing Then
                'Tenemos que poner el NodoSeleccionado a verificado incorrecto, por el atributo:
                Dim oAtributoVerificadoIncorrecto As AtributoEstructuraDocumental
                oAtributoVerificadoIncorrecto = New AtributoEstructuraDocumental
                oAtributoVerificadoIncorrecto.TipoDeAtributo = TipoAtributos.ArchivoEstatusVerificado
                oAtributoVerificadoIncorrecto.TipoValor = GetType(TiposEstadoVerificado)
                oAtributoVerificadoIncorrecto.Valor = TiposEstadoVerificado.Revisado
                oAtributoVerificadoIncorrecto.Nombre = "Verificado"
                oAtributoVerificadoIncorrecto.Heredable = True
                AsignarAtributoANodo(oAtributoVerificadoIncorrecto, oNodoActual)
                Call ActualizarListView()
            End If
            ' The list is refreshed here whether or not a node was selected.
            Call ActualizarListView()
            m_frm.m_bCambiosEstructuraDocumental = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "Función que chequea la verificación del expediente"
    ''' <summary>
    ''' Returns True only when every file node in the subtree has the status Verificado; the first
    ''' file with any other status stops the search with False. A non-file node with no children
    ''' keeps the default True, and a file node's own children are not examined. Example: a folder
    ''' holding one Verificado file and one Revisado file gives True for the first and False for the
    ''' second, so the folder returns False.
    ''' </summary>
    Private Function chequearVerificado(ByVal tNodeRaiz As TreeNode) As Boolean
        Try
            Dim Hijo As Integer
            chequearVerificado = True
            Select Case CType(ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Fichero
                    'Comprueba que el tipo de verificación sea correcto
                    If ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.ArchivoEstatusVerificado) = TiposEstadoVerificado.Verificado Then
                        Return True
                    Else
                        Return False
                    End If
                Case Else
                    'Busca más archivos en caso de no encontrar un archivo ya que podria ser una carpeta mal maquetada.
                    For Hijo = 0 To tNodeRaiz.Nodes.Count - 1
                        If Not chequearVerificado(tNodeRaiz.Nodes(Hijo)) Then
                            Return False
                        End If
                    Next Hijo
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#End Region
#Region "Inicializar Barra (Progress Bar)"
    Private Sub InicializaLaBarra(ByVal iNSteps As Integer, Optional ByVal sText As String = "", Optional ByVal bVisible As Boolean = True)
        Try
            ' Forces the control's handle to be created before its properties are set.
            m_frm.ProgressBarWorking.CreateControl()
            m_frm.ProgressBarWorking.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
            m_frm.ProgressBarWorking.BorderStyle = BorderStyle.None

            ' The step count is capped at NSTEPS: any request at or above it uses NSTEPS, and a
            ' smaller request is used as given.
            If iNSteps >= NSTEPS Then
                m_frm.ProgressBarWorking.TotalNumberOfSteps = NSTEPS
            Else
                m_frm.ProgressBarWorking.TotalNumberOfSteps = iNSteps
            End If
            m_frm.WinLabelProgressBar.Text = sText
            ' The working panel is shown unless the caller passes False, while the label takes the
            ' given text, empty by default.
            m_frm.WinPanelWorking.Visible = bVisible
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
End Class
