' Wraps the standard Button so its caption and background image come from resource keys and are
' applied when ChangeLanguage runs. Setting the image key switches the button to
' FlatStyle.Standard. If the image is then not found, the button returns to FlatStyle.System. A
' button with no text key is reported to the remote log rather than left silently untranslated.
Imports System.ComponentModel
Imports Generic.Log
Imports Generic.Log.Client

Public Class WinButton
    Inherits Button
    Implements Generic.Resources.IMultiLanguage, IToolTipable

#Region "ATRIBUTOS"

    ''' <summary>
    ''' The control's Name is appended to this prefix to form the message logged when no text key
    ''' was set.
    ''' </summary>
    Private m_sErrorMissingKey As String = "Falta ResourceKeyForText de "
    Private m_sKeyForText As String
    Private m_sKeyForBgImage As String
    Private m_sKeyForTooltip As String

#End Region


#Region "METODOS"

    Public Sub New()
        MyBase.New()
        ' Fixed Tahoma 8 with height 22 gives every WinButton the same look, whatever the designer
        ' defaults are.
        Me.Font = New Font("Tahoma", 8)
        Me.Height = 22
    End Sub
#End Region

#Region "PROPIEDADES"

    <DescriptionAttribute("Key de la variable en los resources para el Text del control")> _
   Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal sKey As String)
            m_sKeyForText = sKey
        End Set
    End Property

    <DescriptionAttribute("Key de la variable en los resources para imagen de fondo del control")> _
    Public Property ResourceKeyForBgImage() As String
        Get
            Return m_sKeyForBgImage
        End Get
        Set(ByVal sKey As String)
            ' A null or empty key leaves FlatStyle unchanged. Only a real key forces Standard so
            ' the image can be drawn.
            If sKey IsNot Nothing AndAlso sKey <> "" Then
                'Si me definieron añg image fuerzo FlatStyle a standard
                Me.FlatStyle = FlatStyle.Standard
            End If
            m_sKeyForBgImage = sKey
        End Set
    End Property
    <DescriptionAttribute("Key de la variable en los resources para el tooltip del control")> _
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            m_sKeyForTooltip = sKey
        End Set
    End Property

#End Region

#Region "METODOS IMULTILANGUAGE"
    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try
            Dim oImage As Object
            If Not m_sKeyForText Is Nothing AndAlso m_sKeyForText <> "" Then
                Me.Text = Generic.Resources.ResourcesPool.GetString(m_sKeyForText)
            Else
                ' A missing text key is logged but not thrown, so the image key is still
                ' processed.
                LogClient.SaveErrorInRemoteLogFile(m_sErrorMissingKey & Me.Name, Generic.Resources.ResourcesPool.ActualLanguage)
            End If
            If Not m_sKeyForBgImage Is Nothing AndAlso m_sKeyForBgImage <> "" Then
                oImage = Generic.Resources.ResourcesPool.GetObject(m_sKeyForBgImage)
                If Not oImage Is Nothing Then
                    ' The image is centred, and replacing Image here means a later language change
                    ' swaps the picture too.
                    Me.ImageAlign = ContentAlignment.MiddleCenter
                    Me.Image = oImage
                Else
                    'si no sta la key para imagen, hay q volver al estilo de windows
                    Me.FlatStyle = FlatStyle.System

                End If
            End If
        Catch ex As LogSavedException
            ' An exception that is already a LogSavedException passes up unchanged. Any other
            ' exception is logged once and replaced by a new LogSavedException, so callers higher
            ' up do not log it again.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, Generic.Resources.ResourcesPool.ActualLanguage)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region


End Class
