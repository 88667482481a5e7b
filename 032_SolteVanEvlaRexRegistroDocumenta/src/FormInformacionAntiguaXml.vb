' Displays an HTML document in an editor control on a form whose single button prints it, with the
' editor disabled unless the caller asks otherwise. The HTML arrives either ready-made or produced
' by an XSL transformation over XML, where each of the XML and the XSL may be a string or a file.
' The form hands its work to a FormInformacionAntiguaXmlCode object that keeps a reference back to
' the form and the HTML; the HTML reaches the control only when Show is called. The helper logs
' unexpected exceptions remotely and rethrows LogSavedException, and the form's handlers turn
' these into an error message box.
Imports Gui.Forms

Public Class FormInformacionAntiguaXml
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys

    Private m_frmCode As FormInformacionAntiguaXmlCode
    ''' <summary>
    ''' Applied to the editor's Enabled property in Show; it stays False unless the two-argument
    ''' constructor passes True.
    ''' </summary>
    Private m_bEditorEnabled As Boolean

    '--------------------------------------------------------------------------------
    Public Sub New(sHtmlAmostrar As String)
        Try

            InitializeComponent()

            m_frmCode = New FormInformacionAntiguaXmlCode(Me, sHtmlAmostrar)
            m_bEditorEnabled = False

            SetResourceKeys()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub New(sHtmlAmostrar As String, bEditorEditable As Boolean)
        Try

            InitializeComponent()

            m_frmCode = New FormInformacionAntiguaXmlCode(Me, sHtmlAmostrar)
            m_bEditorEnabled = bEditorEditable

            SetResourceKeys()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub New(sXml As String, bXmlEsFichero As Boolean, sXsl As String, bXslEsFichero As Boolean)
        Try
            InitializeComponent()

            ' The helper is created before the transformation, so if XSLTransformation throws,
            ' m_frmCode still exists with empty HTML and a later Show displays a blank document;
            ' SetResourceKeys is skipped in that case. m_bEditorEnabled is never set in this
            ' constructor, so the editor stays disabled.
            m_frmCode = New FormInformacionAntiguaXmlCode(Me, String.Empty)
            Dim sHtml As String = Generic.ServiceComponents.XmlUtils.XSLTransformation(sXml, bXmlEsFichero, sXsl, bXslEsFichero)
            m_frmCode = New FormInformacionAntiguaXmlCode(Me, sHtml)

            SetResourceKeys()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_frmCode.SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overloads hides the base Show by signature, so only calls made through a
    ''' FormInformacionAntiguaXml reference load the HTML and apply the enabled state; a call
    ''' through a base-typed reference shows an empty editor.
    ''' </summary>
    Overloads Sub Show()
        Try
            MyBase.Show()
            m_frmCode.MostrarHTMLenControl()
            UcHtmlEditorInfoHtmlAntigua.Enabled = Me.m_bEditorEnabled
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite the accept-style name, the button prints the editor's document, and its caption key
    ''' is TextImprimir.
    ''' </summary>
    Private Sub buttonAceptar_Click(sender As Object, e As System.EventArgs) Handles buttonAceptar.Click
        Try
            UcHtmlEditorInfoHtmlAntigua.PrintDocument()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
End Class

''' <summary>
''' Every method rethrows LogSavedException unchanged, so it is logged only once; any other
''' exception is logged remotely and replaced by a new LogSavedException.
''' </summary>
Public Class FormInformacionAntiguaXmlCode
    Private Const KEY_TEXT_INFO_ANTIGUA As String = "TextInformacionAntigua"

    Private m_frm As FormInformacionAntiguaXml
    Private m_sHtmlAmostrar As String

    Friend Sub New(ByRef frm As FormInformacionAntiguaXml, ByVal sHtmlAmostrar As String)
        Try
            m_frm = frm
            m_sHtmlAmostrar = sHtmlAmostrar
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub SetResourceKeys()
        Try
            ' The form title and the button caption are set by resource key rather than by literal
            ' text.
            m_frm.ResourceKeyForText = KEY_TEXT_INFO_ANTIGUA
            m_frm.buttonAceptar.ResourceKeyForText = "TextImprimir"
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub MostrarHTMLenControl()
        Try
            ' Layout is suspended while the toolbar is hidden and the HTML is assigned, so the
            ' control lays itself out once on ResumeLayout; Refresh then repaints the whole form.
            ' Calling this again reassigns the same HTML.
            m_frm.UcHtmlEditorInfoHtmlAntigua.SuspendLayout()
            m_frm.UcHtmlEditorInfoHtmlAntigua.ShowToolbar = False
            m_frm.UcHtmlEditorInfoHtmlAntigua.DocumentHTML = m_sHtmlAmostrar
            m_frm.UcHtmlEditorInfoHtmlAntigua.ResumeLayout()
            m_frm.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
End Class
