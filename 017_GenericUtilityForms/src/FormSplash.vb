''' <summary>
''' Splash and wait screen: a background picture with a status line whose trailing dots move
''' while the form is shown. FormSplashCode holds the logic; this form only passes calls on.
''' </summary>
Public Class FormSplash
    Inherits Gui.Forms.WinForm

    Friend WithEvents imgBackground As Gui.Forms.WinPictureBox
    Public WithEvents labelCurrentStatus As Gui.Forms.WinLabel
    Private m_oFrmCode As FormSplashCode

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Created after InitializeComponent so the controls already exist when FormSplashCode
        ' receives this form; every forwarding property below reads this field, so none of them
        ' can run before the constructor does.
        m_oFrmCode = New FormSplashCode(Me)
    End Sub

    Public Sub New(ByVal imgBack As Image)
        Me.New()
        ' Me.New() has already created m_oFrmCode, which this setter forwards to; without that
        ' call first, this line would hit a null field.
        Me.BackgroundImage = imgBack
    End Sub

    Private Sub InitializeComponent()
        Me.imgBackground = New Gui.Forms.WinPictureBox
        Me.labelCurrentStatus = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        Me.labelCurrentStatus.AllowChangeColor = True
        Me.labelCurrentStatus.BackColor = Color.White
        Me.labelCurrentStatus.Font = New Font("Tahoma", 8.25!)
        Me.labelCurrentStatus.Location = New Point(6, 130)
        Me.labelCurrentStatus.Name = "labelCurrentStatus"
        Me.labelCurrentStatus.Size = New Size(351, 16)
        Me.labelCurrentStatus.Text = " Cargando.."
        Me.imgBackground.Dock = DockStyle.Fill
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.TabStop = False
        Me.ClientSize = New Size(366, 218)
        Me.Controls.Add(Me.labelCurrentStatus)
        Me.Controls.Add(Me.imgBackground)
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "FormSplash"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Background picture; the form takes its size.</summary>
    Public Shadows Property BackgroundImage() As Image
        Get
            Return m_oFrmCode.BackgroundImage
        End Get
        Set(ByVal Value As Image)
            m_oFrmCode.BackgroundImage = Value
        End Set
    End Property

    ''' <summary>Status line; dots are appended and moved while the form is shown.</summary>
    Public Property StatusText() As String
        Get
            Return m_oFrmCode.StatusText
        End Get
        Set(ByVal Value As String)
            m_oFrmCode.StatusText = Value
        End Set
    End Property

    Public Property LabelLocation() As Point
        Get
            Return labelCurrentStatus.Location
        End Get
        Set(ByVal Value As Point)
            labelCurrentStatus.Location = Value
        End Set
    End Property

    Public Property LabelBackColor() As Color
        Get
            Return labelCurrentStatus.BackColor
        End Get
        Set(ByVal Value As Color)
            labelCurrentStatus.BackColor = Value
        End Set
    End Property

    ''' <summary>Shows the form and starts moving the dots.</summary>
    Public Shadows Sub Show()
        MyBase.Show()
        ' The docked picture box fills the whole client area, so the status label is raised above
        ' it after showing.
        labelCurrentStatus.BringToFront()
        m_oFrmCode.Show()
    End Sub

    Public Shadows Sub Hide()
        ' Hide mirrors Show in reverse: the code object stops its work first, then the form is
        ' hidden.
        m_oFrmCode.Hide()
        MyBase.Hide()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' m_oFrmCode is only released on an explicit dispose, and only if construction got as far
        ' as creating it.
        If disposing AndAlso m_oFrmCode IsNot Nothing Then m_oFrmCode.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
