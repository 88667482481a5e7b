' A picture box that loads its image from the shared ResourcesPool, using a resource key, whenever
' the language changes. It also stores a tooltip resource key that other code reads through
' IToolTipable. ResourceKeyForImage must be set before ChangeLanguage is called. Without a key the
' current image is kept and a message naming the control is logged instead. ApplyStyle passes the
' style on to child controls, and every member uses the same pattern of logging an error once and
' wrapping it in LogSavedException.
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

Public Class WinPictureBox
    Inherits PictureBox
    Implements IMultiLanguage
    Implements IToolTipable
    Implements IStyle

#Region "Variables"
    ''' <summary>
    ''' The control's Name is appended to this prefix when the image key is missing, so a control
    ''' named picLogo logs this text followed by picLogo.
    ''' </summary>
    Private m_sErrorMissingKey As String = "Falta ResourceKeyForImage de "
    Private m_sKeyForImage As String
    Private m_sKeyForTooltip As String
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'Establecer la fuente a Tahoma de 10 puntos
        Try
            Me.Font = New Font("Tahoma", 10)
        Catch oError As LogSavedException
            Throw oError
        Catch oError As Exception
            LogClient.SaveErrorInRemoteLogFile(oError)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region " Propiedades "
    ''' <summary>
    ''' Write-only, so the key cannot be read back; ChangeLanguage is its only reader.
    ''' </summary>
    Public WriteOnly Property ResourceKeyForImage() As String
        Set(ByVal value As String)
            Try
                m_sKeyForImage = value
            Catch oError As LogSavedException
                Throw oError
            Catch oError As Exception
                LogClient.SaveErrorInRemoteLogFile(oError)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "Implementación de IMultiLanguage"
    Public Overridable Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' A key that is Nothing or empty counts as missing, and no bitmap lookup is made for
            ' it.
            If m_sKeyForImage IsNot Nothing AndAlso m_sKeyForImage <> "" Then
                ' The bitmap comes from the shared ResourcesPool.GetBitmap, not from the
                ' oMultiLanguage argument.
                Me.Image = ResourcesPool.GetBitmap(m_sKeyForImage)
            Else
                ' The missing key is logged but not thrown, so the caller's loop over other
                ' controls carries on and the current image stays.
                LogClient.SaveErrorInRemoteLogFile(m_sErrorMissingKey & Me.Name)
            End If
        Catch oError As LogSavedException
            Throw oError
        Catch oError As Exception
            LogClient.SaveErrorInRemoteLogFile(oError, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Implementación de determinados miembros de Interface IToolTipable "
    ''' <summary>
    ''' Only stores the key; nothing in this class turns it into tooltip text.
    ''' </summary>
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return m_sKeyForTooltip
            Catch oError As LogSavedException
                Throw oError
            Catch oError As Exception
                LogClient.SaveErrorInRemoteLogFile(oError)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal sKey As String)
            Try
                m_sKeyForTooltip = sKey
            Catch oError As LogSavedException
                Throw oError
            Catch oError As Exception
                LogClient.SaveErrorInRemoteLogFile(oError)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "Interface IStyle"
    Public Overridable Sub ApplyStyle(ByVal oStyle As WinStyle) Implements IStyle.ApplyStyle
        Try
            ' Only child controls receive the style; the picture box itself is not changed here.
            For Each oControl As System.Windows.Forms.Control In Me.Controls
                If TypeOf oControl Is IStyle Then
                    CType(oControl, IStyle).ApplyStyle(oStyle)
                End If
            Next
        Catch oError As LogSavedException
            Throw oError
        Catch oError As Exception
            LogClient.SaveErrorInRemoteLogFile(oError)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
