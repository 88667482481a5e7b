' Turns a picture box into a clickable image button that fills the WinForms IButtonControl
' contract. ChangeLanguage looks up the idle, hover and pressed images and the caption in the
' resource pool, using the keys set through the properties. OnMouseDown shows the pressed image
' and OnMouseUp puts the idle image back. The Base* helpers let derived classes call
' WinPictureBox's mouse handlers directly. Every method logs an unexpected exception to the remote
' log once and rethrows it as LogSavedException.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

' -------------------------------------------------------------------------
' WinImageButton
' Botón en forma de imagen
' -------------------------------------------------------------------------
Public Class WinImageButton
    Inherits WinPictureBox
    Implements IButtonControl

#Region " Members "

    Private m_sResourceKeyForText As String
    Private m_sResourceKeyForImage As String
    Private m_sResourceKeyForImageOver As String
    Private m_sResourceKeyForImageDown As String
    Private m_sResourceKeyForToolTip As String
    ''' <summary>
    ''' Images for the idle, hover and pressed states, filled by ChangeLanguage from the resource
    ''' keys; they are protected so derived buttons can read or replace them.
    ''' </summary>
    Protected m_imgButton As System.Drawing.Image
    Protected m_imgButtonOver As System.Drawing.Image
    Protected m_imgButtonDown As System.Drawing.Image

    ''' <summary>
    ''' Starts as DialogResult.None, the enum's zero value, until a defined value is assigned.
    ''' </summary>
    Private m_oDialogResult As DialogResult
    Private m_bIsDefault As Boolean

    Private Const m_sErrorMissingKey As String = "Falta ResourceKeyFor"

#End Region

#Region " Constructor "

    ' -------------------------------------------------------------------------
    ' New
    ' -------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        Try
            ' A hand cursor and no border make the picture read as a clickable button rather than
            ' a plain image.
            Font = New System.Drawing.Font("Tahoma", 10)
            Me.BorderStyle = BorderStyle.None
            Me.Cursor = Cursors.Hand
            m_bIsDefault = False
        Catch ex As LogSavedException
            ' A LogSavedException means the failure is already in the remote log, so it passes up
            ' untouched. Any other exception is logged here once and replaced by
            ' LogSavedException, so outer handlers with the same pattern do not log it again. The
            ' same two catch clauses wrap every method below.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Propiedades "

    ' -------------------------------------------------------------------------
    ' ResourceKeyForText
    ' -------------------------------------------------------------------------
    Public Property ResourceKeyForText() As String
        Get
            Return m_sResourceKeyForText
        End Get
        Set(ByVal sKey As String)
            m_sResourceKeyForText = sKey
        End Set
    End Property

    ' -------------------------------------------------------------------------
    ' ResourceKeyForImage
    ' -------------------------------------------------------------------------
    Public Property ResourceKeyForImage() As String
        Get
            Return m_sResourceKeyForImage
        End Get
        Set(ByVal sKey As String)
            ' Only the key is stored here, and the same holds for the other key properties. The
            ' bitmap is looked up on the next ChangeLanguage call, so setting a key alone does not
            ' change what is shown.
            m_sResourceKeyForImage = sKey
        End Set
    End Property

    ' -------------------------------------------------------------------------
    ' ResourceKeyForImageDown
    ' -------------------------------------------------------------------------
    Public Property ResourceKeyForImageDown() As String
        Get
            Return m_sResourceKeyForImageDown
        End Get
        Set(ByVal sKey As String)
            m_sResourceKeyForImageDown = sKey
        End Set
    End Property

    ' -------------------------------------------------------------------------
    ' ResourceKeyForImageOver
    ' -------------------------------------------------------------------------
    Public Property ResourceKeyForImageOver() As String
        Get
            Return m_sResourceKeyForImageOver
        End Get
        Set(ByVal sKey As String)
            m_sResourceKeyForImageOver = sKey
        End Set
    End Property

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Reloads each state image and the text through ResourcesPool's shared lookups; the
    ''' oMultiLanguage argument is not read. A key that is Nothing or empty is skipped, so the image
    ''' or text from an earlier call stays in place.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            If m_sResourceKeyForImage IsNot Nothing AndAlso m_sResourceKeyForImage <> "" Then
                m_imgButton = ResourcesPool.GetBitmap(m_sResourceKeyForImage)
                ' Only the idle image is displayed at once; the pressed image waits in its field
                ' until OnMouseDown.
                Image = m_imgButton
            End If
            If m_sResourceKeyForImageDown IsNot Nothing AndAlso m_sResourceKeyForImageDown <> "" Then
                m_imgButtonDown = ResourcesPool.GetBitmap(m_sResourceKeyForImageDown)
            End If
            If m_sResourceKeyForImageOver IsNot Nothing AndAlso m_sResourceKeyForImageOver <> "" Then
                m_imgButtonOver = ResourcesPool.GetBitmap(m_sResourceKeyForImageOver)
            End If
            If m_sResourceKeyForText IsNot Nothing AndAlso m_sResourceKeyForText <> "" Then
                Text = ResourcesPool.GetString(m_sResourceKeyForText)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The failure is logged together with the current language, which shows which resource
            ' set the lookup was made against.
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Interface IButtonControl "

    '----------------------------------------------------------------------------
    ' DialogResult
    ' Get/Set
    ' NOTA: No está bien implementado el se.
    '----------------------------------------------------------------------------
    Public Property DialogResult() As DialogResult Implements System.Windows.Forms.IButtonControl.DialogResult
        Get
            Return m_oDialogResult
        End Get
        Set(ByVal Value As System.Windows.Forms.DialogResult)
            ' Values outside the enum, such as CType(99, DialogResult), are ignored silently and
            ' the previous result stays.
            If System.Enum.IsDefined(GetType(DialogResult), Value) Then
                m_oDialogResult = Value
            End If
        End Set
    End Property

    '----------------------------------------------------------------------------
    ' NotifyDefaul
    '----------------------------------------------------------------------------
    Public Sub NotifyDefault(ByVal value As Boolean) Implements System.Windows.Forms.IButtonControl.NotifyDefault
        ' Stores the flag a form passes when it makes this control its accept button or stops
        ' doing so; IsDefault reads it back, and nothing here redraws on the change.
        If Not m_bIsDefault = value Then
            m_bIsDefault = value
        End If
    End Sub

    '----------------------------------------------------------------------------
    ' PerformClick
    '----------------------------------------------------------------------------
    Public Sub PerformClick() Implements System.Windows.Forms.IButtonControl.PerformClick
        ' Raises Click directly, with no MouseDown or MouseUp, so the pressed image is never shown
        ' for a programmatic click.
        OnClick(System.EventArgs.Empty)
    End Sub

    '----------------------------------------------------------------------------
    ' IsDefault
    ' ReadOnly
    '----------------------------------------------------------------------------
    Public ReadOnly Property IsDefault() As Boolean
        Get
            Return m_bIsDefault
        End Get
    End Property

#End Region

#Region " Interface WinPictureBox "

    '--------------------------------------------------------------------------
    ' OnMouseEnter
    ' Implementación del método OnMouseEnter
    '--------------------------------------------------------------------------
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        Try
            ' Forwards to WinPictureBox inside the logging pattern; this override does not change
            ' Image.
            MyBase.OnMouseEnter(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '--------------------------------------------------------------------------
    ' OnMouseLeave
    ' Interface WinPictureBox
    ' Implementación del método OnMouseLeave
    '--------------------------------------------------------------------------
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        Try
            MyBase.OnMouseLeave(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '--------------------------------------------------------------------------
    ' OnMouseDown
    ' Implementación del método OnMouseDown
    '--------------------------------------------------------------------------
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Swaps in the pressed image before the base raises MouseDown, so MouseDown handlers
            ' already see it. If no pressed image was loaded, the current image stays.
            If Not (m_imgButtonDown Is Nothing) Then
                Image = m_imgButtonDown
            End If
            MyBase.OnMouseDown(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '--------------------------------------------------------------------------
    ' OnMouseUp
    ' Implementación del método OnMouseUp
    '--------------------------------------------------------------------------
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Restores the idle image on any button release, whether or not the pointer is still
            ' over the control.
            If Not (m_imgButton Is Nothing) Then
                Image = m_imgButton
            End If
            MyBase.OnMouseUp(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' BaseMouseDown
    ' Llama al OnMouseDown de la clase PictureBox original
    ' -------------------------------------------------------------------------
    Protected Sub BaseMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Calls WinPictureBox's handler non-virtually, so a derived class can raise MouseDown
            ' without this class's pressed-image swap and without its own override running again.
            MyBase.OnMouseDown(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' BaseMouseUp
    ' Llama al OnMouseUp de la clase PictureBox original
    ' -------------------------------------------------------------------------
    Protected Sub BaseMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' The release counterpart of BaseMouseDown, which skips the idle-image restore done in
            ' OnMouseUp.
            MyBase.OnMouseUp(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' BaseMouseEnter
    ' Llama al OnMouseEnter de la clase PictureBox original
    ' -------------------------------------------------------------------------
    Protected Sub BaseMouseEnter(ByVal e As EventArgs)
        Try
            ' Has the same effect as OnMouseEnter above, but an override in a derived class cannot
            ' redirect it.
            MyBase.OnMouseEnter(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' BaseMouseLeave
    ' Llama al OnMouseLeave de la clase PictureBox original
    ' -------------------------------------------------------------------------
    Protected Sub BaseMouseLeave(ByVal e As EventArgs)
        Try
            MyBase.OnMouseLeave(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' -------------------------------------------------------------------------
    ' BaseMouseMove
    ' Llama al OnMouseMove de la clase PictureBox original
    ' -------------------------------------------------------------------------
    Protected Sub BaseMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' This class has no OnMouseMove override, so this reaches the WinPictureBox handler
            ' and again bypasses any override in a derived class.
            MyBase.OnMouseMove(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
