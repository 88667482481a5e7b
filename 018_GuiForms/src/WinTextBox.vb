' A Windows Forms text box that can switch between an editable box and a read-only WinLabel placed
' on the same parent, and that can hold a decimal number kept in step with its text. BuildLabel
' copies the box's position, size, font and text onto the label; it runs when the control is
' created, when the view fore colour is set and when ChangeDisplayMode switches to View, and the
' Text setter keeps the label's text current after that. With StoreDecimalNumber on, the text is
' parsed into a stored Double and formatted back on Leave and on every read of DecimalNumber. Most
' members share one error pattern: a LogSavedException is rethrown unchanged, and any other
' exception is written to the remote log and replaced by a new LogSavedException, so each error is
' logged once.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports System.Text.RegularExpressions
Imports System.ComponentModel

''' <summary>
''' Be carefull using EmbedInControls = True, together with Multiline and Scroll. An excepcion is thrown. 
''' </summary>
Public Class WinTextBox
    Inherits System.Windows.Forms.TextBox
    Implements IMultiModeDisplayable
    Implements IToolTipable
    Implements IColorChanged

#Region "Atributos"
    'Tooltip
    Private m_sResourceKeyForTooltip As String

    Private m_oMyCursor As Cursor
    Private m_iMyBorderStyle As BorderStyle
    ''' <summary>
    ''' Mode the control is currently shown in; it starts as Edit and changes only through
    ''' ChangeDisplayMode, and it decides which of box or label the Visible overload reports and
    ''' shows.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes
    Private m_iEditionMode As EditionModes
    Private m_labelReadOnly As WinLabel
    ''' <summary>
    ''' When True, ChangeDisplayMode does nothing at all, and the recorded display mode stays as it
    ''' was.
    ''' </summary>
    Private m_bEmbeddedInControl As Boolean
    Private m_LabelDisplaymodeViewForeColor As String
    Private m_bStoreDecimalNumber As Boolean
    ''' <summary>
    ''' Last number parsed from the text or assigned through DecimalNumber; it can lag behind typed
    ''' text until RefreshNumberFromText runs again.
    ''' </summary>
    Private m_dDecimalNumberStoredInTextBox As Double
    Private m_iDecimalDigits As Integer
    ''' <summary>
    ''' Resource keys passed to ResourcesPool.GetString to get the messages for the exceptions and
    ''' the event below.
    ''' </summary>
    Private Const KEY_TEXT_IS_NOT_NUMBER As String = "TextIsntNumber"
    Private Const KEY_TEXTBOX_DOESNT_STORE_DECIMAL_NUMBER As String = "TextTextboxNotNumeric"
    Private Const KEY_DECIMAL_DIGITS_CANNOT_BE_NEGATIVE As String = "TextDecimalsCannotBeNegative"
    Private Const DECIMAL_SEPARATOR As String = ","
    Private Const THOUSAND_SEPARATOR As String = "."
    Private Const DEFAULT_NUMBER_OF_DECIMALS As Integer = 2
    ''' <summary>
    ''' Raised with the localized message just before a BusinessException is thrown for text that is
    ''' not a number, so a form can still react when the exception is swallowed, as it is in the
    ''' Leave handler.
    ''' </summary>
    Public Event TextIsNotNumberException(ByVal sMessage As String)
    Public Delegate Function ValidateFunction(ByVal sText As String) As Boolean
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Sets up Edit mode, a read-only label and two decimal digits; the label exists from here on
    ''' but is placed on a parent only later, by BuildLabel.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            Font = New Font("Tahoma", 10)
            m_oMyCursor = Cursor
            m_iDisplayMode = DisplayModes.Edit
            m_labelReadOnly = New WinLabel
            m_labelReadOnly.ReadOnly = True
            m_bEmbeddedInControl = False
            m_iDecimalDigits = DEFAULT_NUMBER_OF_DECIMALS
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub New(ByVal sInitialText As String)
        Me.New()
        Try
            ' Goes through the overridden Text setter, so the label receives the same initial
            ' text.
            Text = sInitialText
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e, sInitialText)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Propiedades"
    Public WriteOnly Property EmbeddedInControl() As Boolean
        Set(ByVal Value As Boolean)
            Try
                ' Has no effect until ChangeDisplayMode is next called; a control switched while
                ' this was False keeps its mode.
                m_bEmbeddedInControl = Value
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Fore color for the label when the TextBox is in DisplayModes.View
    ''' </summary>
    Public WriteOnly Property LabelDisplaymodeViewForeColor() As String
        Set(ByVal Value As String)
            Try
                ' The label is rebuilt at once so the new colour shows without waiting for a
                ' display mode change; an unset or empty value makes BuildLabel fall back to the
                ' user's ColorTextboxView colour.
                m_LabelDisplaymodeViewForeColor = Value
                BuildLabel()
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return m_sResourceKeyForTooltip
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_sResourceKeyForTooltip = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Differentiate between Mandatory and NotMandatory
    ''' </summary>
    Public Property CurrentEditionMode() As EditionModes
        Get
            Try
                Return m_iEditionMode
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As EditionModes)
            Try
                ' Only Mandatory and NotMandatory change the background; None keeps whatever
                ' colour the box already has.
                Select Case Value
                    Case EditionModes.Mandatory
                        BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
                    Case EditionModes.NotMandatory
                        BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
                    Case EditionModes.None
                        Exit Select
                End Select
                m_iEditionMode = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

    'Change Editing/Display mode and syncronizes the label back text
    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            ' Embedded controls are left alone entirely, including the assignment of
            ' m_iDisplayMode below.
            If Not m_bEmbeddedInControl Then
                Select Case iMode
                    Case DisplayModes.Edit
                        ' This calls the Visible overload of this class, which still sees the old
                        ' mode because m_iDisplayMode is assigned only after the Select; coming
                        ' from View it therefore reports the label's visibility, so a label that
                        ' was hidden keeps the box hidden too.
                        If Visible Then
                            Show()
                            m_labelReadOnly.Visible = False
                        End If
                    Case DisplayModes.View
                        ' Rebuilding first copies the current text, size and position onto the
                        ' label before it replaces the box on screen.
                        BuildLabel()
                        m_labelReadOnly.Visible = True
                        m_labelReadOnly.TextAlign = HorizontalAlignment.Left
                        ' Hide works on the base control's visibility and does not pass through
                        ' the Visible overload below.
                        Hide()
                End Select
                m_iDisplayMode = iMode
            End If
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e, iMode)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Colores"
    Private m_AllowChangeColor As Boolean
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    Public Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            ' The label colour is refreshed only while it is shown; in Edit mode it is set again
            ' by BuildLabel on the next switch to View.
            If m_iDisplayMode = DisplayModes.View And Not m_labelReadOnly Is Nothing Then
                m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            End If
            If m_iEditionMode = EditionModes.Mandatory Then
                BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
            Else
                BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Decimales"
    Public Property StoreDecimalNumber() As Boolean
        Get
            Return m_bStoreDecimalNumber
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The text is parsed while the flag is still False; RefreshNumberFromText does not
                ' check the flag, but RefreshTextFromNumber does, so the flag must be set before
                ' the text is reformatted. A non-numeric text throws BusinessException and leaves
                ' the flag unchanged.
                If Value Then
                    RefreshNumberFromText()
                    m_bStoreDecimalNumber = Value
                    ' An empty box stays empty: screens read Text = "" as no number given.
                    If Text <> "" Then RefreshTextFromNumber()
                End If
                ' Turning the flag off only stops parsing and formatting; the current text and
                ' stored number are left as they are.
                m_bStoreDecimalNumber = Value
            Catch e As BusinessException
                Throw e
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    <Browsable(False)> Public Property DecimalNumber() As Double
        Get
            Try
                ' In design mode none of the branches returns, so the getter yields the Double
                ' default of 0 and throws nothing.
                If Not Me.DesignMode Then
                    If m_bStoreDecimalNumber Then
                        If Not Me.DesignMode Then
                            If m_bStoreDecimalNumber Then
                                ' The text is parsed and then reformatted before returning, so
                                ' edits typed since the last Leave are included and the box shows
                                ' the normalized form as a side effect.
                                RefreshNumberFromText()
                                RefreshTextFromNumber()
                            End If
                        End If
                        Return m_dDecimalNumberStoredInTextBox
                    Else
                        ' Reading the number from a box that does not store one is a business
                        ' error rather than a logged failure.
                        Throw New BusinessException(ResourcesPool.GetString(KEY_TEXTBOX_DOESNT_STORE_DECIMAL_NUMBER))
                    End If
                End If
            Catch e As BusinessException
                Throw e
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Double)
            Try
                ' The value is stored even when StoreDecimalNumber is off; RefreshTextFromNumber
                ' then leaves the text alone, so only the stored number changes.
                m_dDecimalNumberStoredInTextBox = Value
                If Not Me.DesignMode Then
                    RefreshTextFromNumber()
                End If
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    Public Property NumberOfDecimalDigits() As Integer
        Get
            Try
                Return m_iDecimalDigits
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                ' Zero is allowed and formats a whole number; the new count is used on the next
                ' refresh and the current text is not reformatted here.
                If Value >= 0 Then
                    m_iDecimalDigits = Value
                Else
                    Throw New BusinessException("", ResourcesPool.GetString(KEY_DECIMAL_DIGITS_CANNOT_BE_NEGATIVE))
                End If
            Catch e As BusinessException
                Throw e
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Copies the box's layout onto the label and makes the label visible; outside design mode it
    ''' can be called repeatedly, and only the first call that finds both the label without a parent
    ''' and a parent on the box adds it to Controls.
    ''' </summary>
    Private Sub BuildLabel()
        Try
            If Not Me.DesignMode Then
                m_labelReadOnly.EmbeddedInControl = True
                m_labelReadOnly.Location = Location
                m_labelReadOnly.Name = "label" & Name
                m_labelReadOnly.Size = Size
                m_labelReadOnly.TabIndex = TabIndex
                m_labelReadOnly.Visible = True
                m_labelReadOnly.Anchor = Anchor
                m_labelReadOnly.Font = Font

                m_labelReadOnly.Text = Text

                ' The parent check keeps the label from being added twice; the background is
                ' copied from the parent only on that first placement, and a transparent parent
                ' background is not copied.
                If m_labelReadOnly.Parent Is Nothing Then
                    If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                        Me.Parent.Controls.Add(m_labelReadOnly)
                    End If
                    If Not Me.Parent Is Nothing AndAlso Not (Me.Parent.BackColor.Equals(Color.Transparent)) Then
                        m_labelReadOnly.BackColor = Me.Parent.BackColor
                    End If
                End If

                ' An explicit colour string from LabelDisplaymodeViewForeColor wins over the
                ' user's view colour.
                If m_LabelDisplaymodeViewForeColor = "" Then
                    m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
                Else
                    m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(m_LabelDisplaymodeViewForeColor)
                End If

                m_labelReadOnly.TextAlign = HorizontalAlignment.Left
            End If
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    Protected Overrides Sub OnCreateControl()
        Try
            ' Building the label on creation places it on the parent as soon as the box has one.
            BuildLabel()

        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub RefreshTextFromNumberOLD()
        Dim dNumber As Double
        Dim dFraction As Double
        Dim iInteger As Integer
        Dim sTextsFromInteger(), sReplacedString, sCero As String
        Dim sInteger() As String
        Dim m As Match
        Dim mc As MatchCollection
        Dim r As Regex
        Dim i As Integer

        Try
            dNumber = m_dDecimalNumberStoredInTextBox
            iInteger = Math.Floor(dNumber)
            dFraction = dNumber - iInteger


            dFraction = Utilities.Round(dFraction, m_iDecimalDigits)
            sInteger = dFraction.ToString.Split(","c)

            If sInteger.Length = 1 Then
                sCero = "00"
                If sInteger(0) = "1" Then
                    iInteger += 1
                End If
            Else
                sCero = sInteger(1)
            End If

            r = New Regex("(.{1,3})", RegexOptions.RightToLeft)
            mc = r.Matches(iInteger.ToString)
            ReDim sTextsFromInteger(0 To mc.Count - 1)
            i = mc.Count - 1
            For Each m In mc
                sTextsFromInteger(i) = m.Groups(0).Captures(0).ToString
                i = i - 1
            Next
            'Juntamos entre puntos las 
            sReplacedString = String.Join(".", sTextsFromInteger)
            Text = sReplacedString & "," & sCero
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Writes the stored number back as text, only outside design mode and only while
    ''' StoreDecimalNumber is on.
    ''' </summary>
    Protected Sub RefreshTextFromNumber()
        Dim sAux As String
        Try
            If Not Me.DesignMode Then
                If m_bStoreDecimalNumber Then
                    ' FormatCurrency uses the current culture with a leading zero, a minus sign
                    ' rather than parentheses for negatives, and digit grouping; for example
                    ' 1234.5 with two digits in a culture using "." for groups, "," for decimals
                    ' and a trailing symbol gives "1.234,50" followed by a space and the symbol.
                    sAux = FormatCurrency(m_dDecimalNumberStoredInTextBox, m_iDecimalDigits, TriState.True, TriState.False, TriState.True)
                    ' The current culture's currency symbol is removed wherever it appears,
                    ' before or after the number.
                    Dim sSymbol As String = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencySymbol
                    ' Without a currency symbol in the culture there is nothing to remove.
                    If sSymbol <> "" Then
                        sAux = sAux.Replace(sSymbol, "")
                    End If
                    Text = sAux
                    ' Trim removes the space left between the number and the removed symbol,
                    ' e.g. "1.234,50 " becomes "1.234,50".
                    Text = Text.Trim
                End If
            End If
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Parses the text into the stored number; an empty text leaves the stored number unchanged and
    ''' raises nothing.
    ''' </summary>
    Protected Sub RefreshNumberFromText()
        Dim oRegExpValidate As RegExpValidation
        Try
            If Not Me.DesignMode Then
                If Text <> "" Then
                    ' Text passes only if IsNumeric accepts it and RegExpValidation accepts it as
                    ' DecimalScientific; Double.Parse then reads it with the current culture's
                    ' separators.
                    If IsNumeric(Text) Then
                        oRegExpValidate = New RegExpValidation
                        If oRegExpValidate.Validate(Text, RegExpValidation.TypeValidation.DecimalScientific) Then
                            Try
                                m_dDecimalNumberStoredInTextBox = System.Double.Parse(Text)
                                oRegExpValidate = Nothing
                            Catch ex As Exception
                                ' A parse failure after both checks passed is reported the same
                                ' way as text that fails a check: the event first, then the
                                ' BusinessException.
                                RaiseEvent TextIsNotNumberException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                                Throw New BusinessException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                            End Try
                        Else
                            oRegExpValidate = Nothing
                            RaiseEvent TextIsNotNumberException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                            Throw New BusinessException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                        End If
                    Else
                        RaiseEvent TextIsNotNumberException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                        Throw New BusinessException(ResourcesPool.GetString(KEY_TEXT_IS_NOT_NUMBER))
                    End If
                End If
            End If
        Catch e As BusinessException
            Throw e
        Catch e As LogSavedException
            Throw e
        Catch e As Exception
            LogClient.SaveErrorInRemoteLogFile(e)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' On leaving the box the typed text is parsed and shown again in the standard format, for
    ''' example "1234,5" becoming "1.234,50" in the culture above.
    ''' </summary>
    Private Sub WinTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
        Try
            If Not Me.DesignMode Then
                If m_bStoreDecimalNumber Then
                    RefreshNumberFromText()
                    RefreshTextFromNumber()
                End If
            End If
        Catch ex As LogSavedException
            ' Do nothing
        Catch ex As Exception
            ' Errors are logged and not rethrown, so leaving the box never throws; for invalid
            ' text the TextIsNotNumberException event has already been raised by then.
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
        End Try
    End Sub
#End Region

    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Every text change is copied to the label so View mode shows the current value;
                ' the Nothing check lets the setter run while the label is not yet created.
                MyBase.Text = Value
                If Not m_labelReadOnly Is Nothing Then
                    m_labelReadOnly.Text = Value
                End If
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' This hides the base property by signature, so it applies only when the control is used
    ''' through a WinTextBox reference; calls through the base type change only the text box.
    ''' </summary>
    Public Overloads Property Visible() As Boolean
        Get
            Try
                ' In View mode the box itself is hidden, so its visibility is read from the label.
                If m_iDisplayMode = DisplayModes.Edit Then
                    Return MyBase.Visible
                Else
                    Return m_labelReadOnly.Visible
                End If
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Showing displays only the control that matches the current mode and hides the
                ' other; hiding turns both off.
                If Value Then
                    If m_iDisplayMode = DisplayModes.Edit Then
                        MyBase.Visible = True
                        If Not m_labelReadOnly Is Nothing Then
                            m_labelReadOnly.Visible = False
                        End If
                    Else
                        If Not m_labelReadOnly Is Nothing Then
                            m_labelReadOnly.Visible = True
                        End If
                        MyBase.Visible = False
                    End If
                Else
                    MyBase.Visible = False
                    If Not m_labelReadOnly Is Nothing Then
                        m_labelReadOnly.Visible = False
                    End If
                End If
            Catch e As LogSavedException
                Throw e
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                Throw New LogSavedException
            End Try
        End Set
    End Property

End Class
