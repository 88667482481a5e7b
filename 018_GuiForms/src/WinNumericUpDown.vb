' A NumericUpDown that can swap itself for a read-only label drawn over the same spot in its
' parent. A hidden WinLabel is created in the constructor. BuildLabel copies the control's
' position, size, font and text onto it when the control is created and on each switch to view
' mode. The Text override keeps the label's text in step. ChangeDisplayMode and the shadowed
' Visible decide which of the two is shown. Every method and property logs any exception other
' than LogSavedException remotely and replaces it with LogSavedException, so an error is logged
' only once.
Imports Gui
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client

Public Class WinNumericUpDown
    Inherits NumericUpDown
    Implements IToolTipable
    Implements IMultiModeDisplayable

    ''' <summary>
    ''' The setter also hands this key to the label, so the same tooltip appears in view mode.
    ''' </summary>
    Private m_sKeyForTooltip As String


    ''' <summary>
    ''' Shown in place of the control in View mode. It has no parent until BuildLabel first adds it
    ''' to the control's parent.
    ''' </summary>
    Private m_labelReadOnlyMode As WinLabel
    ''' <summary>
    ''' Starts as Edit in the constructor. The Visible property reads it to choose which element to
    ''' report on or show.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes
    Private m_iEditionMode As EditionModes


    ' Variables prues pour le cacul de la valeur par défaut 
    Private m_iInnerNumber As Integer
    Public Sub New()
        MyBase.New()

        Try
            ' The label is created without a parent, because the control has none yet during
            ' construction.
            m_labelReadOnlyMode = New WinLabel
            m_labelReadOnlyMode.Visible = False
            m_iDisplayMode = DisplayModes.Edit
            ' La police utilisée par le sélectionneur est celle utilisée par Windows
            Me.Font = New System.Drawing.Font("Tahoma", 10)
            ' This runs after the font is set just above, so the label gets the same Tahoma 10 as
            ' the spinner.
            m_labelReadOnlyMode.ForeColor = Me.ForeColor
            m_labelReadOnlyMode.Font = Me.Font
            m_labelReadOnlyMode.TextAlign = HorizontalAlignment.Center
            ' Simuler la sélectionneur d'entier
            m_labelReadOnlyMode.EmbeddedInControl = True
        Catch exSaved As LogSavedException
            ' An exception that has already been logged is rethrown unchanged, so it is not logged
            ' a second time.
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return m_sKeyForTooltip
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal sKey As String)
            Try
                m_sKeyForTooltip = sKey
                m_labelReadOnlyMode.ResourceKeyForTooltip = sKey
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property CurrentEditionMode() As EditionModes
        Get
            Try
                Return m_iEditionMode
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As EditionModes)
            Try
                Select Case Value
                    Case EditionModes.Mandatory
                        ' Mandatory fields get a light orange background and NotMandatory fields a
                        ' white one. Any other value keeps the current color but is still stored.
                        BackColor = System.Drawing.Color.FromArgb(252, 221, 180)
                    Case EditionModes.NotMandatory
                        Me.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
                End Select
                m_iEditionMode = Value
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                ' The mode value is passed along with the exception as logging context.
                LogClient.SaveErrorInRemoteLogFile(ex, CStr(Value))
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Overloads Sub ChangeDisplayMode(ByVal iMode As DisplayModes) _
    Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            ' The mode is stored before the swap, so Visible reports on the right element
            ' afterwards.
            m_iDisplayMode = iMode
            Select Case iMode
                Case DisplayModes.View
                    ' The label is rebuilt first so it matches the control's current location,
                    ' size and text before it is shown.
                    BuildLabel()
                    m_labelReadOnlyMode.Visible = True
                    ' Me.Hide() indispensable sous Windows Vista et Seven : Problème de rafraichissement
                    Me.Hide()
                Case DisplayModes.Edit
                    m_labelReadOnlyMode.Visible = False
                    Me.Show()
            End Select
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' This only stores the mode. Unlike the CurrentEditionMode setter, it does not change the
    ''' background color.
    ''' </summary>
    Public Overloads Sub ChangeEditionMode(ByVal iMode As EditionModes)
        Try
            m_iEditionMode = iMode
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Construction du label permettant d'afficher ou non la zone d'édition
    Private Sub BuildLabel()
        Try
            ' Copying the geometry and anchor makes the label cover exactly the area of the
            ' control and resize with it.
            m_labelReadOnlyMode.Location = Me.Location
            m_labelReadOnlyMode.Name = "label" & Me.Name
            m_labelReadOnlyMode.Size = Me.Size
            m_labelReadOnlyMode.TabIndex = Me.TabIndex
            m_labelReadOnlyMode.Anchor = Me.Anchor

            m_labelReadOnlyMode.Font = Me.Font

            ' On the first call the label is added to the control's parent and takes that parent's
            ' colors. This needs Me.Parent to be set, or the resulting error surfaces as
            ' LogSavedException. Later calls reuse the label's existing parent colors.
            If m_labelReadOnlyMode.Parent Is Nothing Then
                Me.Parent.Controls.Add(m_labelReadOnlyMode)
                m_labelReadOnlyMode.ForeColor = Me.Parent.ForeColor
                m_labelReadOnlyMode.BackColor = Me.Parent.BackColor
            Else
                m_labelReadOnlyMode.ForeColor = m_labelReadOnlyMode.Parent.ForeColor
                m_labelReadOnlyMode.BackColor = m_labelReadOnlyMode.Parent.BackColor
            End If
            ' The displayed value is copied as text; for example, a spinner showing 42 yields a
            ' label reading "42".
            m_labelReadOnlyMode.Text = Me.Text
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overloads Overrides Sub OnCreateControl()
        Try
            MyBase.OnCreateControl()
            ' The label is built as soon as the control is created, so it already sits in the
            ' parent before the first switch to View.
            BuildLabel()
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                MyBase.Text = sValue
                ' The guard is needed because this setter can be reached before the constructor
                ' has created the label, for example during base construction.
                If Not (m_labelReadOnlyMode Is Nothing) Then
                    m_labelReadOnlyMode.Text = sValue
                End If
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Shadows means only calls made through a WinNumericUpDown reference use this logic. Calls
    ''' made through a Control reference reach the base property.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Try
                ' In View mode the control itself is hidden, so the label's visibility is what
                ' counts.
                If m_iDisplayMode = DisplayModes.Edit Then
                    Return MyBase.Visible
                Else
                    Return m_labelReadOnlyMode.Visible
                End If
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            Try
                ' True shows only the element that matches the current mode and hides the other.
                ' False hides both.
                If bValue Then
                    If m_iDisplayMode = DisplayModes.Edit Then
                        MyBase.Visible = True
                        If Not (m_labelReadOnlyMode Is Nothing) Then
                            m_labelReadOnlyMode.Visible = False
                        End If
                    Else
                        If Not (m_labelReadOnlyMode Is Nothing) Then
                            m_labelReadOnlyMode.Visible = True
                        End If
                        MyBase.Visible = False
                    End If
                Else
                    MyBase.Visible = False
                    If Not (m_labelReadOnlyMode Is Nothing) Then
                        m_labelReadOnlyMode.Visible = False
                    End If
                End If
            Catch exSaved As LogSavedException
                Throw exSaved
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property


End Class
