' Shows an alert's recipient, channel, series and message body read-only in a Windows Forms
' dialog, and hands the confirm, cancel, accept, print and attachment clicks to a
' FormConfirmacionAvisadoCode object built with the alert id. The message body goes to an HTML
' editor control built at runtime, or to a rich text box when the text begins with an RTF header.
' After the first activation, each activation rebuilds the HTML editor. Deactivate therefore saves
' the editor's current HTML and height into m_sMensaje and m_iHeight, and Activated rebuilds the
' editor from those values. Errors in each handler are logged and shown in the standard error
' dialog, except in Closing, which rethrows.
Imports Generic.UtilityForms
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Generic.ServiceComponents

Imports Gui
Imports Gui.Forms
Imports System.Drawing

Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports Generic.Log.Client
Public Class FormConfirmacionAvisado
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys
    Implements IContextMenuProvider

    ''' <summary>
    ''' Set when the message starts with the RTF header; it picks the viewer, disables the print
    ''' item if set before InitWXPContextMenu, and stops Deactivate from saving HTML; nothing in the
    ''' class resets it to False.
    ''' </summary>
    Private bRtf As Boolean
    ''' <summary>
    ''' Channel number from the first constructor; the second constructor leaves it at zero.
    ''' </summary>
    Friend m_iTipoCanal As Integer
    ''' <summary>
    ''' Message text that Activated reloads into a rebuilt viewer and that Deactivate overwrites
    ''' with the editor's current HTML; only the first constructor assigns it.
    ''' </summary>
    Friend m_sMensaje As String
    ''' <summary>
    ''' Attachment string from the first constructor; any non-empty value makes the attachment icon
    ''' and label visible.
    ''' </summary>
    Friend m_sAdjuntos As String
    ''' <summary>
    ''' True only once the constructor has reached its end without an exception, and False again on
    ''' Closing; Activated rebuilds the viewer only while it is True.
    ''' </summary>
    Private m_bFormLoaded As Boolean
    ''' <summary>
    ''' True until the first Activated event; it stops that first activation from rebuilding the
    ''' viewer the constructor just built, and it limits the bottom anchor to the editor built
    ''' during construction.
    ''' </summary>
    Private m_bFormLoadPrimeraVez As Boolean = True
    ''' <summary>
    ''' Editor height saved by Deactivate; zero means the 432-pixel default is used.
    ''' </summary>
    Private m_iHeight As Integer


#Region " Constructores "

    'Constructor de la aplicación. Este constructor creará la clase cliente.
    Public Sub New(ByVal iIdAviso As Integer, ByVal sDestinatario As String, ByVal sTipoSerie As String, ByVal sTipoCanal As String, ByVal iCanal As Integer, ByRef sMensaje As String, ByVal bEnabledAceptar As Boolean, ByVal bEnabledConfirmar As Boolean, Optional ByVal sAdjuntos As String = "")
        MyBase.New()

        ' Any exception leaves the form built but only partly filled, because the handlers below
        ' report the error instead of rethrowing.
        Try
            'Desarrollo del código de instanciación
            InitializeComponent()
            ' Kept so that later activations can rebuild the viewer from this text.
            m_sMensaje = sMensaje
            buttonAceptar.Enabled = bEnabledAceptar
            WinButtonConfirmar.Enabled = bEnabledConfirmar
            m_iTipoCanal = iCanal
            WinTextBoxDestinatario.Text = sDestinatario
            WinTextBoxCanal.Text = sTipoCanal
            ' The editor must exist before DocumentHTML is assigned; this replaces any instance
            ' already present with a fresh one.
            InicializaVisorHtml()

            ' Ordinal literal prefix test, e.g. "{\rtf1\ansi..." selects the RTF box, while
            ' "<p>{\rtf1\" stays HTML because the header is not at position 0.
            If sMensaje.StartsWith("{\rtf1\", StringComparison.Ordinal) Then
                bRtf = True
            End If
            If bRtf = False Then
                ' Only &lt; and &gt; are decoded so that escaped markup renders as HTML; other
                ' entities are left as they are.
                UcHtmlMensaje.DocumentHTML = sMensaje.Replace("&lt;", "<").Replace("&gt;", ">")
                UcHtmlMensaje.Visible = True
                RichTextVisualizador.Visible = False
            Else
                RichTextVisualizador.Rtf = sMensaje
                UcHtmlMensaje.Visible = False
                RichTextVisualizador.Visible = True
            End If
            WinTextBoxSerie.Text = sTipoSerie
            SetResourceKeys()

            ' Runs after bRtf is known, so RTF messages get a disabled print item.
            InitWXPContextMenu()

            ' Declared WithEvents, so its FormShow event reaches m_frmFormCode_FormShow from here
            ' on.
            m_oMeFormConfirmacionAvisado = New FormConfirmacionAvisadoCode(Me, iIdAviso)

            ' Changin display mode to read_only
            WinTextBoxCanal.ChangeDisplayMode(DisplayModes.View)
            WinTextBoxDestinatario.ChangeDisplayMode(DisplayModes.View)
            WinTextBoxSerie.ChangeDisplayMode(DisplayModes.View)

            Me.ChangeDisplayMode(DisplayModes.View)


            ' Indicates that the form is being loaded
            UcHtmlMensaje.ChangeDisplayMode(DisplayModes.VIEW)

            ' Reached only if every step above succeeded.
            m_bFormLoaded = True

            m_sAdjuntos = sAdjuntos
            ' Runs after SetResourceKeys assigned the keys; the literal attachment label text
            ' below is set after this call.
            Me.ChangeLanguage(ResourcesPool.Manager)

            ' With the default empty string, the icon and label keep their designer visibility.
            If m_sAdjuntos <> "" Then
                Me.pictureAdjuntos.Visible = True
                WinLabelAdjunto.Visible = True
                WinLabelAdjunto.Text = "Adjunto"
            End If

        Catch ex As Generic.Log.LogSavedException
            ' LogSavedException means the error was already logged, so only its message is shown;
            ' other exceptions are logged remotely first and then a generic error is shown.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    'Constructor de la aplicación. Este constructor creará la clase cliente.
    Public Sub New(ByVal iIdAviso As Integer, ByVal sDestinatario As String, ByVal sTipoSerie As String, ByVal sTipoCanal As String, ByVal sMensaje As String)
        ' Read-only variant with no enable flags and no attachments: only the accept button is
        ' disabled, and the confirm button keeps its designer state.
        MyBase.New()

        Try
            'Desarrollo del código de instanciación
            InitializeComponent()
            WinTextBoxDestinatario.Text = sDestinatario
            WinTextBoxCanal.Text = sTipoCanal
            InicializaVisorHtml()

            ' No RTF check is made in this constructor, so bRtf is still False here and the HTML
            ' branch is taken.
            If bRtf = False Then
                UcHtmlMensaje.DocumentHTML = sMensaje.Replace("&lt;", "<").Replace("&gt;", ">")
                UcHtmlMensaje.Visible = True
                RichTextVisualizador.Visible = False
            Else
                RichTextVisualizador.Rtf = sMensaje
                UcHtmlMensaje.Visible = False
                RichTextVisualizador.Visible = True
            End If
            WinTextBoxSerie.Text = sTipoSerie
            SetResourceKeys()

            InitWXPContextMenu()

            m_oMeFormConfirmacionAvisado = New FormConfirmacionAvisadoCode(Me, iIdAviso)

            ' Changin display mode to read_only
            buttonAceptar.Enabled = False

            Me.ChangeDisplayMode(DisplayModes.View)

            ' Indicates that the form is being loaded
            UcHtmlMensaje.ChangeDisplayMode(DisplayModes.VIEW)

            m_bFormLoaded = True

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' All click handlers delegate to this object, so it must be set before any of them run.
    ''' </summary>
    Friend WithEvents m_oMeFormConfirmacionAvisado As FormConfirmacionAvisadoCode


#Region "Métodos de inicialización de componentes"
#End Region

#Region "Declaraciones generales de la aplicación"
#End Region


#Region "Métodos públicos de la aplicación"

#Region "Métodos públicos de inicialización"
#End Region

#Region "Propiedades accesibles:"
#End Region

#Region "Métodos accesibles:"
#End Region

#End Region

#Region "Métodos privados de la aplicación"

#Region "Context menu"

    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu; it is Nothing until that call.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property


    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Builds one group holding one editing menu with a single print entry wired to ImprimirAviso,
    ''' which is why Item(0) is that entry.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup()

        Dim WXPcontextMenuEdition As New WinXPContextMenu
        WXPcontextMenuEdition.ResourceKeyForText = "TextEdicionDeAvisos"

        WXPcontextMenuEdition.AddMenuItem("TextImprimir", AddressOf ImprimirAviso)

        If bRtf = True Then
            WXPcontextMenuEdition.Item(0).Enabled = False
        End If

        m_WXPcontextMenu.AddContextMenu(WXPcontextMenuEdition)
    End Sub

#End Region

    ''' <summary>
    ''' Only assigns resource keys; the first constructor calls ChangeLanguage afterwards, while the
    ''' second never does.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextNombreFormularioConfirmacionAvisado"

            Me.WinLabelCanal.ResourceKeyForText = "TextTipo_Canal"
            Me.WinLabelDestinatario.ResourceKeyForText = "TextDestinatario"
            Me.WinLabelMensaje.ResourceKeyForText = "TextMensaje"
            Me.WinLabelSerie.ResourceKeyForText = "TextSerie"

            Me.WinButtonConfirmar.ResourceKeyForText = "TextConfirmarAviso"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

            Me.WinLabelPuedeEditarElAviso.ResourceKeyForText = "TextPuedeEditarElAviso"
            Me.buttonAceptar.ResourceKeyForText = "TextAceptar"

            pictureAdjuntos.ResourceKeyForImage = "imgIconofichero"
            WinLabelAdjunto.ResourceKeyForText = "TextAdjuntos"
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Window's event handlers"

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormConfirmacionAvisado.WinButtonCancelar_Click()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonConfirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonConfirmar.Click
        Try
            m_oMeFormConfirmacionAvisado.WinButtonConfirmar_Click()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the code object's request to show a form, with its has-children flag, on to the base
    ''' OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormConfirmacionAvisado.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ImprimirAviso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormConfirmacionAvisado.ImprimirAviso()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ImprimirYConfirmar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormConfirmacionAvisado.ImprimirYConfirmarAviso()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_oMeFormConfirmacionAvisado.buttonAceptar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Carga de datos"

#End Region


    ''' <summary>
    ''' Removes and disposes the current editor, then creates a new one at (24,136) that is 736 wide
    ''' and either 432 high or m_iHeight high. Setting child index 0 puts it at the front of the
    ''' z-order, above the rich text box in the same area.
    ''' </summary>
    Private Sub InicializaVisorHtml()
        Try
            If Not UcHtmlMensaje Is Nothing Then
                Me.Controls.Remove(UcHtmlMensaje)
                UcHtmlMensaje.Dispose()
            End If
            UcHtmlMensaje = New UCHtmlEditor
            UcHtmlMensaje.BackColor = Color.FromArgb(251, 251, 253)

            UcHtmlMensaje.Location = New System.Drawing.Point(24, 136)
            UcHtmlMensaje.Name = "UcHtmlMensaje"
            If m_iHeight = 0 Then
                UcHtmlMensaje.Size = New System.Drawing.Size(736, 432)
            Else
                UcHtmlMensaje.Size = New System.Drawing.Size(736, m_iHeight)
            End If
            UcHtmlMensaje.TabIndex = 4
            ' Only the editor built during construction gets the bottom anchor; editors rebuilt in
            ' Activated keep the control's default anchoring.
            If m_bFormLoadPrimeraVez = True Then
                UcHtmlMensaje.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Bottom) _
                            Or AnchorStyles.Left), AnchorStyles)
            End If
            Me.Controls.Add(UcHtmlMensaje)
            Me.Controls.SetChildIndex(UcHtmlMensaje, 0)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Example: the user edits the HTML and switches windows, and Deactivate saves the HTML and a
    ''' height of 500. On return, this handler rebuilds a 736x500 editor holding the edited HTML.
    ''' </summary>
    Private Sub FormConfirmacionAvisado_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            If m_bFormLoaded = True And m_bFormLoadPrimeraVez = False Then
                InicializaVisorHtml()

                If m_sMensaje.StartsWith("{\rtf1\", StringComparison.Ordinal) Then
                    bRtf = True
                End If

                If bRtf = False Then
                    UcHtmlMensaje.DocumentHTML = m_sMensaje.Replace("&lt;", "<").Replace("&gt;", ">")
                    UcHtmlMensaje.Visible = True
                    RichTextVisualizador.Visible = False
                Else
                    RichTextVisualizador.Rtf = m_sMensaje
                    UcHtmlMensaje.Visible = False
                    RichTextVisualizador.Visible = True
                End If
            End If
            ' Cleared after the check, so the first activation never rebuilds.
            m_bFormLoadPrimeraVez = False
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only HTML content is captured; RTF messages are never read back from the rich text box.
    ''' </summary>
    Private Sub FormConfirmacionAvisado_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Try
            If bRtf = False And Not UcHtmlMensaje Is Nothing Then
                Dim sMensaje As String
                sMensaje = UcHtmlMensaje.DocumentHTML
                ' Doubled brackets collapse to single ones, e.g. "<<b>>" becomes "<b>".
                sMensaje = sMensaje.Replace("<<", "<")
                sMensaje = sMensaje.Replace(">>", ">")
                ' Runs after the ">>" replacement, so "> >" also collapses to a single ">".
                sMensaje = sMensaje.Replace("> >", ">")
                m_sMensaje = sMensaje
                m_iHeight = UcHtmlMensaje.Height
            End If

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Clearing the flag first stops any later Activated event from rebuilding the editor after it
    ''' is disposed.
    ''' </summary>
    Private Sub FormConfirmacionAvisado_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            m_bFormLoaded = False
            If Not UcHtmlMensaje Is Nothing Then
                UcHtmlMensaje.Dispose()
                UcHtmlMensaje = Nothing
            End If

        Catch ex As Generic.Log.LogSavedException
            ' Default management -> No error management, but no code run either
            Throw ex

        Catch ex As Exception
            ' Unlike the other handlers this one rethrows, and any other exception is logged and
            ' then replaced by a LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Internal error
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The attachment icon and the attachment label both call the same code method.
    ''' </summary>
    Private Sub pictureadjuntos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureAdjuntos.Click
        Try
            m_oMeFormConfirmacionAvisado.pictureadjuntos_Click()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Internal error
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinLabelAdjuntoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinLabelAdjunto.Click
        Try
            m_oMeFormConfirmacionAvisado.pictureadjuntos_Click()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Internal error
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
