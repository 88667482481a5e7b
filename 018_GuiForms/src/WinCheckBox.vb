' Wraps the standard CheckBox so its caption comes from a resource key and it can switch between
' Edit and View display modes, enabling or disabling itself while keeping its visibility. It keeps
' an optional WinLabel twin whose text follows the checkbox's Text. BuildLabel can place that
' label over the checkbox and copy its layout and look. Every member uses the same pattern: it
' passes a LogSavedException up unchanged, and it logs any other exception remotely before raising
' a new LogSavedException.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Generic.Log
Imports Generic.Log.Client


Public Class WinCheckBox
    Inherits CheckBox
    Implements Generic.Resources.IMultiLanguage, IToolTipable, IMultiModeDisplayable

#Region "ATRIBUTOS"

    Private m_sErrorMissingKey As String = "Falta ResourceKeyForText de "
    Private m_sKeyForText As String
    Private m_sKeyForTooltip As String
    ''' <summary>
    ''' Starts as Edit in the constructor. GetCurrentState reads this field, and ChangeDisplayMode
    ''' updates it.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes
    Private m_iControlStates As ControlStates
    Private m_iEditionMode As EditionModes
    ''' <summary>
    ''' Optional read-only label twin. While it is Nothing, BuildLabel and the Text setter leave it
    ''' alone.
    ''' </summary>
    Private m_labelReadOnly As WinLabel


#End Region

#Region "CONSTRUCTOR"

    Public Sub New()
        MyBase.New()
        Try
            Me.FlatStyle = FlatStyle.System
            Me.Font = New Font("Tahoma", 10)
            ' The control starts in Edit mode, so a freshly created checkbox is enabled and can
            ' report Focused.
            m_iDisplayMode = DisplayModes.Edit
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "PROPIEDADES"

    <DescriptionAttribute("Key de la variable en los resources para el Text del control")> _
   Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal sKey As String)
            Try
                m_sKeyForText = sKey
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property
    <DescriptionAttribute("Key de la variable en los resources para el tooltip del control")> _
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return m_sKeyForTooltip
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal sKey As String)
            Try
                m_sKeyForTooltip = sKey
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The setter writes the same value to the twin label first, so the label follows caption
    ''' changes, including those made by ChangeLanguage.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                If Not m_labelReadOnly Is Nothing Then
                    m_labelReadOnly.Text = sValue
                End If

                MyBase.Text = sValue
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

#End Region

#Region "METODOS IMULTILANGUAGE"
    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try
            ' Goes through the overridden Text property rather than MyBase.Text, so the label twin
            ' is updated as well.
            If Not m_sKeyForText Is Nothing AndAlso m_sKeyForText <> "" Then
                Text = Generic.Resources.ResourcesPool.GetString(m_sKeyForText)
            Else
                ' The message includes the parent's name. A checkbox with no parent therefore
                ' raises an exception here, which the catch below logs and converts.
                LogClient.SaveErrorInRemoteLogFile(m_sErrorMissingKey & Me.Name & " " & Me.Parent.Name, Generic.Resources.ResourcesPool.ActualLanguage)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, Generic.Resources.ResourcesPool.ActualLanguage)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#Region "METODOS IMULTIMODEDISPLAYABLE"
    ''' <summary>
    ''' Edit enables the control and View disables it. Any other mode changes nothing except the
    ''' stored mode. Show runs only when the control is already visible, so a hidden checkbox stays
    ''' hidden in either mode.
    ''' </summary>
    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements Gui.IMultiModeDisplayable.ChangeDisplayMode
        Try
            Select Case iMode
                Case DisplayModes.Edit
                    If Me.Visible Then Me.Show()
                    Me.Enabled = True

                Case DisplayModes.View
                    If Me.Visible Then Me.Show()
                    Me.Enabled = False
            End Select
            m_iDisplayMode = iMode
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Only records the edition mode; nothing in this class reads m_iEditionMode.
    ''' </summary>
    Public Sub ChangeEditionMode(ByVal iMode As Gui.EditionModes)
        Try
            m_iEditionMode = iMode
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Returns Focused only when the mode is Edit and the control has focus. For example, a
    ''' View-mode checkbox with focus returns Empty, and so does an Edit-mode one without focus.
    ''' </summary>
    Public Function GetCurrentState() As Gui.ControlStates
        Try
            If m_iDisplayMode = DisplayModes.Edit Then
                If Me.Focused Then
                    Return ControlStates.Focused
                Else
                    Return ControlStates.Empty
                End If
            Else
                Return ControlStates.Empty
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
#End Region

#Region "METODOS PRIVADOS"

    ''' <summary>
    ''' Copies the checkbox's position, size, tab order, colours, anchor and font onto the label so
    ''' that it sits exactly over the control. The label shows the caption only when the box is
    ''' checked and is blank otherwise.
    ''' </summary>
    Private Sub BuildLabel()
        Try

            If Not m_labelReadOnly Is Nothing Then
                m_labelReadOnly.Location = Me.Location
                m_labelReadOnly.Name = "label" & Me.Name
                m_labelReadOnly.Size = Me.Size
                m_labelReadOnly.TabIndex = Me.TabIndex
                m_labelReadOnly.Visible = True
                m_labelReadOnly.BackColor = Me.BackColor
                m_labelReadOnly.ForeColor = Me.ForeColor
                m_labelReadOnly.Anchor = Me.Anchor
                m_labelReadOnly.Font = Me.Font

                If Me.Checked Then
                    m_labelReadOnly.Text = Text
                Else
                    m_labelReadOnly.Text = ""
                End If
                ' The label is added to the parent only once, and only if the checkbox has a
                ' parent, so repeated calls do not add duplicates.
                If m_labelReadOnly.Parent Is Nothing Then
                    If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                        Me.Parent.Controls.Add(m_labelReadOnly)
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region

#Region "METODOS OVERRIDE"
    Protected Overrides Sub OnCreateControl()
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "METODOS OCULTOS"

    ''' <summary>
    ''' Hidden from the designer's property grid. Because it Shadows the base property, only code
    ''' holding a WinCheckBox reference reaches this version.
    ''' </summary>
    <Browsable(False)> _
    Public Shadows Property [Visible]() As Boolean
        Get
            Try
                Return MyBase.Visible
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal sValue As Boolean)
            ' A True value shows the control in either display mode, and False hides it.
            Try
                If sValue Then
                    If m_iDisplayMode = DisplayModes.Edit Then
                        MyBase.Visible = True
                    Else
                        MyBase.Visible = True
                    End If
                Else
                    MyBase.Visible = False
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property
#End Region
    


End Class
