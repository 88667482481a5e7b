' A group box that shows its title through a bold child label and passes language, display-mode,
' style and colour changes on to its child controls. The constructor creates the label, and
' OnCreateControl calls BuildLabel to place it inside the box at run time. After that, the text,
' Visible and enabled properties keep the label's text, visibility and enabled state in step with
' the box. Setting text also sizes the label through CalculaAnchuraLabel, which estimates a width
' from the character count. Each member logs unexpected exceptions remotely and rethrows them as
' LogSavedException.
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports System.ComponentModel

Public Class WinGroupBox
    Inherits GroupBox
    Implements IMultiModeDisplayable
    Implements IMultiLanguage
    Implements IStyle
    Implements IColorChanged

#Region "Miembros de IMultiLanguage"
    ''' <summary>
    ''' Resource key that ChangeLanguage looks up to replace the box text; while it is Nothing or
    ''' empty, a language change leaves the text as it is.
    ''' </summary>
    Private m_sResourceKeyForText As String
#End Region

#Region "Miembros de Grupbox con título"
    ' Componentes
    Private m_labelReadOnly As WinLabel
#End Region

#Region "Miembros de IMultiModeDisplayable"
    ''' <summary>
    ''' Last mode passed to ChangeDisplayMode; it stays at the enum's default until that method
    ''' first completes.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes

#End Region
    ''' <summary>
    ''' Especifica si es un valor usa label o no.
    ''' usado en group box
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private m_UseLabelTitle As Boolean = True

    ''' <summary>
    ''' Read by the constructor, ChangeLanguage, ChangeColor, OnCreateControl and the Visible,
    ''' enabled and text setters before they touch m_labelReadOnly. The initializer makes it True
    ''' when the constructor runs, so the label always exists.
    ''' </summary>
    Public Property UseLabelTitle() As Boolean
        Get
            ' A LogSavedException is passed on untouched so that it is logged only once. Any other
            ' exception is logged through SaveErrorInRemoteLogFile and replaced by a
            ' LogSavedException. The same pattern is used throughout the class.
            Try
                UseLabelTitle = m_UseLabelTitle
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_UseLabelTitle = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex, value)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property

    Dim m_LabelTitleWidth As Integer

    ''' <summary>
    ''' Stored for IColorChanged callers; it is only read back through AllowChangeColor.
    ''' </summary>
    Private m_AllowChangeColor As Boolean

    Public Sub New()
        Try
            ' The box caption font is set here; BuildLabel later gives the title label a bold font
            ' of the same size.
            MyBase.Font = New Font("Tahoma", 10)
            MyBase.FlatStyle = Windows.Forms.FlatStyle.System

            ' Always True at this point, because field initializers run before the constructor
            ' body, so the label is created for every instance.
            If m_UseLabelTitle = True Then
                m_labelReadOnly = New WinLabel
                ' ChangeLanguage skips any child whose name equals "label" followed by the box
                ' name, which keeps the title label out of its forwarding loop.
                m_labelReadOnly.Name = "label" & MyBase.Name
                m_labelReadOnly.Size = New Size(0, 18)
                m_labelReadOnly.AutoSize = True
                m_labelReadOnly.Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' The label gets its own resource key, separate from the box's
                ' m_sResourceKeyForText.
                m_labelReadOnly.ResourceKeyForText = "TextVacio"
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try
    End Sub


#Region "IMultiModeDisplayable"
    ''' <summary>
    ''' <seealso cref=IMultiModeDisplayable/>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DisplayMode() As DisplayModes
        Get
            Return m_iDisplayMode
        End Get
    End Property

#End Region

#Region "IMultiLanguage"
    ''' <summary>
    ''' <seealso cref=IMultiLanguage/>
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal value As String)
            Try
                m_sResourceKeyForText = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Cambia el idioma
    ''' <seealso cref=IMultiLanguage/>
    ''' </summary>
    ''' <param name="oMultiLanguage"></param>
    ''' <remarks></remarks>
    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) _
        Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try

            ' Me.Text binds to the shadowing text property of this class, so the label text and
            ' label width are updated here as well.
            If m_sResourceKeyForText IsNot Nothing AndAlso m_sResourceKeyForText <> "" Then
                Me.Text = ResourcesPool.GetString(m_sResourceKeyForText)
            End If

            Dim oControl As Control
            For Each oControl In Me.Controls
                ' The title label is excluded by name, and disposed children are skipped, before
                ' ChangeLanguage is forwarded to children that implement IMultiLanguage.
                If oControl.Name <> "label" & Me.Name Then
                    If TypeOf (oControl) Is IMultiLanguage Then
                        If oControl.IsDisposed = False Then
                            CType(oControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                        End If
                    Else
                        'Si no hace nada
                    End If
                End If
            Next

            ' The flat style is set again after children have been updated, and then the label is
            ' given the translated text.
            MyBase.FlatStyle = Windows.Forms.FlatStyle.System
            If m_UseLabelTitle Then
                m_labelReadOnly.Text = Me.Text
                m_labelReadOnly.Refresh()
            End If
            MyBase.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The active language is logged as an integer to identify which switch failed.
            SaveErrorInRemoteLogFile(ex, CType(ResourcesPool.ActualLanguage, Integer))
            Throw (New LogSavedException())
        End Try

    End Sub
#End Region


    ''' <summary>
    ''' Cambia el modo del formulario
    ''' <seealso cref=IMultiModeDisplayable/>
    ''' </summary>
    ''' <param name="iMode"></param>
    ''' <remarks></remarks>
    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) _
        Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            Dim oControl As Control
            ' Children are updated first. If one of them throws, the exception path is taken and
            ' m_iDisplayMode keeps its previous value.
            For Each oControl In Me.Controls
                If TypeOf (oControl) Is IMultiModeDisplayable Then
                    CType(oControl, IMultiModeDisplayable).ChangeDisplayMode(iMode)
                Else
                    'Si no hace nada
                End If
            Next

            m_iDisplayMode = iMode
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex, CType(iMode, Integer))
            Throw (New LogSavedException())
        End Try
    End Sub


#Region "IStyle"
    ''' <summary>
    ''' Only forwards the style to children that implement IStyle; nothing on the box itself is
    ''' restyled.
    ''' </summary>
    Public Overridable Sub ApplyStyle(ByVal oStyle As WinStyle) _
                Implements IStyle.ApplyStyle
        Try
            Dim oControl As Control
            For Each oControl In Me.Controls
                If TypeOf (oControl) Is IStyle Then
                    CType(oControl, IStyle).ApplyStyle(oStyle)
                Else
                    'Si no hace nada
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try

    End Sub
#End Region

#Region "IColorChanged"
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex, value)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property

    ''' <summary>
    ''' <seealso cref=IColorChanged/>
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ChangeColor() _
                Implements IColorChanged.ChangeColor
        Try
            ' Both colours come from the user colour strings held in ColoresDeUsuario and are
            ' converted by Utilities.ColorStringToRGB. The box takes the form colour and the
            ' group-box title colour.
            Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            Me.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTituloGroupBox)

            Dim oControl As Control
            For Each oControl In Me.Controls
                If TypeOf (oControl) Is IColorChanged Then
                    ' Disposed children are skipped, so a child removed during an earlier change
                    ' is not called again.
                    If oControl.IsDisposed = False Then
                        CType(oControl, IColorChanged).ChangeColor()
                    End If
                Else
                    'Si no hace nada
                End If
            Next

            If m_UseLabelTitle Then
                ' The title label takes the user label colour rather than the box ForeColor set
                ' above.
                m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
            End If
            MyBase.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try
    End Sub
#End Region


#Region "No especificados"


    ''' <summary>
    ''' Construye el label
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildLabel()
        Try
            ' Runs only at run time; in the designer the label is neither shown nor added.
            If Me.DesignMode = False Then
                m_labelReadOnly.Visible = True
                m_labelReadOnly.TabIndex = Me.TabIndex
                m_labelReadOnly.Visible = True
                ' The label is placed only once, while it has no parent. It is added to this box
                ' only when the box itself already sits in a parent.
                If (m_labelReadOnly.Parent Is Nothing) Then
                    If (Me.Parent IsNot Nothing) AndAlso Me.Parent.Controls IsNot Nothing Then
                        Me.Controls.Add(m_labelReadOnly)
                    End If
                    ' Left 6 puts the title just inside the box edge; Top keeps whatever vertical
                    ' position the label already had.
                    m_labelReadOnly.Left = 6
                    m_labelReadOnly.Top = m_labelReadOnly.Location.Y
                    ' The label copies the parent's background unless that background is
                    ' transparent, so it paints solid behind the title.
                    If (Me.Parent IsNot Nothing) AndAlso Not Me.Parent.BackColor.Equals(Color.Transparent) Then
                        m_labelReadOnly.BackColor = Me.Parent.BackColor
                    End If

                End If
                ' Re-created on every call, so the bold title follows the box's current font size.
                m_labelReadOnly.Font = New System.Drawing.Font("Tahoma", Me.Font.Size, FontStyle.Bold)
                m_labelReadOnly.TextAlign = HorizontalAlignment.Left
                ' Brings the label above the other children so content laid out in the box does
                ' not cover the title.
                m_labelReadOnly.BringToFront()
                m_labelReadOnly.Refresh()
                MyBase.Refresh()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try
    End Sub

#Region "Overrides"


    ''' <summary>
    ''' Called when the control is first created; from this point the title label is built and
    ''' placed.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        Try
            If Me.m_UseLabelTitle Then
                BuildLabel()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try
    End Sub


    ''' <summary>
    ''' Cambio de la propiedad visible
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overloads Property Visible() As Boolean
        Get
            Try
                Return (MyBase.Visible)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                MyBase.Visible = value
                If m_UseLabelTitle = True Then
                    m_labelReadOnly.Visible = value
                End If
                Me.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Cambio de la propiedad enabled
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overloads Property enabled() As Boolean
        Get
            Try
                Return (MyBase.Enabled)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                MyBase.Enabled = value
                If m_UseLabelTitle = True Then
                    m_labelReadOnly.Enabled = value
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Text, so only calls through a WinGroupBox reference update the label and
    ''' resize it.
    ''' </summary>
    Public Overridable Shadows Property text() As String
        Get
            Try
                Return MyBase.Text
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Get
        Set(ByVal value As String)
            Try
                MyBase.Text = value
                If m_UseLabelTitle = True Then
                    m_labelReadOnly.Text = value
                    ' An empty title hides the label entirely; any other title shows it and
                    ' recalculates its width.
                    If m_labelReadOnly.Text <> "" Then
                        m_labelReadOnly.Visible = True
                        ''''''
                        ' Calculamos el ancho del label en
                        ' base al texto que contiene
                        ''''''
                        CalculaAnchuraLabel()
                    Else
                        m_labelReadOnly.Visible = False
                    End If
                    m_labelReadOnly.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException())
            End Try
        End Set
    End Property
#End Region

#End Region

#Region "Cálculo del ancho del label"


    ''' <summary>
    ''' Estimates the label width in pixels from the text length, using a per-character factor that
    ''' gets smaller as the text gets longer. The result is then widened for texts that contain many
    ''' long characters. Products are Doubles converted to Integer Width by rounding to the nearest
    ''' even value. For example, 25 characters give 25 × 7.17 = 179.25, which becomes 179.
    ''' </summary>
    Private Sub CalculaAnchuraLabel()
        Try
            Dim me_textLength As Integer = m_labelReadOnly.Text.Length

            ' The bands are tested from longest to shortest, so the first match wins: 70 or more
            ' gives 6.75, down to under 10 giving 7.5. The 10–19 and 20–29 bands share the factor
            ' 7.17.
            If (me_textLength >= 70) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 6.75
            ElseIf (me_textLength >= 60) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 6.9
            ElseIf (me_textLength >= 50) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 6.92
            ElseIf (me_textLength >= 40) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 7
            ElseIf (me_textLength >= 30) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 7.1
            ElseIf (me_textLength >= 20) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 7.17
            ElseIf (me_textLength >= 10) Then
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 7.17
            Else
                m_labelReadOnly.Width = m_labelReadOnly.Text.Length * 7.5
            End If

            '''
            'Calcula las letras alargadas que tiene el texto
            '''
            Dim numeroDeLetrasAlargadas As String
            Try
                ' The value returned by NumeroCaracteresLargosEnTexto is stored in a String
                ' variable and converted implicitly when compared with 5 and 8.
                numeroDeLetrasAlargadas =
                        Utilities.NumeroCaracteresLargosEnTexto(
                                m_labelReadOnly.Text)
                ' Widening applies only when the returned value is 5 or more. For example, 25
                ' characters with a value of 6 reach the last branch: 179 × 1.02 = 182.58, which
                ' becomes 183.
                If (numeroDeLetrasAlargadas >= 5) Then
                    If (me_textLength >= 50) Then
                        If (numeroDeLetrasAlargadas >= 8) Then
                            m_labelReadOnly.Width = m_labelReadOnly.Width * 1.05
                        Else
                            ' For texts of 50 or more characters, a value from 5 to 7 leaves the
                            ' width unchanged.
                            m_labelReadOnly.Width = m_labelReadOnly.Width * 1
                        End If
                    ElseIf (me_textLength >= 40) Then
                        m_labelReadOnly.Width = m_labelReadOnly.Width * 1.05
                    ElseIf (me_textLength >= 30) Then
                        m_labelReadOnly.Width = m_labelReadOnly.Width * 1.03
                    Else
                        m_labelReadOnly.Width = m_labelReadOnly.Width * 1.02
                    End If
                End If
            Catch ex As Exception
                ' If counting or converting fails, a flat 3% widening is applied instead, and the
                ' error is neither logged nor rethrown.
                m_labelReadOnly.Width = m_labelReadOnly.Width * 1.03
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException())
        End Try
    End Sub

#End Region
End Class
