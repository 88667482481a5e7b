' A panel that passes language, display-mode, style and color-change requests on to each of its
' direct child controls that implements the matching interface, so one call on the panel can
' update everything inside it. A child that is itself a WinPanel forwards the call again, so the
' request goes down through nested panels. Every member uses the same error pattern. An exception
' that is already a LogSavedException passes through unchanged. Any other exception is sent to the
' remote log and replaced by a new LogSavedException, so each error is logged only once as it
' moves up the call chain.
Imports System.Drawing
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

Public Class WinPanel
    Inherits Panel
    Implements IMultiLanguage, IMultiModeDisplayable, IStyle, IColorChanged

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        Try
            ' Child controls that never set their own Font take this 10-point Tahoma from the
            ' panel through Windows Forms ambient font inheritance.
            Me.Font = New System.Drawing.Font("tahoma", 10)
        Catch oError As LogSavedException
            ' Rethrowing an already-logged error as it is keeps the general handler below from
            ' logging it a second time.
            Throw oError
        Catch oError As Exception
            LogClient.SaveErrorInRemoteLogFile(oError)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Holds the value exposed through AllowChangeColor; ChangeColor below forwards to children
    ''' whatever this flag holds.
    ''' </summary>
    Private m_AllowChangeColor As Boolean
#End Region

#Region "Implementation of IMultiLanguage"
    Public Overridable Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' Only direct members of Controls are visited; grandchildren are reached only when a
            ' child forwards the call itself.
            For Each oControl As System.Windows.Forms.Control In Me.Controls
                If TypeOf oControl Is IMultiLanguage Then
                    ' Disposed children are skipped, so a control that was torn down but is still
                    ' listed is not asked to reload its resources.
                    If (Not oControl.IsDisposed) Then
                        CType(oControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                    End If
                End If
            Next
        Catch oError As LogSavedException
            Throw oError
        Catch oError As Exception
            ' The current language goes into the log entry as context for the failure.
            LogClient.SaveErrorInRemoteLogFile(oError, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Implements IMultiModeDisplayable"
    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            For Each oControl As System.Windows.Forms.Control In Me.Controls
                If TypeOf oControl Is IMultiModeDisplayable Then
                    ' Every child that implements IMultiModeDisplayable receives the same iMode,
                    ' and on failure that mode is written to the log.
                    CType(oControl, IMultiModeDisplayable).ChangeDisplayMode(iMode)
                End If
            Next
        Catch oError As LogSavedException
            Throw oError
        Catch oError As Exception
            LogClient.SaveErrorInRemoteLogFile(oError, iMode)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Interface IStyle"
    Public Overridable Sub ApplyStyle(ByVal oStyle As WinStyle) Implements IStyle.ApplyStyle
        Try
            For Each oControl As System.Windows.Forms.Control In Me.Controls
                If TypeOf oControl Is IStyle Then
                    ' The same WinStyle instance is handed to each styled child; the panel does
                    ' not style itself here.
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

#Region " Properties "
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch oError As LogSavedException
                Throw oError
            Catch oError As Exception
                LogClient.SaveErrorInRemoteLogFile(oError)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value
            Catch oError As LogSavedException
                Throw oError
            Catch oError As Exception
                ' The rejected value is logged together with the error.
                LogClient.SaveErrorInRemoteLogFile(oError, value)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region " Interface IColorChanged "
    Public Overridable Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            For Each oControl As System.Windows.Forms.Control In Me.Controls
                If TypeOf oControl Is IColorChanged Then
                    ' As in ChangeLanguage, disposed children are skipped before the color change
                    ' is forwarded.
                    If Not oControl.IsDisposed Then
                        CType(oControl, IColorChanged).ChangeColor()
                    End If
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
