' A form that holds up to four identifiers and hands its load, grid, keyboard, language and
' context-menu work to a companion FormConceptosResumenesCode object. Every constructor calls
' Init, which stores the identifiers, builds the controls, creates the companion with the form
' itself, and then assigns resource keys. An identifier the chosen constructor does not receive is
' stored as -1. Every handler uses the same two catches: a LogSavedException is shown with its own
' message and no log call, and any other exception is written to the remote log and shown as the
' default error.
Partial Public Class FormConceptosResumenes
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    ''' <summary>
    ''' Declared WithEvents so that assigning it in Init also attaches m_oFormCode_FormShow. It is
    ''' Nothing until Init reaches the line that creates it, so anything that calls into it must run
    ''' after construction succeeds.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormConceptosResumenesCode
    ''' <summary>
    ''' The four identifier fields are set only by Init or the Friend properties below; -1 means the
    ''' constructor did not provide that value.
    ''' </summary>
    Private m_iIdcolegiado As Integer
    Private m_iIdEntidadcolegiado As Integer
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' The setters only store the value and refresh nothing on screen, so a change made after the
    ''' form has loaded is seen only by code that reads these properties later.
    ''' </summary>
    Friend Property IdColegiado() As Integer
        Get
            Return Me.m_iIdcolegiado
        End Get
        Set(ByVal Value As Integer)
            Me.m_iIdcolegiado = Value
        End Set
    End Property

    Friend Property IdEntidadColegiado() As Integer
        Get
            Return Me.m_iIdEntidadcolegiado
        End Get
        Set(ByVal Value As Integer)
            Me.m_iIdEntidadcolegiado = Value
        End Set
    End Property

    Friend Property IdExpediente() As Integer
        Get
            Return Me.m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            Me.m_iIdExpediente = Value
        End Set
    End Property

    Friend Property IdDocumento() As Integer
        Get
            Return Me.m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            Me.m_iIdDocumento = Value
        End Set
    End Property

#Region " WinXPcontextMenu "

    ''' <summary>
    ''' Returns the companion's panel, so the form must have finished Init before the context-menu
    ''' host asks for it.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_oFormCode.WinContextMenu
        End Get
    End Property

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Unlike the other handlers, this one passes the requested mode, converted to text, to the
    ''' remote log as extra context.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iMode))
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: InitializeComponent must run before SetResourceKeys because that method
    ''' sets properties on the labels and group box it creates. The identifiers are already stored
    ''' when the companion is built with Me. If any step throws, the later steps are skipped and the
    ''' form is left without a companion.
    ''' </summary>
    Private Sub Init(ByVal iIdColegiado As Integer, ByVal iIdEntidadColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            Me.m_iIdcolegiado = iIdColegiado
            Me.m_iIdEntidadcolegiado = iIdEntidadColegiado
            Me.m_iIdDocumento = iIdDocumento
            Me.m_iIdExpediente = iIdExpediente
            Me.InitializeComponent()
            Me.m_oFormCode = New FormConceptosResumenesCode(Me)
            SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only the colegiado identifier is given; entity, file and document are passed to Init as -1.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.New()
        Try
            Me.Init(iIdColegiado, -1, -1, -1)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Entity, file and document are given; the colegiado identifier is passed as -1.
    ''' </summary>
    Public Sub New(ByVal iIdEntidadColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        Try
            Me.Init(-1, iIdEntidadColegiado, iIdExpediente, iIdDocumento)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The first argument's String type is what separates this overload from the Integer one above.
    ''' CInt turns "12" into 12, but a non-numeric string throws before Init is called, so the
    ''' generic catch logs it and InitializeComponent never runs.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        Try
            Me.Init(CInt(iIdColegiado), -1, iIdExpediente, iIdDocumento)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All four identifiers are passed to Init as -1.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Cuando se crea este constructor siempre se trata de un nuevo expediente.
        Try
            Me.Init(-1, -1, -1, -1)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "IResourceKeys"

    ''' <summary>
    ''' 	Fija los ResourceKey con los que cargará los distintos elementos del formulario.
    ''' </summary>
    Friend Sub SetResourceKeys()
        ' Key for the window title; the lines below give one key to each captioned control.
        Me.ResourceKeyForText = "TextNuevoResumen"


        ' The entity label takes the colegiado-number key, so a change to that label's caption
        ' belongs here rather than in the designer.
        labelEntidad.ResourceKeyForText = "TextNumColegiado"
        groupboxConceptosEconomicos.ResourceKeyForText = "TextConceptosEconomicosPendientes"
        labelTotal.ResourceKeyForText = "TextTotal"
        labelTotalImporte.ResourceKeyForText = "TextImporteTotal"
        labelTotalIva.ResourceKeyForText = "TextIvaTotal"
        labelNombre.ResourceKeyForText = "TextNombre"
        LabelFecha.ResourceKeyForText = "TextFecha"
    End Sub

    ''' <summary>
    ''' The interface member only forwards to the Friend method, so the resource framework and code
    ''' inside the assembly run the same assignments.
    ''' </summary>
    Private Sub IResourceKeys_SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.SetResourceKeys()
    End Sub

#End Region

#Region "Multilenguaje"

    ''' <summary>
    ''' The base class updates its own resources first, and only then is the companion asked to
    ''' change the language of whatever it manages.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos del Code"

    ''' <summary>
    ''' Raised by the companion when it wants another form shown. The form and the flag saying
    ''' whether it has children are passed unchanged to OnFormShow.
    ''' </summary>
    Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Controles"

    ''' <summary>
    ''' The companion's Form_Load does all of the loading. Any failure is reported here and does not
    ''' stop the form from opening.
    ''' </summary>
    Private Sub FormConceptosResumenes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFormCode.Form_Load()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Friend rather than Private, so other code in the assembly can trigger the same refresh. The
    ''' companion receives no arguments and must read the current cell from the grid itself.
    ''' </summary>
    Friend Sub GridConceptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridConceptos.CurrentCellChanged
        Try
            Me.m_oFormCode.GridConceptos_CurrentCellChanged()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' sender and the key arguments are passed through so the companion can inspect the key and set
    ''' Handled or SuppressKeyPress on the same event object.
    ''' </summary>
    Private Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEntidad.KeyDown
        Try
            Me.m_oFormCode.textboxEntidad_KeyDown(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

End Class
