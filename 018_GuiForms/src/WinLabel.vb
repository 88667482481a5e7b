' Shows a read-only, localized caption with a borderless multiline TextBox instead of a Label, so
' the text can wrap and be selected while Tab skips it. ChangeLanguage fills Text from a resource
' key and logs a missing key unless the label is embedded in another control. ChangeDisplayMode,
' ChangeColor and OnCreateControl take the foreground from the user's color settings and copy the
' parent's background unless AllowChangeColor is set. EmbeddedInControl switches the foreground to
' the text-box view color and turns off the missing-key log.
Imports System.Windows.Forms
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

Public Class WinLabel
    Inherits TextBox
    Implements IMultiLanguage
    Implements IToolTipable
    Implements IMultiModeDisplayable
    Implements IColorChanged


#Region " Members "

    ''' <summary>
    ''' Prefix of the logged message; the control's name and its parent's name are appended to it.
    ''' </summary>
    Private m_sErrorMissingKey As String = "Falta ResourceKeyForText de "
    Private m_sKeyForText As String
    Private m_sKeyForTooltip As String
    ''' <summary>
    ''' Set through EmbeddedInControl. When true, the missing-key log is skipped and the foreground
    ''' uses the text-box view color instead of the label color.
    ''' </summary>
    Private m_bEmbeddedInControl As Boolean
    ''' <summary>
    ''' When true, the parent's background is never copied and the label keeps its own BackColor.
    ''' </summary>
    Private m_AllowChangeColor As Boolean

#End Region

#Region " Constructor "

    Public Sub New()

        Try
            Font = New System.Drawing.Font("Tahoma", 10)
            ' The color setting is held as a string, which ColorStringToRGB turns into a Color.
            ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
            ' Starting background, used until OnCreateControl or a color change copies the
            ' parent's.
            BackColor = Color.FromArgb(251, 251, 253)
            BorderStyle = Windows.Forms.BorderStyle.None
            Me.Multiline = True
            m_bEmbeddedInControl = False
            Me.TabStop = False
            ' ReadOnly together with TabStop off means the box cannot be edited or reached by Tab,
            ' yet it still behaves as a TextBox.
            Me.ReadOnly = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Propiedades "

    ' ---------------------------------------------------------------------------
    ' Flag para conocer si lo embeben en otro control o no.
    ' ---------------------------------------------------------------------------
    Public WriteOnly Property EmbeddedInControl() As Boolean
        Set(ByVal value As Boolean)
            ' Write-only, so callers cannot read it back. Set it before ChangeLanguage and
            ' ChangeDisplayMode, because both branch on it.
            m_bEmbeddedInControl = value
        End Set
    End Property

    ' ---------------------------------------------------------------------------
    ' Clave de recurso para conseguir la cadena de caracteres que irá en
    ' la propiedad Text
    ' ---------------------------------------------------------------------------
    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal sKey As String)
            ' Stores the key only; Text changes on the next ChangeLanguage call.
            m_sKeyForText = sKey
        End Set
    End Property

    ' ---------------------------------------------------------------------------
    ' Clave de recurso para conseguir la cadena de caracteres que irá
    ' como tooltip.
    ' ---------------------------------------------------------------------------
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            m_sKeyForTooltip = sKey
        End Set
    End Property

#End Region

#Region " Metodos Publicos "

    ' ---------------------------------------------------------------------------
    ' ChangeLanguage
    ' Implementación del contrato method ChangeLanguage de la interface
    ' IMultiLanguage
    ' ---------------------------------------------------------------------------
    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' Three cases: with no key and not embedded, the control and parent names are logged
            ' and Text stays as it was; with a key, the string is loaded; with no key while
            ' embedded, nothing happens.
            If (m_sKeyForText Is Nothing OrElse m_sKeyForText = "") AndAlso Not m_bEmbeddedInControl Then
                ' Reads Parent.Name, so the label must already sit on a parent; otherwise the
                ' resulting exception goes to the generic catch below.
                LogClient.SaveErrorInRemoteLogFile(m_sErrorMissingKey & Name & " " & Parent.Name, ResourcesPool.ActualLanguage)
            ElseIf m_sKeyForText IsNot Nothing AndAlso m_sKeyForText <> "" Then
                Text = ResourcesPool.GetString(m_sKeyForText)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

    ' ---------------------------------------------------------------------------
    ' ChangeDisplayMode
    ' Cambio el foreColor de los textos de los Label según el display mode
    ' ---------------------------------------------------------------------------
    Public Sub ChangeDisplayMode(ByVal m As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode

        Try

            ' Edit and EditSelection both reset a non-embedded label to the label color; any other
            ' mode leaves ForeColor as it is.
            Select Case m

                Case DisplayModes.Edit
                    If Not m_bEmbeddedInControl Then
                        ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                    End If
                Case DisplayModes.EditSelection
                    If Not m_bEmbeddedInControl Then
                        ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                    End If
            End Select

            ' Embedded labels get the text-box view color in every mode; the branches above skip
            ' embedded labels, so the two never both apply.
            If m_bEmbeddedInControl Then
                ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            End If

            ' Copies the parent's background so the label blends in. A transparent parent is
            ' skipped, since a TextBox does not accept a transparent BackColor, and
            ' AllowChangeColor set to True blocks the copy.
            If Not Parent Is Nothing AndAlso Not Parent.BackColor.Equals(Color.Transparent) And Not m_AllowChangeColor Then
                BackColor = Parent.BackColor
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' OnCreateControl
    ' -------------------------------------------------------------------------
    Protected Overrides Sub OnCreateControl()
        Try
            ' Makes the same parent-background copy as ChangeDisplayMode, once the control is
            ' created and has its parent.
            If Not Parent Is Nothing AndAlso Not Parent.BackColor.Equals(Color.Transparent) And (Not m_AllowChangeColor) Then
                BackColor = Parent.BackColor
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' ---------------------------------------------------------------------------
    ' Propiedad que obliga a un control para que este siempre permita el cambio
    ' ---------------------------------------------------------------------------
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
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, value)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ' ---------------------------------------------------------------------------
    ' changecolor
    ' ---------------------------------------------------------------------------
    Public Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            ' Failures while reading or applying the parent's background, for example when there
            ' is no parent, are dropped so the foreground reset below still runs.
            Try
                If Not AllowChangeColor Then
                    BackColor = Parent.BackColor
                End If
            Catch ex As Exception
            End Try
            ' Embedded labels keep the foreground that ChangeDisplayMode gave them.
            If Not m_bEmbeddedInControl Then
                ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
