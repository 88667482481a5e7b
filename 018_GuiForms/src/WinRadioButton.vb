' Wraps a Windows Forms radio button so that its caption comes from a resource key, it holds a
' tooltip key for IToolTipable, and its enabled state follows an edit or view display mode. Every
' member uses the same error pattern. A LogSavedException passes through unchanged, while any
' other exception is first written to the remote log and then replaced by a new LogSavedException,
' so each failure is logged once as it rises through callers. ResourceKeyForText has to be set
' before ChangeLanguage is called. ChangeDisplayMode records the mode that the Visible property
' reads.
Option Explicit On 

Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Public Class WinRadioButton
    Inherits RadioButton
    Implements IMultiLanguage, IToolTipable, IMultiModeDisplayable

    ''' <summary>
    ''' Prefix of the logged message when no text key is set; ChangeLanguage appends the control's
    ''' Name.
    ''' </summary>
    Private m_sErrorMissingKey As String = "Falta ResourceKeyForText de "
    ''' <summary>
    ''' Set through ResourceKeyForText and read only by ChangeLanguage.
    ''' </summary>
    Private m_sKeyForText As String
    Private m_sKeyForTooltip As String
    ''' <summary>
    ''' Label that BuildLabel sizes, fills and attaches to this button's parent.
    ''' </summary>
    Private m_labelReadOnly As WinLabel
    ''' <summary>
    ''' Last mode passed to ChangeDisplayMode; it holds the enum's default value until that first
    ''' call.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes


    Public Sub New()
        MyBase.New()

        Try
            ' System style lets the operating system draw the button.
            Me.FlatStyle = FlatStyle.System
            Me.Font = New Drawing.Font("Tahoma", 10) 'to force the MeasureText to take into account the font name

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the key; the caption changes on the next ChangeLanguage call.
    ''' </summary>
    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal sKeyForText As String)
            Try
                m_sKeyForText = sKeyForText

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property ResourceKeyForTooltip() As String Implements Gui.IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return m_sKeyForTooltip

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal sKey As String)
            Try
                m_sKeyForTooltip = sKey

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property


    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' With no key, the message with the control name and current language is logged and
            ' the method returns without throwing, so Text keeps its old value.
            If m_sKeyForText Is Nothing OrElse m_sKeyForText = "" Then
                SaveErrorInRemoteLogFile(m_sErrorMissingKey & Me.Name, ResourcesPool.ActualLanguage)
            Else
                ' The caption is looked up through the shared ResourcesPool, not through the
                ' oMultiLanguage argument.
                Me.Text = ResourcesPool.GetString(m_sKeyForText)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub


    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements Gui.IMultiModeDisplayable.ChangeDisplayMode

        Try
            ' Edit shows and enables the button. View shows it but disables it, so the choice
            ' stays readable but cannot be changed. Any other mode changes nothing on screen.
            Select Case iMode
                Case DisplayModes.Edit
                    Me.Show()
                    Me.Enabled = True

                Case DisplayModes.View

                    Me.Show()
                    ' This call goes through the shadowing Visible property below.
                    Me.Visible = True
                    Me.Enabled = False
            End Select

            ' The mode is stored even when the Select handles no case for it.
            m_iDisplayMode = iMode

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Protected Overrides Sub OnCreateControl()

        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Copies position, size, tab order, colors, anchor and font onto m_labelReadOnly, which must
    ''' already hold a label. The caption is copied only when Checked, so an unchecked option shows
    ''' as an empty label.
    ''' </summary>
    Private Shadows Sub BuildLabel()

        Try

            m_labelReadOnly.Location = Me.Location
            m_labelReadOnly.Name = "label" & Me.Name
            m_labelReadOnly.Size = Me.Size
            m_labelReadOnly.TabIndex = Me.TabIndex
            If Checked Then
                m_labelReadOnly.Text = Me.Text
            Else
                m_labelReadOnly.Text = ""
            End If


            m_labelReadOnly.BackColor = Me.BackColor
            m_labelReadOnly.ForeColor = Me.ForeColor
            m_labelReadOnly.Anchor = Me.Anchor
            m_labelReadOnly.Font = Me.Font


            ' The label is added only if it has no parent yet and this button has one, so repeated
            ' calls refresh its properties without adding it twice.
            If m_labelReadOnly.Parent Is Nothing Then
                If Not (Me.Parent Is Nothing OrElse Me.Parent.Controls Is Nothing) Then
                    Me.Parent.Controls.Add(m_labelReadOnly)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Adds only the logging pattern around the base Text.
    ''' </summary>
    Public Overrides Property Text() As String
        Get

            Try
                Return MyBase.Text

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try

        End Get
        Set(ByVal value As String)

            Try
                MyBase.Text = value

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Because this property shadows rather than overrides, only code holding a WinRadioButton
    ''' reference reaches it. In both display modes the base value is returned and set unchanged.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Try
                If m_iDisplayMode = DisplayModes.Edit Then
                    Return MyBase.Visible
                Else
                    Return MyBase.Visible
                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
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
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try

        End Set
    End Property
End Class
