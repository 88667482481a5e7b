' Wraps a Windows Forms combo box with a read-only display mode, mandatory and optional colouring,
' prefix search as the user types, and its own data binding. Data binding has two modes. A
' DataSet, DataTable or DataView becomes a list of WinComboBoxItem entries with a blank entry at
' index 0. Any other source is bound to the base control directly. The shadowed SelectedIndex,
' SelectedValue and SelectedItem hide the blank entry, so callers see data rows from 0. In View
' mode a WinLabel placed over the combo shows its text; the Text, SelectedValueChanged and Visible
' members keep the label in step.
Imports Gui
Imports System.Windows.Forms.ComboBox
Imports System.Drawing
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities

Public Class WinComboBox
	Inherits System.Windows.Forms.ComboBox
	Implements IToolTipable, IMultiModeDisplayable, IColorChanged

#Region "Miembros Privados"
	''' <summary>
	''' Tooltip resource key, also copied to the read-only label so the tooltip still appears in
	''' View mode.
	''' </summary>
	Private m_sKeyForTooltip As String

       '''<summary>Es la etiqueta que muestra el valor del control
       'si no esta en modo escritura</summary>
       Private m_labelReadOnlyMode As WinLabel

       '''<summary>Es el modo actual de presentación del control</summary>
       Private m_iDisplayMode As DisplayModes

       '''<summary>Contiene el modo de edición del control</summary>
       Private m_iEditionMode As EditionModes

       ''' <summary>
       ''' Text the combo would hold after the current keystroke, built in OnKeyPress and used for
       ''' the prefix search.
       ''' </summary>
       Private m_sInnerText As String

       '''<summary>Indica si se modifica el text del combo mientras
       'se va escribiendo entre sus datos</summary>
       Private m_bAutoComplete As Boolean

       '''<summary>Las propiedades de origen de datos implementadas es la forma "Reporting Services"</summary>
       Private m_oDataSource As Object
       Private m_sValueMember As String
       Private m_sDisplayMember As String
       ''' <summary>
       ''' True when the source was bound to the base control as an IList; False in table mode,
       ''' where index 0 is the blank entry and every index is shifted by one.
       ''' </summary>
       Private m_bIsList As Boolean

#End Region

	Private Const KEY_BACKSPACE As Integer = 8

#Region "Constructor"
	Public Sub New()
		' MyBase.New runs before this body, so the label is Nothing until the next line; the Text
		' setter checks for that.
		MyBase.New()

		Try
			' The label is created hidden and is only added to the parent's controls later, in
			' BuildLabel, once the combo has a parent.
			m_labelReadOnlyMode = New WinLabel
			m_labelReadOnlyMode.Visible = False
			m_iDisplayMode = DisplayModes.Edit
			Me.Font = New Font("Tahoma", 10)
			' DropDownList is the default, so OnKeyPress's prefix search only runs if a caller
			' switches to DropDown and enables AutoComplete.
			Me.DropDownStyle = ComboBoxStyle.DropDownList
			m_labelReadOnlyMode.ForeColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
			m_labelReadOnlyMode.Font = Me.Font
			m_labelReadOnlyMode.TextAlign = HorizontalAlignment.Left
			m_labelReadOnlyMode.EmbeddedInControl = True
			m_bAutoComplete = False
			m_oDataSource = Nothing
			m_bIsList = False
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try 
	End Sub
#End Region

#Region "Métodos Públicos"

#Region "Propiedades Públicas"
	'*******************************************************************
	'* Nombre: CurrentEditionMode
	'* Descripcion: Obtiene o establece el modo de edición del control
	'*******************************************************************
	Public Property CurrentEditionMode() As EditionModes
		Get
			Try
				Return m_iEditionMode
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As EditionModes)
			Try
				' Only the two mandatory states change the background; any other edition mode
				' keeps the current BackColor.
				Select Case value
					Case EditionModes.Mandatory
						Me.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
					Case EditionModes.NotMandatory
						Me.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
				End Select
				m_iEditionMode = value
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex, CInt(value))
				Throw New LogSavedException
			End Try

		End Set
	End Property
	'*************************************************************
	'* Nombre: ResourceKeyForTooltip
	'* Descripcion: Establece la clave del archivo de recursos 
	'* que contendra el texto que se mostrara en el tooltip del 
	'* control
	'*************************************************************
	Public Property ResourceKeyForTooltip() As String Implements Gui.IToolTipable.ResourceKeyForTooltip
		Get
			Try
				Return m_sKeyForTooltip
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
		Set(ByVal sKey As String)
			Try
				m_sKeyForTooltip = sKey
				' Setting the key on the label as well keeps the tooltip working while the combo
				' is hidden in View mode.
				m_labelReadOnlyMode.ResourceKeyForTooltip = sKey
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Set
	End Property
	'*********************************************************
	'* Nombre: AutoComplete
	'* Descripcion: Indica si se permite modificar el texto de
	'* del combo para buscar el item a seleccionar mientras
	'* se escribe
	'*********************************************************
	Public Property AutoComplete() As Boolean
		Get
			Try
				Return m_bAutoComplete
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
		Set(ByVal value As Boolean)
			Try
				m_bAutoComplete = value
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
#End Region

#Region "Métodos Publicos"
	'**************************************************************
	'* Nombre: ChangeDisplayMode
	'* Descripcion: Implemetacion del método de la interface de 
	'* control multimodal, establece el modo de presentación del 
	'* control 
	'**************************************************************
	Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
		' The mode is stored before the Try so that Visible and GetCurrentState see the new mode
		' even if building the label fails.
		m_iDisplayMode = iMode
		Try
			Select Case iMode
				Case DisplayModes.View 'Modo lectura
					' The label is rebuilt every time View mode starts, so it picks up the combo's
					' current location, size, font and text before it replaces the combo on
					' screen.
					BuildLabel()
					m_labelReadOnlyMode.Visible = True
					Me.Hide()

				Case DisplayModes.Edit 'Modo Escritura
					m_labelReadOnlyMode.Visible = False
					Me.Show()

			End Select
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
	'**************************************************************
	'* Nombre: ChangeEditionMode
	'* Descripcion: Implemetacion del método de la interface de 
	'* control multimodal, establece el modo de edición del 
	'* control
	'**************************************************************
	Public Sub ChangeEditionMode(ByVal iMode As EditionModes)
		Try
			' Goes through the property so the background colour is applied along with the stored
			' mode.
			Me.CurrentEditionMode = iMode
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
#End Region

#Region "Manejadores de Eventos"
	Private Sub WinComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged
		Try
			' Keeps the read-only label showing the newly selected text, including in View mode.
			m_labelReadOnlyMode.Text = Me.Text
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

#End Region

#Region "Métodos Privados"
	'*******************************************************************
	'* Nombre: BuildLabel
	'* Descripcion: Construye la etiqueta y la anexa a los controles
	'* padre e hijo
	'*******************************************************************
	Private Sub BuildLabel()
		Try
			m_labelReadOnlyMode.Location = Me.Location
			m_labelReadOnlyMode.Name = "label" + Me.Name
			m_labelReadOnlyMode.Size = Me.Size
			m_labelReadOnlyMode.TabIndex = Me.TabIndex
			m_labelReadOnlyMode.Anchor = Me.Anchor
			m_labelReadOnlyMode.Font = Me.Font
			' The label is added to the parent only once, when it has no parent yet; if the combo
			' has no parent either, nothing is attached and a later call retries.
			If m_labelReadOnlyMode.Parent Is Nothing Then
				If Not Me.Parent Is Nothing Then
					Me.Parent.Controls.Add(m_labelReadOnlyMode)
					m_labelReadOnlyMode.ForeColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
					' The label's background copies the container's, so in View mode it blends
					' into the form instead of looking like an input.
					m_labelReadOnlyMode.BackColor = Me.Parent.BackColor
				End If
			Else
				m_labelReadOnlyMode.ForeColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
				m_labelReadOnlyMode.BackColor = m_labelReadOnlyMode.Parent.BackColor
			End If

			m_labelReadOnlyMode.Text = Me.Text
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
	Protected Overrides Sub OnCreateControl()
		Try
			' Runs when the control is first created, so the label is attached as soon as the
			' combo sits in a container.
			BuildLabel()
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
	Public Function GetCurrentState() As ControlStates
		Try
			' This is the shadowed SelectedIndex, so in table mode the blank entry reads as -1 and
			' counts as ContentKO, the same as no selection.
			If Me.SelectedIndex > -1 Then
				' Focus is reported only in Edit mode; a valid selection shown in View mode is
				' always ContentOK.
				If m_iDisplayMode = DisplayModes.Edit Then
					If Me.Focused Then
						Return ControlStates.Focused
					Else
						Return ControlStates.ContentOK
					End If
				Else
					Return ControlStates.ContentOK
				End If
			Else
				Return ControlStates.ContentKO
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function
#End Region

#End Region

#Region "Métodos Protegidos"
	'***********************************************************************************
	'* Nombre: OnKeyPress [Metodo de instancia]
	'* Descripción: Manejador del evento de presión de un teclado
	'* En el caso de que el combo sea editable y con popcode lista, en caso de recibir 
	'* una letra, un digito o un separador, busca el texto que inicia con la secuencia
	'* de caracteres. Si lo encuentra lo selecciona, si no se queda sin selección
	'* Parámetros: [e] Parámetro que tiene un objeto keyPressEventArgs que contiene los 
	'*                 datos de un evento
	'**********************************************************************************
	Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
		Dim iItem As Integer

		Try
			' Prefix search runs only for an editable DropDown with AutoComplete on; every other
			' key or style goes to the base handler.
			If Me.DropDownStyle = ComboBoxStyle.DropDown AndAlso m_bAutoComplete Then
				If Char.IsLetterOrDigit(e.KeyChar) OrElse _
				   Char.IsSeparator(e.KeyChar) OrElse _
				   Char.IsPunctuation(e.KeyChar) Then
					' The new text either appends the key or replaces the highlighted range. For
					' example, Text "Mad" with SelectionStart 1 and SelectionLength 2, typing "o",
					' gives "M" + "o" + "" = "Mo".
					If SelectionLength = 0 Then
						m_sInnerText = Me.Text + CStr(e.KeyChar)
					Else
						If SelectionStart < 0 Then
							SelectionStart = 0
						End If
						m_sInnerText = Me.Text.Substring(0, SelectionStart) + _
							CStr(e.KeyChar) + _
							Me.Text.Substring(SelectionStart + SelectionLength)

					End If

					' FindString returns the base-list index of the first item whose text starts
					' with the typed text, or -1.
					iItem = Me.FindString(m_sInnerText)
					If iItem <> Me.SelectedIndex Then
						' In table mode a match at the blank entry (index 0), or no match (-1),
						' leaves the control with no real item selected.
						If iItem < Me.Items.Count AndAlso iItem >= 0 AndAlso _
						   (iItem > 0 OrElse m_bIsList OrElse m_oDataSource Is Nothing) Then
							' In table mode the shadowed setter adds one again, so writing iItem -
							' 1 lands the base control on iItem.
							If Not m_bIsList AndAlso (Not m_oDataSource Is Nothing) Then
								'Se trabaja en la representación del desplegable
								Me.SelectedIndex = iItem - 1
							Else
								'Se trabaja en la lista subyacente
								Me.SelectedIndex = iItem
							End If
						Else
							Me.SelectedIndex = -1
						End If
					End If
					' With no match, the typed text is written back and the caret goes to its end.
					' With a match, the caret goes after the typed prefix and the rest of the
					' item's text is highlighted, so the next key replaces it.
					If Me.SelectedIndex = -1 Then
						Me.Text = m_sInnerText
						Me.SelectionLength = 0
						Me.SelectionStart = m_sInnerText.Length
					Else
						Me.SelectionStart = m_sInnerText.Length
						Me.SelectionLength = Me.Text.Length

					End If
					' Marks the key as handled so the base control does not insert the character a
					' second time.
					e.Handled = True
				Else
					MyBase.OnKeyPress(e)
				End If
			Else
				MyBase.OnKeyPress(e)
			End If
		Catch ex As LogSavedException
		Catch ex As Exception
			' Unlike the other members, errors here are only logged, never rethrown, so a failed
			' keystroke does not propagate out of the key event.
			Client.SaveErrorInRemoteLogFile(ex)
		End Try
	End Sub

#End Region

#Region "Funciones y Métodos Ofrecidos"

#Region "Métodos Privados"
	'***********************************************************************
	' Nombre: 		RebuildList [Metodo de instancia]										  
	' Descripción:  Este metodo reconstruye la lista del componente de 
	'               acuerdo a su origen de datos.											  
	' Parámetros: 	No recibe parámetros													  
	' Resultado: 	No retorna resultado
	'***********************************************************************
	Private Sub RebuildList()
		Dim oDataView As DataView
		Dim oList As System.Collections.IList
		Dim i As Integer
		Dim oComboBoxItem As WinComboBoxItem

		Try
			If Not MyBase.DataSource Is Nothing Then
				' The base binding is cleared first, because in table mode items are added by hand
				' and a bound DataSource would otherwise supply the list.
				MyBase.DataSource = Nothing
			End If
			Me.Items.Clear()
			If Not m_oDataSource Is Nothing Then
				' A DataSet uses only its first table, and tables and views are all read through a
				' DataView. Anything else that implements IList is bound directly.
				If TypeOf m_oDataSource Is DataSet Then
					oDataView = New DataView(DirectCast(m_oDataSource, DataSet).Tables(0))
				ElseIf TypeOf m_oDataSource Is DataTable Then
					oDataView = New DataView(DirectCast(m_oDataSource, DataTable))
				ElseIf TypeOf m_oDataSource Is DataView Then
					oDataView = DirectCast(m_oDataSource, DataView)
				ElseIf TypeOf m_oDataSource Is Collections.IList Then
					oList = DirectCast(m_oDataSource, System.Collections.IList)
				End If

				' The blank entry is added before the mode is known; its Value is Nothing, which
				' is how SelectedValue reports that no real item is chosen.
				oComboBoxItem = New WinComboBoxItem
				oComboBoxItem.DisplayText = IIf(m_sTextoPrimerElemento Is Nothing, "", m_sTextoPrimerElemento)
				oComboBoxItem.Value = Nothing
				Me.Items.Add(oComboBoxItem)
				If Not oDataView Is Nothing Then
					m_bIsList = False
					For i = 0 To oDataView.Count - 1
						oComboBoxItem = New WinComboBoxItem

						oComboBoxItem.DisplayText = oDataView.Item(i).Item(m_sDisplayMember)
						' Without a ValueMember, each item's value is its display text.
						If m_sValueMember Is Nothing Then
							oComboBoxItem.Value = oComboBoxItem.DisplayText
						Else
							oComboBoxItem.Value = oDataView.Item(i).Item(m_sValueMember)
						End If
						Me.Items.Add(oComboBoxItem)
					Next i

					' The base control then shows WinComboBoxItem.DisplayText and reads its Value.
					MyBase.DisplayMember = "DisplayText"
					MyBase.ValueMember = "Value"
				Else
					'Se trabaja con una colección de elementos
					m_bIsList = True

					' List mode hands the caller's DisplayMember and ValueMember straight to the
					' base binding.
					MyBase.DataSource = oList
					MyBase.DisplayMember = m_sDisplayMember
					MyBase.ValueMember = m_sValueMember
				End If
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
#End Region

#Region "Propiedades Ofrecidas"
	''' <summary>
	''' Text of the blank entry at index 0 in table mode (e.g. "-Seleccionar tipo-"); empty when not set.
	''' Takes effect when the list is next built, so it is set before DataSource.
	''' </summary>
	Private m_sTextoPrimerElemento As String
	''' <summary>
	''' Not read until the next RebuildList; changing it alone does not rebuild the list.
	''' </summary>
	Public Property TextoPrimerElemento() As String
		Get
			Return m_sTextoPrimerElemento
		End Get
		Set(ByVal value As String)
			m_sTextoPrimerElemento = value
		End Set
	End Property
	Public Property DataSource() As Object
		Get
			Return m_oDataSource
		End Get
		Set(ByVal value As Object)
			Try
				m_oDataSource = value

				' DataSource, ValueMember and DisplayMember all rebuild once both a source and a
				' DisplayMember are set, so they can be assigned in any order. Each later
				' assignment rebuilds again.
				If Not m_oDataSource Is Nothing AndAlso Not m_sDisplayMember Is Nothing Then
					RebuildList()
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try


		End Set
	End Property
	Public Property ValueMember() As String
		Get
			Return m_sValueMember
		End Get
		Set(ByVal value As String)
			Try
				m_sValueMember = value
				If Not m_oDataSource Is Nothing AndAlso Not m_sDisplayMember Is Nothing Then
					RebuildList()
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try


		End Set
	End Property
	Public Property DisplayMember() As String
		Get
			Return m_sDisplayMember
		End Get
		Set(ByVal value As String)
			Try
				m_sDisplayMember = value
				If Not m_oDataSource Is Nothing AndAlso Not m_sDisplayMember Is Nothing Then
					RebuildList()
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try


		End Set
	End Property
	Public Shadows Property SelectedIndex() As Integer
		Get
			Try
				Dim iIndex As Integer = MyBase.SelectedIndex()

				' Table mode hides the blank entry: a base index of 3 reads as 2, and the blank
				' entry at 0 reads as -1. A base index of -1 is passed through unchanged.
				If iIndex <> -1 AndAlso Not m_bIsList AndAlso Not m_oDataSource Is Nothing Then
					iIndex -= 1
				End If

				Return iIndex
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As Integer)
			Try
				If Not m_bIsList AndAlso Not m_oDataSource Is Nothing Then
					' The reverse shift: writing 2 selects base index 3, and writing -1 selects
					' the blank entry at base index 0 rather than clearing the selection.
					MyBase.SelectedIndex = value + 1
				Else
					MyBase.SelectedIndex = value
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
	Public Shadows Property SelectedValue() As Object
		Get
			Dim oComboBoxItem As WinComboBoxItem
			Try
				If m_bIsList Then
					Return MyBase.SelectedValue
				ElseIf Not Me.SelectedItem Is Nothing Then
					' Reads the item at the unshifted base index; the blank entry yields Nothing.
					oComboBoxItem = DirectCast(Me.Items(MyBase.SelectedIndex), WinComboBoxItem)

					Return oComboBoxItem.Value
				Else
					Return Nothing
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As Object)
			Try
				If m_bIsList Then
					MyBase.SelectedValue = value
				Else
					' FindItem returns a base-list index, so it goes to MyBase.SelectedIndex,
					' bypassing the shadowed offset.
					MyBase.SelectedIndex = FindItem(value)
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
	Public Shadows Property SelectedItem() As Object
		Get
			Try
				Return MyBase.SelectedItem
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As Object)
			' Only list mode forwards the item to the base control; in table mode the assignment
			' has no effect.
			Try
				If m_bIsList Then
					MyBase.SelectedItem = value
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
#End Region

#Region "Métodos Ofrecidos"
	Private Function FindItem(ByVal oValue As Object) As Integer
		Dim bFound As Boolean
		Dim i As Integer
		Dim oComboBoxItem As WinComboBoxItem

		Try
			bFound = False
			' Nothing maps to the blank entry at index 0. Any other value is searched from index
			' 1, so the blank entry is never matched by value.
			If oValue Is Nothing Then
				i = 0
				bFound = True
			Else
				For i = 1 To Me.Items.Count - 1
					oComboBoxItem = DirectCast(Me.Items(i), WinComboBoxItem)
					If ValuesEqual(oValue, oComboBoxItem.Value) Then
						bFound = True
						Exit For
					End If
				Next i
			End If

			' After a loop with no match, i equals Items.Count, so it is reset to -1 to mean no
			' selection.
			If Not bFound Then
				i = -1
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

		Return i
	End Function
	Private Function ValuesEqual(ByVal oLeft As Object, ByVal oRight As Object) As Boolean
		Try
			' Late-bound equality compares numbers by value across types, for example Integer 5
			' and Decimal 5. When the operands cannot be compared that way, the
			' InvalidCastException falls back to Object.Equals; other exceptions propagate.
			Return CBool(oLeft = oRight)
		Catch ex As InvalidCastException
			Return Object.Equals(oLeft, oRight)
		End Try
	End Function
#End Region

#Region "Propiedades Ocultas"
	Public Overrides Property Text() As String
		Get
			Try
				Return MyBase.Text
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Get
		Set(ByVal value As String)
			Try
				' The label can still be Nothing if Text is set before the constructor has created
				' it.
				If Not m_labelReadOnlyMode Is Nothing Then
					m_labelReadOnlyMode.Text = value
				End If
				MyBase.Text = value
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
	Public Shadows Property Visible() As Boolean
		Get
			Try
				' In View mode the label stands in for the combo, so its visibility is the one
				' reported.
				If m_iDisplayMode = DisplayModes.Edit Then
					Return MyBase.Visible
				Else
					Return m_labelReadOnlyMode.Visible
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
		Set(ByVal value As Boolean)
			Try
				' Showing the control makes visible whichever of combo or label matches the
				' display mode and hides the other; hiding it hides both.
				If value Then
					If m_iDisplayMode = DisplayModes.Edit Then
						MyBase.Visible = True
						If Not m_labelReadOnlyMode Is Nothing Then
							m_labelReadOnlyMode.Visible = False
						End If
					Else
						If Not m_labelReadOnlyMode Is Nothing Then
							m_labelReadOnlyMode.Visible = True
						End If
						MyBase.Visible = False
					End If
				Else
					MyBase.Visible = False
					If Not m_labelReadOnlyMode Is Nothing Then
						m_labelReadOnlyMode.Visible = False
					End If
				End If
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try

		End Set
	End Property
#End Region

#End Region

#Region "Elementos que se agregaron para permitir cambio de color de acuerdo al usuario"
	Private m_AllowChangeColor As Boolean
	'***************************************************************
	'* Nombre: AllowChangeColor
	'* Descripcion: Indica si el control permite cambiar el color
	'* de fondo con respecto al que tiene asignado
	'**************************************************************
	Public Property AllowChangeColor() As Boolean
		Get
			Try
				Return m_AllowChangeColor
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
		Set(ByVal value As Boolean)
			Try
				m_AllowChangeColor = value
			Catch ex As LogSavedException
				Throw ex
			Catch ex As Exception
				Client.SaveErrorInRemoteLogFile(ex, value)
				Throw New LogSavedException
			End Try
		End Set
	End Property
	'***************************************************************
	'* Nombre: ChangeColor
	'* Descripcion: Implementa cambiar el color de fondo del control
	'* de acuerdo a los colores de usuario
	'**************************************************************
	Public Overridable Sub ChangeColor() Implements IColorChanged.ChangeColor
		Try
			' Reapplies the current user colour palette for the stored edition mode and to the
			' read-only label, for example after the user's colours have changed.
			If m_iEditionMode = EditionModes.Mandatory Then
				Me.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
			ElseIf m_iEditionMode = EditionModes.NotMandatory Then
				Me.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
			End If
			m_labelReadOnlyMode.ForeColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
#End Region

End Class
