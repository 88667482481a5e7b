Imports Gui.Forms

''' <summary>
''' Tree of the document-structure screens that lets the user pick several nodes at once: Ctrl+click
''' adds a node to the selection or takes it out, any other selection leaves only the new node picked.
''' SelectedNodes holds the picked nodes and DeSelectedNodes the ones the last change dropped, so the
''' screen can give them back their own colours (FormEstructuraDocumentalCode.RepintaSeleccionados).
''' </summary>
Public Class MultiSelectTreeview
    Inherits WinTreeView

    Private m_lSelectedNodes As New List(Of TreeNode)
    Private m_lDeSelectedNodes As New List(Of TreeNode)
    Private m_oSelectedNodeInSelectedNodes As TreeNode
    Private m_cSelectedNodeBackColor As Color = SystemColors.Highlight
    Private m_bCambiandoSeleccion As Boolean

    ''' <summary>
    ''' The picked nodes, in the order they were picked. Setting Nothing leaves an empty selection.
    ''' </summary>
    Public Property SelectedNodes() As List(Of TreeNode)
        Get
            Return m_lSelectedNodes
        End Get
        Set(ByVal value As List(Of TreeNode))
            m_lDeSelectedNodes = New List(Of TreeNode)(m_lSelectedNodes)
            m_lSelectedNodes = If(value, New List(Of TreeNode))
            PintarSeleccion()
        End Set
    End Property

    ''' <summary>
    ''' The nodes that the last change of the selection took out of it.
    ''' </summary>
    Public ReadOnly Property DeSelectedNodes() As List(Of TreeNode)
        Get
            Return m_lDeSelectedNodes
        End Get
    End Property

    ''' <summary>
    ''' Back colour of the picked nodes.
    ''' </summary>
    Public Property SelectedNodeBackColor() As Color
        Get
            Return m_cSelectedNodeBackColor
        End Get
        Set(ByVal value As Color)
            m_cSelectedNodeBackColor = value
            PintarSeleccion()
        End Set
    End Property

    ''' <summary>
    ''' The node of the selection the tree stands on; setting it makes it the tree's SelectedNode
    ''' without changing the selection.
    ''' </summary>
    Public Property SelectedNodeInSelectedNodes() As TreeNode
        Get
            Return m_oSelectedNodeInSelectedNodes
        End Get
        Set(ByVal value As TreeNode)
            m_oSelectedNodeInSelectedNodes = value
            If value IsNot Nothing AndAlso value.TreeView Is Me Then
                m_bCambiandoSeleccion = True
                Try
                    Me.SelectedNode = value
                Finally
                    m_bCambiandoSeleccion = False
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Takes one node out of the selection.
    ''' </summary>
    Public Sub RemoveNodeInSelectedNodes(ByVal oNodo As TreeNode)
        If m_lSelectedNodes.Remove(oNodo) Then
            m_lDeSelectedNodes = New List(Of TreeNode)
            m_lDeSelectedNodes.Add(oNodo)
            PintarSeleccion()
        End If
    End Sub

    ''' <summary>
    ''' Puts a node in the selection (bSeleccionar True) or takes it out, as a Ctrl+click would.
    ''' </summary>
    Public Sub ToggleNode(ByVal oNodo As TreeNode, ByVal bSeleccionar As Boolean)
        m_lDeSelectedNodes = New List(Of TreeNode)
        If bSeleccionar Then
            If Not m_lSelectedNodes.Contains(oNodo) Then m_lSelectedNodes.Add(oNodo)
        ElseIf m_lSelectedNodes.Remove(oNodo) Then
            m_lDeSelectedNodes.Add(oNodo)
        End If
        PintarSeleccion()
    End Sub

    Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
        If Not m_bCambiandoSeleccion AndAlso e.Node IsNot Nothing Then
            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                m_lDeSelectedNodes = New List(Of TreeNode)
                If m_lSelectedNodes.Contains(e.Node) AndAlso m_lSelectedNodes.Count > 1 Then
                    m_lSelectedNodes.Remove(e.Node)
                    m_lDeSelectedNodes.Add(e.Node)
                ElseIf Not m_lSelectedNodes.Contains(e.Node) Then
                    m_lSelectedNodes.Add(e.Node)
                End If
            Else
                m_lDeSelectedNodes = New List(Of TreeNode)(m_lSelectedNodes)
                m_lDeSelectedNodes.Remove(e.Node)
                m_lSelectedNodes = New List(Of TreeNode)
                m_lSelectedNodes.Add(e.Node)
            End If
            m_oSelectedNodeInSelectedNodes = e.Node
            PintarSeleccion()
        End If
        MyBase.OnAfterSelect(e)
    End Sub

    Private Sub PintarSeleccion()
        For Each oNodo As TreeNode In m_lDeSelectedNodes
            If Not m_lSelectedNodes.Contains(oNodo) Then oNodo.BackColor = Color.Empty
        Next
        For Each oNodo As TreeNode In m_lSelectedNodes
            oNodo.BackColor = m_cSelectedNodeBackColor
        Next
    End Sub

End Class
