' Shows a tree view in a popup in place of a normal drop-down list, using a combo box as the
' visible part. A left click on the combo opens or closes the popup, and the tree is collapsed or
' expanded each time it opens. Choosing a leaf node puts that node's path into the combo as its
' only item, stores the node, raises SelectedNodeChanged and closes the popup. m_bIsOpening tells
' the selection handler to ignore the selection changes made while the popup is being prepared.
' WinComboBoxItem is the list item used for this.
Imports Generic.Databases
Imports Generic.Log.Client
Imports Generic.Log

''' <summary>
''' List item whose ToString returns DisplayText, so a combo box shows that text; WinComboTree puts
''' the same path in both Value and DisplayText.
''' </summary>
Public Class WinComboBoxItem
	Private m_oValue As Object
	Private m_sText As String

	Public Property DisplayText() As String
		Get
			Return Me.m_sText
		End Get
		Set(ByVal value As String)
			Me.m_sText = value
		End Set
	End Property

	Public Overrides Function ToString() As String
		Return Me.m_sText
	End Function

	Public Property Value() As Object
		Get
			Return Me.m_oValue
		End Get
		Set(ByVal value As Object)
			Me.m_oValue = value
		End Set
	End Property

End Class

Public Class WinComboTree
	Inherits Gui.Forms.WinComboBox

       Private WithEvents m_dropDown As Syncfusion.Windows.Forms.PopupControlContainer
       Public WithEvents m_tree As WinTreeView
       ''' <summary>
       ''' Stays Nothing until a leaf is chosen; after that it changes only when a leaf with a path
       ''' different from the current Text is selected.
       ''' </summary>
       Public SelectedNode As TreeNode

	''' <summary>
	''' oNode is the chosen leaf and sPath is its path, the same text the combo now shows.
	''' </summary>
	Public Event SelectedNodeChanged(ByVal sender As Object, ByVal oNode As TreeNode, ByVal sPath As String)

	Public Sub New()
		MyBase.New()
		Try
			m_tree = New WinTreeView
               m_dropDown = New Syncfusion.Windows.Forms.PopupControlContainer

			' The tree fills the popup, so DropDownHeight and OnResize size the visible tree.
			m_dropDown.Controls.Add(m_tree)

			m_dropDown.ParentControl = Me
               m_dropDown.FakeFocus = True

			' DropDownList stops typing, so the text can only change through a tree selection.
			Me.DropDownStyle = ComboBoxStyle.DropDownList
			m_tree.HideSelection = False

			m_tree.Dock = DockStyle.Fill
			Me.Text = ""

			m_bIsOpening = False


		Catch oEx As LogSavedException
			' An exception that is already logged is passed on unchanged; any other exception is
			' logged remotely once and replaced by LogSavedException, a pattern repeated
			' throughout.
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	Private m_bIsOpening As Boolean
	''' <summary>
	''' Works as a toggle: if the popup is showing, it is closed as cancelled and the tree is left
	''' alone.
	''' </summary>
	Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
		Try

			If Me.m_dropDown.IsShowing Then
				m_dropDown.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Canceled)
			Else
				' Collapsing, expanding and selecting the first root can raise AfterSelect;
				' without this flag a root with no children would be committed at once and the
				' popup would close as soon as it opened.
				m_bIsOpening = True
				If Me.m_bCollapseItemsOnDropDown Then
					m_tree.CollapseAll()
				Else
					m_tree.ExpandAll()
				End If

				If Me.m_tree.Nodes.Count > 0 Then
					Me.m_tree.SelectedNode = Me.m_tree.Nodes(0)
				End If

				m_bIsOpening = False

				Me.m_dropDown.ShowPopup(Point.Empty)
			End If

		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
		Try
			MyBase.OnResize(e)
			' The null check covers resize calls made before the constructor has created the
			' popup; the popup width always follows the combo width.
			If Me.m_dropDown IsNot Nothing Then Me.m_dropDown.Width = Me.Width
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Private Const WM_LEFTMOUSEBUTTONDOWN As Int32 = &H201
	Private Const WM_LEFTMOUSEBUTTONDBLCLICK As Int32 = &H203
	''' <summary>
	''' Left button down and double click are kept from the base combo and toggle the popup instead,
	''' so a second click closes it; all other messages go to the base.
	''' </summary>
	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		Try
			If (m.Msg = WM_LEFTMOUSEBUTTONDOWN) OrElse (m.Msg = WM_LEFTMOUSEBUTTONDBLCLICK) Then
				OnDropDown(New EventArgs)
			Else
				MyBase.WndProc(m)
			End If
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub


	Private Sub m_tree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles m_tree.AfterSelect
		Try
			If Not m_bIsOpening Then
				If Not Me.m_tree.SelectedNode Is Nothing Then
					' Only leaves commit a choice; selecting a branch node leaves the popup open
					' so the user can go deeper.
					If Me.m_tree.SelectedNode.Nodes.Count = 0 Then
						If Me.m_tree.SelectedPath <> Me.Text Then
							Me.Text = Me.m_tree.SelectedPath
                               Me.SelectedNode = Me.m_tree.SelectedNode

							Dim oItem As New WinComboBoxItem
							oItem.Value = Me.m_tree.SelectedPath
							oItem.DisplayText = Me.m_tree.SelectedPath
							' The list is cleared and holds one item at index 0 so the
							' DropDownList combo can show the path.
							Me.Items.Clear()

							Me.Items.Add(oItem)
							Me.SelectedIndex = 0

							RaiseEvent SelectedNodeChanged(Me, Me.m_tree.SelectedNode, Me.m_tree.SelectedPath)
						End If
						' The popup closes even when the chosen path equals the current text, and
						' no event is raised in that case.
						m_dropDown.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Done)
					End If
				End If
			End If
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Private Sub m_tree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_tree.MouseDown
		Try
			' Selects the node under the pointer when the button is pressed; a click on empty
			' space gives Nothing, which AfterSelect ignores.
			Me.m_tree.SelectedNode = Me.m_tree.GetNodeAt(New Point(e.X, e.Y))
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Left empty, like SetItemsCore, so the base item handling does nothing; the single item is
	''' set in m_tree_AfterSelect.
	''' </summary>
	Protected Overrides Sub RefreshItem(ByVal index As Integer)
	End Sub

	Protected Overrides Sub SetItemsCore(ByVal items As System.Collections.IList)
	End Sub


	Public Overrides Sub ChangeColor()
		Try
			Try
			Catch ex As Exception

			End Try
			m_tree.ChangeColor()
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub


	Private m_bCollapseItemsOnDropDown As Boolean
	''' <summary>
	''' Read each time the popup opens: True collapses every node, False expands every node.
	''' </summary>
	Public Property CollapseItemsOnDropDown() As Boolean
		Get
			Try
				Return m_bCollapseItemsOnDropDown
			Catch oEx As LogSavedException
				Throw oEx
			Catch ex As Exception
				LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
		Set(ByVal value As Boolean)
			Try
				m_bCollapseItemsOnDropDown = value
			Catch oEx As LogSavedException
				Throw oEx
			Catch ex As Exception
				LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Set
	End Property


	''' <summary>
	''' Only the height can be set here, because OnResize overwrites the popup width.
	''' </summary>
	Public Property DropDownHeight() As Integer
		Get
			Try
				Return Me.m_dropDown.Height
			Catch oEx As LogSavedException
				Throw oEx
			Catch ex As Exception
				LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As Integer)
			Try
				Me.m_dropDown.Height = value
			Catch oEx As LogSavedException
				Throw oEx
			Catch ex As Exception
				LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Set
	End Property
End Class
