' Shows an incident text in an HTML editor inside a dialog, and hands all of the dialog's logic to
' a companion FormEditorIncidenciasCode object held in m_frmCode. Each constructor builds the
' designer controls, creates a fresh HTML editor, stores the text, creates m_frmCode with the text
' and optional editable and formatting flags, and only then loads resource keys, because
' SetResourceKeys calls into m_frmCode. Load, Aceptar, Cancelar, Escape, language changes and the
' FormShow event all pass through to m_frmCode. Helper methods log an unexpected exception once
' and rethrow it as LogSavedException; the event entry points catch it and show an error box
' instead.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms


Public Class FormEditorIncidencias
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys


#Region " Variables y propiedades privadas "
    ''' <summary>
    ''' The companion object that owns the dialog's behaviour; it is declared WithEvents so its
    ''' FormShow event reaches m_frmFormCode_FormShow.
    ''' </summary>
    Friend WithEvents m_frmCode As FormEditorIncidenciasCode

    ''' <summary>
    ''' Holds the incident text passed to a constructor or set later through TextoIncidencia.
    ''' </summary>
    Private m_sTextoIncidencia As String
    Public Property TextoIncidencia() As String
        Get
            Return m_sTextoIncidencia
        End Get
        Set(ByVal Value As String)
            ' The setter only stores the value; it does not write to the HTML editor.
            m_sTextoIncidencia = Value
        End Set
    End Property


#End Region

#Region " Constructores "

    ''' <summary>
    ''' With this overload m_frmCode is built from the form and the text only, with no flags. If any
    ''' step fails, the error is shown and the constructor still returns a form to the caller.
    ''' </summary>
    Public Sub New(ByVal sTextoIncidencia As String)

        MyBase.New()

        Try
            ' Llamada necesaria para diseñador.
            InitializeComponent()
            ' Runs before m_frmCode exists, so the companion object is created against a form
            ' whose HTML editor is already in place.
            CrearControlHtml()

            m_sTextoIncidencia = sTextoIncidencia

            'Creamos el elemento de código asociado
            m_frmCode = New FormEditorIncidenciasCode(Me, sTextoIncidencia)

            ' Must follow the creation of m_frmCode, because it calls m_frmCode.SetResourceKeys.
            SetResourceKeys()

            'Le asignamos la propiedad CancelButton para que al pulsar la tecla
            'Escape se cierre el formulario.
            Me.CancelButton = Me.btnCancelar

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Passes both flags to m_frmCode unchanged.
    ''' </summary>
    Public Sub New(ByVal sTextoIncidencia As String, ByVal bEditable As Boolean, ByVal bFormateable As Boolean)

        MyBase.New()

        Try
            ' Llamada necesaria para diseñador.
            InitializeComponent()
            CrearControlHtml()

            m_sTextoIncidencia = sTextoIncidencia

            'Creamos el elemento de código asociado
            m_frmCode = New FormEditorIncidenciasCode(Me, sTextoIncidencia, bEditable, bFormateable)

            SetResourceKeys()

            'Le asignamos la propiedad CancelButton para que al pulsar la tecla
            'Escape se cierre el formulario.
            Me.CancelButton = Me.btnCancelar

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub
    ''' <summary>
    ''' Same as the three-argument overload, with the formatting flag fixed to True.
    ''' </summary>
    Public Sub New(ByVal sTextoIncidencia As String, ByVal bEditable As Boolean)

        MyBase.New()

        Try
            ' Llamada necesaria para diseñador.
            InitializeComponent()
            CrearControlHtml()

            m_sTextoIncidencia = sTextoIncidencia

            'Creamos el elemento de código asociado
            m_frmCode = New FormEditorIncidenciasCode(Me, sTextoIncidencia, bEditable, True)


            SetResourceKeys()

            'Le asignamos la propiedad CancelButton para que al pulsar la tecla
            'Escape se cierre el formulario.
            Me.CancelButton = Me.btnCancelar

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

#End Region


#Region " Métodos públicos "

    ''' <summary>
    ''' Delegates to m_frmCode and rethrows failures as LogSavedException, so the constructor that
    ''' calls it shows the error.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Try

            'Llamada al método de inicialización de recursos.
            m_frmCode.SetResourceKeys()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the base form's texts first, then lets m_frmCode refresh its own.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try

            'Llamada al método padre
            MyBase.ChangeLanguage(oMultiLanguage)

            'Llamada al método heredado.
            m_frmCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " Eventos del código generado por el diseñador "

    ''' <summary>
    ''' The form's Load work is done entirely by m_frmCode.
    ''' </summary>
    Private Sub FormEditorIncidencias_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'Llamada al evento de código
            m_frmCode.FormEditorIncidencias_Load()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region " Eventos del controlador de código "

    ''' <summary>
    ''' Relays the companion object's request to show another form, passing bTieneHijos through
    ''' unchanged.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
#Region "Control de incidencias"

    ''' <summary>
    ''' Replaces the HTML editor with a new instance, adds it to the form, shows it, and loads any
    ''' HTML held in Me.Tag.
    ''' </summary>
    Private Sub CrearControlHtml()

        Try

            ' Disposing and clearing the old editor before creating the new one keeps the form
            ' from ever holding two editors.
            If (Not UCHtmlEditTextoIncidencia Is Nothing) Then
                UCHtmlEditTextoIncidencia.Dispose()
                UCHtmlEditTextoIncidencia = Nothing
            End If
            InicializarHtmlEdit()
            AniadirFormHtmlEdit()
            UCHtmlEditTextoIncidencia.Visible = True
            ' Example: a Tag of "&lt;b&gt;Hola&lt;/b&gt;" becomes "<b>Hola</b>" before it is given
            ' to the editor.
            If Not Me.Tag Is Nothing And Not UCHtmlEditTextoIncidencia Is Nothing Then
                ' Only &lt; and &gt; are decoded; any other HTML entity reaches the editor
                ' unchanged.
                UCHtmlEditTextoIncidencia.DocumentHTML = Me.Tag.ToString.Replace("&lt;", "<").Replace("&gt;", ">")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Creates the editor and sets its layout. Anchored top and left only, it keeps its 755×366
    ''' size at (5,5) when the form is resized.
    ''' </summary>
    Friend Sub InicializarHtmlEdit()

        Try
            Me.UCHtmlEditTextoIncidencia = New Generic.UtilityForms.UCHtmlEditor
            Me.UCHtmlEditTextoIncidencia.Anchor = ( _
             CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles))
            Me.UCHtmlEditTextoIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
            Me.UCHtmlEditTextoIncidencia.Location = New System.Drawing.Point(5, 5)
            Me.UCHtmlEditTextoIncidencia.Name = "UCHtmlEditTextoIncidencia"
            Me.UCHtmlEditTextoIncidencia.Size = New System.Drawing.Size(755, 366)
            Me.UCHtmlEditTextoIncidencia.TabIndex = 2
            Me.UCHtmlEditTextoIncidencia.Visible = True
            ' The formatting toolbar is shown everywhere except in the TORNERA mode.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.UCHtmlEditTextoIncidencia.ShowToolbar = True
            Else
                Me.UCHtmlEditTextoIncidencia.ShowToolbar = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Must run after InicializarHtmlEdit, because it adds whatever instance
    ''' UCHtmlEditTextoIncidencia holds at that moment.
    ''' </summary>
    Friend Sub AniadirFormHtmlEdit()

        Try
            Me.Controls.Add(Me.UCHtmlEditTextoIncidencia)
            ' Index 0 puts the editor at the front of the z-order, so it draws over any sibling
            ' control it overlaps.
            Me.Controls.SetChildIndex(Me.UCHtmlEditTextoIncidencia, 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#End Region

#Region "Botónes de la aplicación"


    ''' <summary>
    ''' The cancel logic lives in m_frmCode. The same call is also reached through Escape, via
    ''' CancelButton and the two KeyDown handlers below.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try

            m_frmCode.btnCancelar_Click()

        Catch ex As LogSavedException
            ' As with Aceptar, errors from Cancelar are shown here.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The accept logic lives in m_frmCode. Errors are logged if needed and shown here rather than
    ''' passed on.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            m_frmCode.btnAceptar_Click()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos teclas"

    ''' <summary>
    ''' Pressing Escape while the HTML editor has keyboard input runs the same cancel logic as the
    ''' Cancelar button. Other keys are ignored here.
    ''' </summary>
    Friend Sub keyEditor_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UCHtmlEditTextoIncidencia.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                Call m_frmCode.btnCancelar_Click()
            End If
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same Escape handling for RichTextIncidencias, so both text controls close the dialog in the
    ''' same way.
    ''' </summary>
    Friend Sub key_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RichTextIncidencias.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                Call m_frmCode.btnCancelar_Click()
            End If
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
