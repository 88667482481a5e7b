' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): cell styles. A GridStyleInfo holds only
' the values set on it; unset values come from its base style and then from the defaults, and a style got
' from a grid cell writes its changes back to that cell.
Imports System.Globalization
Imports System.Collections.Specialized

Namespace Syncfusion.Windows.Forms.Grid

    Public Enum GridHorizontalAlignment
        Left = 0
        Center = 1
        Right = 2
    End Enum

    Public Enum GridVerticalAlignment
        Top = 0
        Middle = 1
        Bottom = 2
    End Enum

    Public Enum GridTextAlign
        [Default] = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum GridShowButtons
        Hide = 0
        ShowCurrentRow = 1
        ShowCurrentCell = 2
        Show = 3
    End Enum

    Public Enum GridCellAppearance
        Flat = 0
        Raised = 1
        Sunken = 2
    End Enum

    Public Enum GridDropDownStyle
        Editable = 0
        Exclusive = 1
        AutoComplete = 2
    End Enum

    Public Enum GridBackgroundImageMode
        [Default] = 0
        Normal = 1
        Center = 2
        StretchImage = 3
        Tile = 4
    End Enum

    Public Enum GridBorderStyle
        NotSet = -1
        None = 0
        Solid = 1
        Dashed = 2
        Dotted = 3
        DashDot = 4
        DashDotDot = 5
        Standard = 6
    End Enum

    Public Enum GridBorderWeight
        ExtraThin = 0
        Thin = 1
        Medium = 2
        Thick = 3
    End Enum

    ''' <summary>One side of a cell border.</summary>
    Public Class GridBorder

        Private m_iStyle As GridBorderStyle
        Private m_oColor As Color
        Private m_iWeight As GridBorderWeight

        Public Sub New()
            Me.New(GridBorderStyle.Standard, SystemColors.ControlDark, GridBorderWeight.Thin)
        End Sub

        Public Sub New(ByVal style As GridBorderStyle)
            Me.New(style, SystemColors.ControlDark, GridBorderWeight.Thin)
        End Sub

        Public Sub New(ByVal style As GridBorderStyle, ByVal color As Color)
            Me.New(style, color, GridBorderWeight.Thin)
        End Sub

        Public Sub New(ByVal style As GridBorderStyle, ByVal color As Color, ByVal weight As GridBorderWeight)
            m_iStyle = style
            m_oColor = color
            m_iWeight = weight
        End Sub

        Public ReadOnly Property Style() As GridBorderStyle
            Get
                Return m_iStyle
            End Get
        End Property

        Public ReadOnly Property Color() As Color
            Get
                Return m_oColor
            End Get
        End Property

        Public ReadOnly Property Weight() As GridBorderWeight
            Get
                Return m_iWeight
            End Get
        End Property

        Public ReadOnly Property Width() As Integer
            Get
                If m_iStyle = GridBorderStyle.None Then Return 0
                Return CInt(m_iWeight) + 1
            End Get
        End Property
    End Class

    ''' <summary>Part of a style whose values are stored in the owning style under a prefix.</summary>
    Public MustInherit Class GridStyleInfoSubObject

        Private m_oStyle As GridStyleInfo
        Private m_sPrefix As String

        Protected Sub New(ByVal style As GridStyleInfo, ByVal sPrefix As String)
            m_oStyle = style
            m_sPrefix = sPrefix
        End Sub

        Protected Function GetSubValue(ByVal sName As String, ByVal oDefault As Object) As Object
            Dim oValue As Object = m_oStyle.GetValue(m_sPrefix & "." & sName)
            If oValue Is Nothing Then Return oDefault
            Return oValue
        End Function

        Protected Sub SetSubValue(ByVal sName As String, ByVal oValue As Object)
            m_oStyle.SetValue(m_sPrefix & "." & sName, oValue)
        End Sub

        Public ReadOnly Property Style() As GridStyleInfo
            Get
                Return m_oStyle
            End Get
        End Property
    End Class

    Public Class GridFontInfo
        Inherits GridStyleInfoSubObject

        Public Sub New(ByVal style As GridStyleInfo)
            MyBase.New(style, "Font")
        End Sub

        Public Property Bold() As Boolean
            Get
                Return CBool(GetSubValue("Bold", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("Bold", value)
            End Set
        End Property

        Public Property Italic() As Boolean
            Get
                Return CBool(GetSubValue("Italic", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("Italic", value)
            End Set
        End Property

        Public Property Underline() As Boolean
            Get
                Return CBool(GetSubValue("Underline", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("Underline", value)
            End Set
        End Property

        Public Property Strikeout() As Boolean
            Get
                Return CBool(GetSubValue("Strikeout", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("Strikeout", value)
            End Set
        End Property

        Public Property Facename() As String
            Get
                Return CStr(GetSubValue("Facename", Control.DefaultFont.Name))
            End Get
            Set(ByVal value As String)
                SetSubValue("Facename", value)
            End Set
        End Property

        Public Property Size() As Single
            Get
                Return CSng(GetSubValue("Size", Control.DefaultFont.Size))
            End Get
            Set(ByVal value As Single)
                SetSubValue("Size", value)
            End Set
        End Property

        Public Property Unit() As GraphicsUnit
            Get
                Return CType(GetSubValue("Unit", GraphicsUnit.Point), GraphicsUnit)
            End Get
            Set(ByVal value As GraphicsUnit)
                SetSubValue("Unit", value)
            End Set
        End Property

        Public ReadOnly Property CalculatedSize() As Single
            Get
                Return Me.Size
            End Get
        End Property

        Public ReadOnly Property FontStyle() As FontStyle
            Get
                Dim iStyle As FontStyle = FontStyle.Regular
                If Bold Then iStyle = iStyle Or FontStyle.Bold
                If Italic Then iStyle = iStyle Or FontStyle.Italic
                If Underline Then iStyle = iStyle Or FontStyle.Underline
                If Strikeout Then iStyle = iStyle Or FontStyle.Strikeout
                Return iStyle
            End Get
        End Property

        Private Shared ReadOnly s_oFonts As New Dictionary(Of String, Font)

        ''' <summary>The Windows Forms font these values describe (one shared instance per description).</summary>
        Public ReadOnly Property GdipFont() As Font
            Get
                Dim sKey As String = Facename & "|" & Size.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CInt(FontStyle) & "|" & CInt(Unit)
                SyncLock s_oFonts
                    Dim oFont As Font = Nothing
                    If Not s_oFonts.TryGetValue(sKey, oFont) Then
                        Try
                            oFont = New Font(Facename, Size, FontStyle, Unit)
                        Catch ex As ArgumentException
                            oFont = Control.DefaultFont
                        End Try
                        s_oFonts(sKey) = oFont
                    End If
                    Return oFont
                End SyncLock
            End Get
        End Property
    End Class

    Public Class GridBordersInfo
        Inherits GridStyleInfoSubObject

        Public Sub New(ByVal style As GridStyleInfo)
            MyBase.New(style, "Borders")
        End Sub

        Public Property Top() As GridBorder
            Get
                Return CType(GetSubValue("Top", Nothing), GridBorder)
            End Get
            Set(ByVal value As GridBorder)
                SetSubValue("Top", value)
            End Set
        End Property

        Public Property Bottom() As GridBorder
            Get
                Return CType(GetSubValue("Bottom", Nothing), GridBorder)
            End Get
            Set(ByVal value As GridBorder)
                SetSubValue("Bottom", value)
            End Set
        End Property

        Public Property Left() As GridBorder
            Get
                Return CType(GetSubValue("Left", Nothing), GridBorder)
            End Get
            Set(ByVal value As GridBorder)
                SetSubValue("Left", value)
            End Set
        End Property

        Public Property Right() As GridBorder
            Get
                Return CType(GetSubValue("Right", Nothing), GridBorder)
            End Get
            Set(ByVal value As GridBorder)
                SetSubValue("Right", value)
            End Set
        End Property

        Public WriteOnly Property All() As GridBorder
            Set(ByVal value As GridBorder)
                Top = value
                Bottom = value
                Left = value
                Right = value
            End Set
        End Property
    End Class

    Public Class GridCheckBoxCellInfo
        Inherits GridStyleInfoSubObject

        Public Sub New(ByVal style As GridStyleInfo)
            MyBase.New(style, "CheckBoxOptions")
        End Sub

        Public Property CheckedValue() As String
            Get
                Return CStr(GetSubValue("CheckedValue", "True"))
            End Get
            Set(ByVal value As String)
                SetSubValue("CheckedValue", value)
            End Set
        End Property

        Public Property UncheckedValue() As String
            Get
                Return CStr(GetSubValue("UncheckedValue", "False"))
            End Get
            Set(ByVal value As String)
                SetSubValue("UncheckedValue", value)
            End Set
        End Property

        Public Property Flat() As Boolean
            Get
                Return CBool(GetSubValue("Flat", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("Flat", value)
            End Set
        End Property
    End Class

    ''' <summary>Rules a typed cell value must meet before the grid accepts it.</summary>
    Public Class GridCellValidateValueInfo
        Inherits GridStyleInfoSubObject

        Public Sub New(ByVal style As GridStyleInfo)
            MyBase.New(style, "ValidateValue")
        End Sub

        Public Property NumberRequired() As Boolean
            Get
                Return CBool(GetSubValue("NumberRequired", False))
            End Get
            Set(ByVal value As Boolean)
                SetSubValue("NumberRequired", value)
            End Set
        End Property

        Public Property Minimum() As Double
            Get
                Return CDbl(GetSubValue("Minimum", Double.NaN))
            End Get
            Set(ByVal value As Double)
                SetSubValue("Minimum", value)
            End Set
        End Property

        Public Property Maximum() As Double
            Get
                Return CDbl(GetSubValue("Maximum", Double.NaN))
            End Get
            Set(ByVal value As Double)
                SetSubValue("Maximum", value)
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return CStr(GetSubValue("ErrorMessage", ""))
            End Get
            Set(ByVal value As String)
                SetSubValue("ErrorMessage", value)
            End Set
        End Property

        ''' <summary>Returns the error message when the text breaks a rule, or Nothing.</summary>
        Public Function Validate(ByVal sText As String, ByVal oCulture As CultureInfo) As String
            Dim dValue As Double
            If Not NumberRequired AndAlso Double.IsNaN(Minimum) AndAlso Double.IsNaN(Maximum) Then Return Nothing
            If sText Is Nothing OrElse sText.Trim() = "" Then Return Nothing
            If Not Double.TryParse(sText, NumberStyles.Any, oCulture, dValue) Then
                If NumberRequired OrElse Not Double.IsNaN(Minimum) OrElse Not Double.IsNaN(Maximum) Then Return ErrorMessageOrDefault("Number required")
                Return Nothing
            End If
            If Not Double.IsNaN(Minimum) AndAlso dValue < Minimum Then Return ErrorMessageOrDefault("Value below minimum " & Minimum.ToString(oCulture))
            If Not Double.IsNaN(Maximum) AndAlso dValue > Maximum Then Return ErrorMessageOrDefault("Value above maximum " & Maximum.ToString(oCulture))
            Return Nothing
        End Function

        Private Function ErrorMessageOrDefault(ByVal sDefault As String) As String
            If ErrorMessage <> "" Then Return ErrorMessage
            Return sDefault
        End Function
    End Class

    ''' <summary>
    ''' The style of a cell, row, column, table or base style. Values not set here are looked up in the
    ''' base style named by BaseStyle (through the grid model's BaseStylesMap) and then in the defaults.
    ''' </summary>
    Public Class GridStyleInfo

        Private m_oValues As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        ''' <summary>Model whose BaseStylesMap resolves BaseStyle names.</summary>
        Friend Model As GridModel
        ''' <summary>Called with each value set on a style got from a cell, to store it in that cell.</summary>
        Friend WriteBack As Action(Of String, Object)

        Public Sub New()
        End Sub

        Public Sub New(ByVal style As GridStyleInfo)
            If style IsNot Nothing Then CopyFrom(style)
        End Sub

#Region " Store "

        Friend Function GetValue(ByVal sName As String) As Object
            Dim oValue As Object = Nothing
            If m_oValues.TryGetValue(sName, oValue) Then Return oValue
            Dim oBase As GridStyleInfo = ResolveBaseStyle()
            If oBase IsNot Nothing Then Return oBase.GetValue(sName)
            Return Nothing
        End Function

        Friend Sub SetValue(ByVal sName As String, ByVal oValue As Object)
            m_oValues(sName) = oValue
            If WriteBack IsNot Nothing Then WriteBack(sName, oValue)
        End Sub

        Private Function ResolveBaseStyle() As GridStyleInfo
            Dim oName As Object = Nothing
            If m_oValues.TryGetValue("BaseStyle", oName) AndAlso Model IsNot Nothing Then
                Dim oBase As GridBaseStyle = Model.BaseStylesMap.Item(CStr(oName))
                If oBase IsNot Nothing AndAlso oBase.StyleInfo IsNot Me Then
                    oBase.StyleInfo.Model = Model
                    Return oBase.StyleInfo
                End If
            End If
            Return Nothing
        End Function

        Public Function HasValue(ByVal sName As String) As Boolean
            Return m_oValues.ContainsKey(sName)
        End Function

        Public Sub ResetValue(ByVal sName As String)
            m_oValues.Remove(sName)
        End Sub

        Friend ReadOnly Property Keys() As IEnumerable(Of String)
            Get
                Return m_oValues.Keys
            End Get
        End Property

        ''' <summary>True when no value has been set.</summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return m_oValues.Count = 0
            End Get
        End Property

        ''' <summary>Copies every value set on the other style (its base style's values included) over this one.</summary>
        Public Sub ModifyStyle(ByVal style As GridStyleInfo, ByVal type As Syncfusion.Styles.StyleModifyType)
            If style Is Nothing Then Return
            If type = Syncfusion.Styles.StyleModifyType.Remove Then
                For Each sKey As String In New List(Of String)(style.m_oValues.Keys)
                    m_oValues.Remove(sKey)
                Next
                Return
            End If
            Dim oBase As GridStyleInfo = style.ResolveBaseStyle()
            If oBase IsNot Nothing Then ModifyStyle(oBase, type)
            For Each oPair As KeyValuePair(Of String, Object) In style.m_oValues
                If oPair.Key = "BaseStyle" Then Continue For
                If type = Syncfusion.Styles.StyleModifyType.ApplyNew AndAlso m_oValues.ContainsKey(oPair.Key) Then Continue For
                m_oValues(oPair.Key) = oPair.Value
            Next
        End Sub

        Public Sub CopyFrom(ByVal style As GridStyleInfo)
            m_oValues.Clear()
            For Each oPair As KeyValuePair(Of String, Object) In style.m_oValues
                m_oValues(oPair.Key) = oPair.Value
            Next
            Model = style.Model
        End Sub

        Public Overridable Function Clone() As Object
            Return New GridStyleInfo(Me)
        End Function

        Private Function GetTyped(Of T)(ByVal sName As String, ByVal oDefault As T) As T
            Dim oValue As Object = GetValue(sName)
            If oValue Is Nothing Then Return oDefault
            Return CType(oValue, T)
        End Function

#End Region

#Region " Value "

        Public Property CellValue() As Object
            Get
                Return GetValue("CellValue")
            End Get
            Set(ByVal value As Object)
                SetValue("CellValue", value)
            End Set
        End Property

        Public Property CellValueType() As Type
            Get
                Return GetTyped(Of Type)("CellValueType", Nothing)
            End Get
            Set(ByVal value As Type)
                SetValue("CellValueType", value)
            End Set
        End Property

        ''' <summary>The value as text, unformatted. Setting it stores the text (converted to CellValueType when one is set).</summary>
        Public Property Text() As String
            Get
                Dim oValue As Object = CellValue
                If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return ""
                If TypeOf oValue Is IFormattable AndAlso Not TypeOf oValue Is [Enum] Then
                    Return DirectCast(oValue, IFormattable).ToString(Nothing, Culture)
                End If
                Return oValue.ToString()
            End Get
            Set(ByVal value As String)
                CellValue = ParseText(value)
            End Set
        End Property

        ''' <summary>Converts text to CellValueType; text that does not convert stays text.</summary>
        Friend Function ParseText(ByVal sText As String) As Object
            Dim oType As Type = CellValueType
            If oType Is Nothing OrElse oType Is GetType(String) OrElse oType Is GetType(Object) Then Return sText
            If sText Is Nothing OrElse sText = "" Then Return DBNull.Value
            Try
                Return Convert.ChangeType(sText, oType, Culture)
            Catch ex As FormatException
                Return sText
            Catch ex As InvalidCastException
                Return sText
            End Try
        End Function

        ''' <summary>The value as shown: formatted with Format, or the display text of a drop-down list.</summary>
        Public Property FormattedText() As String
            Get
                Dim oValue As Object = CellValue
                If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return ""
                Dim sDisplay As String = Nothing
                If TryLookupDisplay(oValue, sDisplay) Then Return sDisplay
                Dim sFormat As String = Format
                If sFormat <> "" AndAlso TypeOf oValue Is IFormattable Then
                    Return DirectCast(oValue, IFormattable).ToString(sFormat, Culture)
                End If
                If sFormat <> "" AndAlso TypeOf oValue Is String AndAlso CellValueType IsNot Nothing AndAlso CellValueType IsNot GetType(String) Then
                    Dim oParsed As Object = ParseText(CStr(oValue))
                    If TypeOf oParsed Is IFormattable AndAlso Not TypeOf oParsed Is String Then Return DirectCast(oParsed, IFormattable).ToString(sFormat, Culture)
                ElseIf sFormat <> "" AndAlso TypeOf oValue Is String AndAlso CellValueType Is Nothing Then
                    ' Text with a format and no value type is formatted when it reads as a number or a date.
                    Dim dNumber As Double
                    Dim dtDate As DateTime
                    If Double.TryParse(CStr(oValue), NumberStyles.Any, Culture, dNumber) Then Return dNumber.ToString(sFormat, Culture)
                    If DateTime.TryParse(CStr(oValue), Culture, DateTimeStyles.None, dtDate) Then Return dtDate.ToString(sFormat, Culture)
                End If
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ''' <summary>True for list cells (combo box types) showing a DisplayMember of a DataSource.</summary>
        Friend Function IsListLookup() As Boolean
            Dim sType As String = CellType
            If sType Is Nothing OrElse (sType.IndexOf("Combo", StringComparison.OrdinalIgnoreCase) < 0 AndAlso sType.IndexOf("DropDown", StringComparison.OrdinalIgnoreCase) < 0) Then Return False
            Return DataSource IsNot Nothing AndAlso DisplayMember <> ""
        End Function

        ''' <summary>For list cells, finds the display text of a value.</summary>
        Private Function TryLookupDisplay(ByVal oValue As Object, ByRef sDisplay As String) As Boolean
            Dim oFound As Object = Nothing
            If Not LookupList(oValue, True, oFound) Then Return False
            sDisplay = Convert.ToString(oFound)
            Return True
        End Function

        ''' <summary>For list cells, finds the value whose display text is the given text.</summary>
        Friend Function TryLookupValue(ByVal sDisplay As String, ByRef oValue As Object) As Boolean
            Return LookupList(sDisplay, False, oValue)
        End Function

        Private Function LookupList(ByVal oKey As Object, ByVal bByValue As Boolean, ByRef oFound As Object) As Boolean
            If Not IsListLookup() Then Return False
            Dim sValueMember As String = ValueMember
            If sValueMember = "" Then sValueMember = DisplayMember
            Dim oList As IList = GridStyleInfo.GetList(DataSource)
            If oList Is Nothing Then Return False
            Dim oProps As System.ComponentModel.PropertyDescriptorCollection = System.Windows.Forms.ListBindingHelper.GetListItemProperties(oList)
            Dim oValueProp As System.ComponentModel.PropertyDescriptor = oProps.Find(sValueMember, True)
            Dim oDisplayProp As System.ComponentModel.PropertyDescriptor = oProps.Find(DisplayMember, True)
            If oValueProp Is Nothing OrElse oDisplayProp Is Nothing Then Return False
            Dim oKeyProp As System.ComponentModel.PropertyDescriptor = If(bByValue, oValueProp, oDisplayProp)
            Dim oResultProp As System.ComponentModel.PropertyDescriptor = If(bByValue, oDisplayProp, oValueProp)
            Dim sKey As String = Convert.ToString(oKey, CultureInfo.InvariantCulture)
            For Each oItem As Object In oList
                Dim oItemKey As Object = oKeyProp.GetValue(oItem)
                If Object.Equals(oItemKey, oKey) OrElse Convert.ToString(oItemKey, CultureInfo.InvariantCulture) = sKey Then
                    oFound = oResultProp.GetValue(oItem)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>The rows of a list data source (DataTable, DataView, DataSet's first table, IList).</summary>
        Friend Shared Function GetList(ByVal oSource As Object) As IList
            If oSource Is Nothing Then Return Nothing
            If TypeOf oSource Is DataTable Then Return DirectCast(oSource, DataTable).DefaultView
            If TypeOf oSource Is DataSet Then
                If DirectCast(oSource, DataSet).Tables.Count = 0 Then Return Nothing
                Return DirectCast(oSource, DataSet).Tables(0).DefaultView
            End If
            If TypeOf oSource Is IList Then Return DirectCast(oSource, IList)
            If TypeOf oSource Is System.ComponentModel.IListSource Then Return DirectCast(oSource, System.ComponentModel.IListSource).GetList()
            Return Nothing
        End Function

        Public Property Format() As String
            Get
                Return GetTyped(Of String)("Format", "")
            End Get
            Set(ByVal value As String)
                SetValue("Format", value)
            End Set
        End Property

        Public Property CultureInfo() As CultureInfo
            Get
                Return GetTyped(Of CultureInfo)("CultureInfo", Nothing)
            End Get
            Set(ByVal value As CultureInfo)
                SetValue("CultureInfo", value)
            End Set
        End Property

        Friend ReadOnly Property Culture() As CultureInfo
            Get
                Dim oCulture As CultureInfo = CultureInfo
                If oCulture Is Nothing Then oCulture = Globalization.CultureInfo.CurrentCulture
                Return oCulture
            End Get
        End Property

        Public Property CellType() As String
            Get
                Return GetTyped(Of String)("CellType", "TextBox")
            End Get
            Set(ByVal value As String)
                SetValue("CellType", value)
            End Set
        End Property

        Public Property BaseStyle() As String
            Get
                Return GetTyped(Of String)("BaseStyle", "")
            End Get
            Set(ByVal value As String)
                SetValue("BaseStyle", value)
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return GetValue("Tag")
            End Get
            Set(ByVal value As Object)
                SetValue("Tag", value)
            End Set
        End Property

        Public Property Description() As String
            Get
                Return GetTyped(Of String)("Description", "")
            End Get
            Set(ByVal value As String)
                SetValue("Description", value)
            End Set
        End Property

        Public Property CellTipText() As String
            Get
                Return GetTyped(Of String)("CellTipText", "")
            End Get
            Set(ByVal value As String)
                SetValue("CellTipText", value)
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return GetTyped(Of Integer)("MaxLength", 0)
            End Get
            Set(ByVal value As Integer)
                SetValue("MaxLength", value)
            End Set
        End Property

        Public ReadOnly Property ValidateValue() As GridCellValidateValueInfo
            Get
                Return New GridCellValidateValueInfo(Me)
            End Get
        End Property

#End Region

#Region " Behaviour "

        Public Property [ReadOnly]() As Boolean
            Get
                Return GetTyped(Of Boolean)("ReadOnly", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("ReadOnly", value)
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return GetTyped(Of Boolean)("Enabled", True)
            End Get
            Set(ByVal value As Boolean)
                SetValue("Enabled", value)
            End Set
        End Property

        Public Property Clickable() As Boolean
            Get
                Return GetTyped(Of Boolean)("Clickable", True)
            End Get
            Set(ByVal value As Boolean)
                SetValue("Clickable", value)
            End Set
        End Property

        Public Property AllowEnter() As Boolean
            Get
                Return GetTyped(Of Boolean)("AllowEnter", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("AllowEnter", value)
            End Set
        End Property

        Public Property AutoSize() As Boolean
            Get
                Return GetTyped(Of Boolean)("AutoSize", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("AutoSize", value)
            End Set
        End Property

        Public Property WrapText() As Boolean
            Get
                Return GetTyped(Of Boolean)("WrapText", True)
            End Get
            Set(ByVal value As Boolean)
                SetValue("WrapText", value)
            End Set
        End Property

        Public Property DataSource() As Object
            Get
                Return GetValue("DataSource")
            End Get
            Set(ByVal value As Object)
                SetValue("DataSource", value)
            End Set
        End Property

        Public Property DisplayMember() As String
            Get
                Return GetTyped(Of String)("DisplayMember", "")
            End Get
            Set(ByVal value As String)
                SetValue("DisplayMember", value)
            End Set
        End Property

        Public Property ValueMember() As String
            Get
                Return GetTyped(Of String)("ValueMember", "")
            End Get
            Set(ByVal value As String)
                SetValue("ValueMember", value)
            End Set
        End Property

        Public Property ChoiceList() As StringCollection
            Get
                Dim oList As StringCollection = GetTyped(Of StringCollection)("ChoiceList", Nothing)
                If oList Is Nothing Then
                    oList = New StringCollection()
                    SetValue("ChoiceList", oList)
                End If
                Return oList
            End Get
            Set(ByVal value As StringCollection)
                SetValue("ChoiceList", value)
            End Set
        End Property

        Public Property ExclusiveChoiceList() As Boolean
            Get
                Return GetTyped(Of Boolean)("ExclusiveChoiceList", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("ExclusiveChoiceList", value)
            End Set
        End Property

        Public Property DropDownStyle() As GridDropDownStyle
            Get
                Return GetTyped(Of GridDropDownStyle)("DropDownStyle", GridDropDownStyle.Editable)
            End Get
            Set(ByVal value As GridDropDownStyle)
                SetValue("DropDownStyle", value)
            End Set
        End Property

        Public Property ShowButtons() As GridShowButtons
            Get
                Return GetTyped(Of GridShowButtons)("ShowButtons", GridShowButtons.Show)
            End Get
            Set(ByVal value As GridShowButtons)
                SetValue("ShowButtons", value)
            End Set
        End Property

        Public ReadOnly Property CheckBoxOptions() As GridCheckBoxCellInfo
            Get
                Return New GridCheckBoxCellInfo(Me)
            End Get
        End Property

#End Region

#Region " Appearance "

        Public Property Interior() As Syncfusion.Drawing.BrushInfo
            Get
                Return GetTyped(Of Syncfusion.Drawing.BrushInfo)("Interior", Nothing)
            End Get
            Set(ByVal value As Syncfusion.Drawing.BrushInfo)
                SetValue("Interior", value)
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Dim oBrush As Syncfusion.Drawing.BrushInfo = Interior
                ' With no interior of its own a cell shows the standard style's: the window colour.
                If oBrush Is Nothing Then Return SystemColors.Window
                Return oBrush.BackColor
            End Get
            Set(ByVal value As Color)
                Interior = New Syncfusion.Drawing.BrushInfo(value)
            End Set
        End Property

        Public Property TextColor() As Color
            Get
                Return GetTyped(Of Color)("TextColor", Color.Empty)
            End Get
            Set(ByVal value As Color)
                SetValue("TextColor", value)
            End Set
        End Property

        Public Property Font() As GridFontInfo
            Get
                Return New GridFontInfo(Me)
            End Get
            Set(ByVal value As GridFontInfo)
                If value Is Nothing Then Return
                Me.Font.Bold = value.Bold
                Me.Font.Italic = value.Italic
                Me.Font.Underline = value.Underline
                Me.Font.Strikeout = value.Strikeout
                Me.Font.Facename = value.Facename
                Me.Font.Size = value.Size
            End Set
        End Property

        Public Property GdipFont() As Font
            Get
                Return Me.Font.GdipFont
            End Get
            Set(ByVal value As Font)
                Me.Font.Bold = value.Bold
                Me.Font.Italic = value.Italic
                Me.Font.Underline = value.Underline
                Me.Font.Strikeout = value.Strikeout
                Me.Font.Facename = value.Name
                Me.Font.Size = value.SizeInPoints
            End Set
        End Property

        ''' <summary>True when any font value is set on this style or its base style.</summary>
        Friend ReadOnly Property HasFont() As Boolean
            Get
                For Each sName As String In New String() {"Font.Bold", "Font.Italic", "Font.Underline", "Font.Strikeout", "Font.Facename", "Font.Size"}
                    If GetValue(sName) IsNot Nothing Then Return True
                Next
                Return False
            End Get
        End Property

        Public ReadOnly Property Borders() As GridBordersInfo
            Get
                Return New GridBordersInfo(Me)
            End Get
        End Property

        Public Property HorizontalAlignment() As GridHorizontalAlignment
            Get
                Return GetTyped(Of GridHorizontalAlignment)("HorizontalAlignment", GridHorizontalAlignment.Left)
            End Get
            Set(ByVal value As GridHorizontalAlignment)
                SetValue("HorizontalAlignment", value)
            End Set
        End Property

        Public Property VerticalAlignment() As GridVerticalAlignment
            Get
                Return GetTyped(Of GridVerticalAlignment)("VerticalAlignment", GridVerticalAlignment.Top)
            End Get
            Set(ByVal value As GridVerticalAlignment)
                SetValue("VerticalAlignment", value)
            End Set
        End Property

        Public Property TextAlign() As GridTextAlign
            Get
                Return GetTyped(Of GridTextAlign)("TextAlign", GridTextAlign.Default)
            End Get
            Set(ByVal value As GridTextAlign)
                SetValue("TextAlign", value)
            End Set
        End Property

        Public Property CellAppearance() As GridCellAppearance
            Get
                Return GetTyped(Of GridCellAppearance)("CellAppearance", GridCellAppearance.Flat)
            End Get
            Set(ByVal value As GridCellAppearance)
                SetValue("CellAppearance", value)
            End Set
        End Property

        Public Property BackgroundImage() As Image
            Get
                Return GetTyped(Of Image)("BackgroundImage", Nothing)
            End Get
            Set(ByVal value As Image)
                SetValue("BackgroundImage", value)
            End Set
        End Property

        Public Property BackgroundImageMode() As GridBackgroundImageMode
            Get
                Return GetTyped(Of GridBackgroundImageMode)("BackgroundImageMode", GridBackgroundImageMode.Default)
            End Get
            Set(ByVal value As GridBackgroundImageMode)
                SetValue("BackgroundImageMode", value)
            End Set
        End Property

        Public Property ImageList() As ImageList
            Get
                Return GetTyped(Of ImageList)("ImageList", Nothing)
            End Get
            Set(ByVal value As ImageList)
                SetValue("ImageList", value)
            End Set
        End Property

        Public Property ImageIndex() As Integer
            Get
                Return GetTyped(Of Integer)("ImageIndex", -1)
            End Get
            Set(ByVal value As Integer)
                SetValue("ImageIndex", value)
            End Set
        End Property

#End Region

        Public Overrides Function ToString() As String
            Return Text
        End Function

    End Class

    ''' <summary>A named style that other styles name in their BaseStyle.</summary>
    Public Class GridBaseStyle

        Private m_sName As String
        Private m_oStyleInfo As New GridStyleInfo()

        Public Sub New()
            m_sName = ""
        End Sub

        ''' <summary>
        ''' The system argument is ignored in this stub, and no property exposes it. Syncfusion's
        ''' GridBaseStyle keeps it to mark a style as a system style.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal system As Boolean)
            m_sName = name
        End Sub

        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal value As String)
                m_sName = value
            End Set
        End Property

        Public ReadOnly Property StyleInfo() As GridStyleInfo
            Get
                Return m_oStyleInfo
            End Get
        End Property
    End Class

    ''' <summary>The grid's base styles by name ("Standard", "Header", "Column Header", "Row Header" and any added).</summary>
    Public Class GridBaseStylesMap
        Implements IEnumerable

        Private m_oStyles As New Dictionary(Of String, GridBaseStyle)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            Dim oStandard As New GridBaseStyle("Standard", True)
            Dim oHeader As New GridBaseStyle("Header", True)
            oHeader.StyleInfo.CellType = "Header"
            oHeader.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(SystemColors.Control)
            oHeader.StyleInfo.VerticalAlignment = GridVerticalAlignment.Middle
            Dim oColumnHeader As New GridBaseStyle("Column Header", True)
            oColumnHeader.StyleInfo.BaseStyle = "Header"
            oColumnHeader.StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center
            Dim oRowHeader As New GridBaseStyle("Row Header", True)
            oRowHeader.StyleInfo.BaseStyle = "Header"
            AddRange(New GridBaseStyle() {oStandard, oHeader, oColumnHeader, oRowHeader})
        End Sub

        Public Sub Add(ByVal style As GridBaseStyle)
            m_oStyles(style.Name) = style
        End Sub

        ''' <summary>Adds or replaces styles by name.</summary>
        Public Sub AddRange(ByVal styles As GridBaseStyle())
            For Each oStyle As GridBaseStyle In styles
                Add(oStyle)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As GridBaseStyle
            Get
                Dim oStyle As GridBaseStyle = Nothing
                If name IsNot Nothing AndAlso m_oStyles.TryGetValue(name, oStyle) Then Return oStyle
                Return Nothing
            End Get
        End Property

        Public Function Contains(ByVal name As String) As Boolean
            Return m_oStyles.ContainsKey(name)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return m_oStyles.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_oStyles.Values.GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Syncfusion.Styles

    Public Enum StyleModifyType
        Override = 0
        ApplyNew = 1
        Copy = 2
        Remove = 3
    End Enum

End Namespace
