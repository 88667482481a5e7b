' Provides a base window whose language, display mode, style and colour changes are pushed down to
' its child controls, and which can be shown on its own, filling an MDI parent, or hosted on a
' WinTabPage. Each form creates one WinFormCode helper as a field. That helper gives the form a
' new GUID FormId, stores the tabbed flag and the current display mode, and loops over the form's
' direct controls on each change request. Nearly every member uses the same error pattern: a
' LogSavedException is rethrown unchanged, and any other exception is written to the remote log
' and replaced by a new LogSavedException, so outer layers do not log the same error again.
Option Explicit On 

Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class WinForm : Inherits Form : Implements IMultiLanguage, IMultiModeDisplayable, IStyle, IFormIdentity, IColorChanged

    'el miembro ResourceKeyForText será utilizado para cambiar la lengua
    'en el código compartido por los formularios Gui
    Public ResourceKeyForText As String

    ''' <summary>
    ''' Field initializers run after MyBase.New and before the rest of the constructor, so the
    ''' helper has already stamped a GUID into FormId before InitializeComponent runs.
    ''' </summary>
    Private oWinFormCode As New WinFormCode(Me)

    ''' <summary>
    ''' When set, the Text setter copies each new title to this tab page, so the tab caption follows
    ''' the form title.
    ''' </summary>
    Friend oWTPCurrentTab As WinTabPage

#Region "MiembrosOFormasDeAcceso"
    ''' <summary>
    ''' Filled with a new GUID string by the WinFormCode constructor; protected so derived forms can
    ''' read it or replace it.
    ''' </summary>
    Protected m_sFormId As String
    ''' <summary>
    ''' Only Show(WinTabPage) writes this: True when the base Show and docking succeed, False when
    ''' they throw; in every other case it keeps its default False.
    ''' </summary>
    Private m_bShowResult As Boolean
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised only by the OnFormShow overloads; iIndexIcono is -1 when the caller supplies no icon
    ''' index.
    ''' </summary>
    Public Event FormShow(frm As WinForm, ByVal bHasChildren As Boolean, ByVal iIndexIcono As Integer)
#End Region

#Region "Delegados"
    Public Delegate Sub FinalizingAction()
    ''' <summary>
    ''' The property below only stores and returns this delegate for callers or derived forms.
    ''' </summary>
    Private m_dlgFinalizingAction As FinalizingAction
    Public Delegate Sub BeforeCloseAction()
    ''' <summary>
    ''' Stored and returned through BeforeCloseActionDelegate in the same way as the finalizing
    ''' action.
    ''' </summary>
    Private m_dlgBeforeCloseAction As BeforeCloseAction

    Public Overridable Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FinalizingAction)
            m_dlgFinalizingAction = Value
        End Set
    End Property

    Public Overridable Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal Value As BeforeCloseAction)
            m_dlgBeforeCloseAction = Value
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Must come after InitializeComponent, because the setter shows or hides WinPanel1; before
        ' that call the panel would be Nothing and the setter would log and throw.
        TabbedForm = False

        ' The close button gets resource keys for its normal, pressed and hover images and for its
        ' tooltip; the inner tooltip is registered under the same key so a language change can
        ' update it.
        buttonWinFormClose.ResourceKeyForImage = "ImageCloseTab"
        buttonWinFormClose.ResourceKeyForImageDown = "ImageCloseTabDown"
        buttonWinFormClose.ResourceKeyForImageOver = "ImageCloseTabOver"
        buttonWinFormClose.ResourceKeyForTooltip = "TextCloseTab"
        m_ToolTipInner.AddControl(buttonWinFormClose, "TextCloseTab")
    End Sub

    ''' <summary>
    ''' Stored in the helper; setting it also shows the right panel (True) or hides it (False).
    ''' </summary>
    Public Property TabbedForm() As Boolean
        Get
            Return oWinFormCode.TabbedForm
        End Get
        Set(ByVal Value As Boolean)
            Try
                oWinFormCode.TabbedForm = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public ReadOnly Property RightPanelWidth() As Integer
        Get
            ' Reports the panel's width even while TabbedForm is False and the panel is hidden.
            Return Me.WinPanel1.Width
        End Get
    End Property

    Public ReadOnly Property bShowResult() As Boolean
        Get
            Return Me.m_bShowResult
        End Get
    End Property

    Public ReadOnly Property ResourceKeyForCloseButtonTooltip() As String
        Get
            Return Me.buttonWinFormClose.ResourceKeyForTooltip
        End Get
    End Property

#Region "IMultiModeDisplayable"
    Public ReadOnly Property DisplayMode() As DisplayModes
        Get
            ' Last mode passed successfully to ChangeDisplayMode; until then, the enum's default
            ' zero value.
            Return oWinFormCode.DisplayMode
        End Get
    End Property

    Public Overridable Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            oWinFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The failing language is logged with the exception, so the remote log shows which
            ' language switch broke.
            Client.LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

    Public Overridable Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            oWinFormCode.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex, iMode)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

    Overloads Sub Show(ByVal bInMDIForm As Boolean)
        Try
            ' The border is removed before showing so the form never appears framed inside the MDI
            ' parent; the Fill dock then stretches it over the parent's client area.
            If bInMDIForm Then
                Me.FormBorderStyle = FormBorderStyle.None
                MyBase.Show()
                Me.Dock = DockStyle.Fill
            Else
                MyBase.Show()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Overloads Overridable Sub Show(ByVal oWTP As WinTabPage)
        Try
            Try
                ' A failure to attach to the tab page's form, such as a Nothing tab page, is only
                ' logged, so the form is still shown without that parent.
                Me.MdiParent = oWTP.FindForm()
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
            End Try
            Me.FormBorderStyle = FormBorderStyle.None
            ' Show errors are logged and swallowed here, so callers find out about a failed show
            ' through bShowResult rather than through an exception.
            Try
                MyBase.Show()
                Me.Dock = DockStyle.Fill
                Me.m_bShowResult = True
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Me.m_bShowResult = False
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub buttonWinFormClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonWinFormClose.Click
        Me.Close()
        ' Dispose runs only if the Close was not cancelled by a FormClosing handler.
        If Not Me.IsDisposed AndAlso Not Me.Visible Then
            Me.Dispose()
        End If
    End Sub

    'MÉTODOS PARA RECIBIR NOTIFICACIONES-------------------------------------
    Public Overridable Sub OnFormShow(ByVal frm As WinForm, ByVal bHasChildren As Boolean)
        Try
            ' -1 tells FormShow handlers that no icon index was supplied.
            RaiseEvent FormShow(frm, bHasChildren, -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Overridable Sub OnFormShow(ByVal frm As WinForm, ByVal bHasChildren As Boolean, ByVal iIndexIcono As Integer)
        Try
            ' Passes the caller's icon index through unchanged to FormShow handlers.
            RaiseEvent FormShow(frm, bHasChildren, iIndexIcono)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'MÉTODOS PARA MODIFICAR EL ESTILO
    'Son virtuales para que las formas hijas 
    'puedan utilizarlos.
    Public Overridable Sub ApplyStyle(ByVal oStyle As Gui.Forms.WinStyle) Implements IStyle.ApplyStyle
        Try
            ' The helper restyles only direct child controls that implement IStyle; the form's own
            ' properties are not changed here.
            oWinFormCode.ApplyStyle(oStyle)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Cambiar el título de la pestaña corresponiente
    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' The base text is set first, then mirrored to the tab page. ChangeLanguage sets
                ' the title through this setter, so a language switch also retitles the tab.
                MyBase.Text = Value
                If Not Me.oWTPCurrentTab Is Nothing Then
                    Me.oWTPCurrentTab.Text = Value
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Overridable Property FormId() As String Implements IFormIdentity.FormId
        Get
            ' Holds a GUID string from construction unless a caller assigns another id.
            Return m_sFormId
        End Get
        Set(ByVal Value As String)
            m_sFormId = Value
        End Set
    End Property

    Public Overridable ReadOnly Property FormTitle() As String Implements IFormIdentity.FormTitle
        Get
            ' Always the "TextForm" resource string in the current language, not the form's Text;
            ' derived forms can override it.
            Return ResourcesPool.GetString("TextForm")
        End Get
    End Property

    Private m_AllowChangeColor As Boolean
    ''' <summary>
    ''' The getter and setter only read and write the backing field.
    ''' </summary>
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Overridable Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            ' The form colour is converted from the user's colour string; then each direct child
            ' implementing IColorChanged recolours itself, and disposed children are skipped so no
            ' call reaches a disposed control. Nested controls are reached only if their container
            ' forwards the call.
            Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            For Each oControl As Control In Me.Controls
                If (TypeOf (oControl) Is IColorChanged) Then
                    If Not oControl.IsDisposed Then
                        DirectCast(oControl, IColorChanged).ChangeColor()
                    End If
                Else
                    'Nada
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The signature matches EventHandler, so the method can be wired to any event; the base
    ''' version does no work and exists to be overridden.
    ''' </summary>
    Public Overridable Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class

''' <summary>
''' Holds the state and loops shared by WinForm; each form owns exactly one instance, created from
''' its field initializer.
''' </summary>
Friend Class WinFormCode

    Private m_form As WinForm
    Private m_bTabbedForm As Boolean
    Private m_iDisplayMode As DisplayModes

    Friend Sub New(ByVal frm As WinForm)
        Try
            m_form = frm
            ' Each new form gets a distinct id. The call goes through the overridable FormId
            ' property, so a derived override runs here during construction.
            frm.FormId = System.Guid.NewGuid.ToString
            m_bTabbedForm = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Layout is suspended so that retitling and relabelling every control causes one
            ' layout pass at ResumeLayout(True), not one per change.
            m_form.SuspendLayout()
            ' When no title key is set (Nothing), the current title is kept; the title is read
            ' through the shared ResourcesPool.GetString, not through oMultiLanguage.
            If Not m_form.ResourceKeyForText Is Nothing Then
                m_form.Text = ResourcesPool.GetString(Me.m_form.ResourceKeyForText)
            End If
            For Each oControl As Control In m_form.Controls
                If TypeOf (oControl) Is IMultiLanguage Then
                    If Not oControl.IsDisposed Then
                        DirectCast(oControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                    End If
                Else
                    'Nada
                End If
            Next
            ' Menus are not in Controls, so they are handled separately, and only when they are of
            ' the Win menu types.
            If TypeOf m_form.Menu Is WinMainMenu Then
                DirectCast(m_form.Menu, WinMainMenu).ChangeLanguage(oMultiLanguage)
            End If
            If TypeOf m_form.ContextMenu Is WinContextMenu Then
                DirectCast(m_form.ContextMenu, WinContextMenu).ChangeLanguage(oMultiLanguage)
            End If
            m_form.ResumeLayout(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Try
            For Each oControl As Control In m_form.Controls
                If TypeOf (oControl) Is IMultiModeDisplayable Then
                    DirectCast(oControl, IMultiModeDisplayable).ChangeDisplayMode(iMode)
                Else
                    'Nada
                End If
            Next
            ' Recorded only after every child has switched. If one child throws, DisplayMode keeps
            ' the old value even though earlier children already changed.
            m_iDisplayMode = iMode
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex, iMode)
            Throw New LogSavedException
        End Try
    End Sub

    Public Property TabbedForm() As Boolean
        Get
            Return m_bTabbedForm
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The flag is stored before the panel is shown or hidden, so if Show or Hide
                ' throws, the property already reports the new value.
                m_bTabbedForm = Value
                If Value = True Then
                    m_form.WinPanel1.Show()
                Else
                    m_form.WinPanel1.Hide()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public ReadOnly Property DisplayMode() As DisplayModes
        Get
            Return m_iDisplayMode
        End Get
    End Property

    Public Sub ApplyStyle(ByVal oStyle As Gui.Forms.WinStyle)
        Try
            ' Only direct children are visited; nested controls are restyled only if their
            ' container implements IStyle and forwards the call.
            For Each oControl As Control In m_form.Controls
                If TypeOf (oControl) Is IStyle Then
                    DirectCast(oControl, IStyle).ApplyStyle(oStyle)
                Else
                    'Nada
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
