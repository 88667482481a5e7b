' Wraps an HTML editing control in a user control that adds a formatting toolbar and exposes the
' edited document as full HTML, body HTML or body plain text. The constructor builds the toolbar
' once the designer has created the child controls. Toolbar clicks are routed by button position
' to editing commands on the HTML control. Every member handles failures the same way: an
' exception that is already a LogSavedException is passed on, and any other is sent to the remote
' log and replaced by a new LogSavedException, so callers see one exception type and the remote
' log gets one entry per failure. Printing waits until the control stops reporting that it is
' busy.
Imports Gui.Forms

Public Class UCHtmlEditor

#Region "Constants"
    ''' <summary>
    ''' Base resource keys for the toolbar images. BuildToolbar appends "Down" and "Over" to each
    ''' one for the pressed and hover images, so "ImageBold" also needs "ImageBoldDown" and
    ''' "ImageBoldOver" in the resources.
    ''' </summary>
    Private Const BOLD As String = "ImageBold"
    Private Const ITALICS As String = "ImageItalics"
    Private Const UNDERLINE As String = "ImageUnderline"
    Private Const FONTSTYLE As String = "ImageFont"
    Private Const LEFTALIGN As String = "ImageLeftAlign"
    Private Const CENTERALIGN As String = "ImageCenterAlign"
    Private Const RIGHTALIGN As String = "ImageRightAlign"


    ''' <summary>
    ''' These are positions in the toolbar's button collection, not command ids. BuildToolbar adds a
    ''' separator after bold, italics, underline and font style, so the indexes skip 1, 3, 5 and 7:
    ''' bold 0, italics 2, underline 4 and font 6. The three alignment buttons have no separators
    ''' between them and sit at 8, 9 and 10. If buttons are added to or reordered in BuildToolbar,
    ''' these values must change too, or clicks will run the wrong command.
    ''' </summary>
    Private Const BOLDINDEX As Integer = 0
    Private Const ITALICSINDEX As Integer = 2
    Private Const UNDERLINEINDEX As Integer = 4
    Private Const FONTSTYLEINDEX As Integer = 6
    Private Const LEFTALIGNINDEX As Integer = 8
    Private Const CENTERALIGNINDEX As Integer = 9
    Private Const RIGHTALIGNINDEX As Integer = 10
#End Region

#Region "Members"
    Private m_sInitialContent As String
    ''' <summary>
    ''' Backing value for ShowToolbar. The getter returns this field rather than reading the
    ''' toolbar's current Visible state.
    ''' </summary>
    Private m_bShowToolbar As Boolean
#End Region

    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Inicialización después de la llamada a InitializeComponent()
        BuildToolbar()
    End Sub
    Public Event ContentChanged()

#Region "Exposed Properties"
    ''' <summary>
    ''' Contains the entire HTML document in the browser, including the <html> and </html> tags. 
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DocumentHTML() As String
        Get
            Try
                ' The whole document, including head and html tags, is read from and written to
                ' the editor control as one string.
                Return HtmlEditorControl.DocumentHTML
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(sValue As String)
            Try
                HtmlEditorControl.DocumentHTML = sValue
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try


        End Set
    End Property

    '''<summary>
    '''Gets or sets the HTML markup that appears between the opening and closing <body> tags 
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden), ComponentModel.Browsable(False)> _
    Public Property BodyHTML() As String
        Get
            Try
                ' Unlike DocumentHTML, this reads and writes only the body element's markup, so
                ' the head of the document is left untouched.
                Return HtmlEditorControl.DOM.body.innerHTML
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try

        End Get
        Set(sValue As String)
            Try
                HtmlEditorControl.DOM.body.innerHTML = sValue
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    '''<summary>
    '''Gets or sets the text that appears between the opening and closing <body> tags.
    '''The text returned does not contain HTML tags. 
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden), ComponentModel.Browsable(False)> _
    Public Property BodyText() As String
        Get
            Try
                Return HtmlEditorControl.DOM.body.innerText
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(sValue As String)
            Try
                ' Setting innerText replaces the whole body with plain text. Any markup in sValue
                ' is shown literally rather than parsed, and the existing formatting in the body
                ' is lost.
                HtmlEditorControl.DOM.body.innerText = sValue
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try

        End Set
    End Property

    '''<summary>
    ''' Mostrar u ocultat la barra de herramientas
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden), ComponentModel.Browsable(False)> _
    Public Property ShowToolbar() As Boolean
        Get
            Try
                Return m_bShowToolbar
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(bValue As Boolean)
            Try
                ' The value is stored and also applied to the toolbar at once, so the field and
                ' the toolbar's visibility agree after every set.
                Me.m_bShowToolbar = bValue
                WinToolBarCommands.Visible = m_bShowToolbar
            Catch exc As Log.LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try


        End Set
    End Property
#End Region


#Region "Metodos Publicos"
    '''<summary>
    ''' Save a document to the specified file name
    ''' </summary>
    Sub SaveDocument(sPath As String)
        Try
            ' Saving is handed entirely to the editor control, with the path passed on as given.
            HtmlEditorControl.SaveDocument(sPath)
        Catch exc As Log.LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Sub PrintDocument()
        Try
            ' Loops until the control no longer reports Busy. DoEvents processes pending window
            ' messages on each pass, so the control can finish its work while this method waits on
            ' the same thread. Printing starts only after Busy is false.
            Do While HtmlEditorControl.Busy
                Application.DoEvents()
            Loop
            HtmlEditorControl.PrintDocument()
        Catch exc As Log.LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region


#Region "Private Methods"
    Private Sub BuildToolbar()
        Try
            'Agrego los botones
            '1) Botón de Negrita
            Dim btn As New WinToolbarButton
            ' Bold, italics and underline are toggle buttons, so each stays pressed or released
            ' after a click. The font style button further down is a plain push button.
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = BOLD
            ' Hover and pressed image keys are built from the base key, for example "ImageBold"
            ' gives "ImageBoldDown" and "ImageBoldOver".
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextBold"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)


            '1.1) Separador
            btn = New WinToolbarButton
            ' A separator has zero size here but still takes a slot in ToolbarButtons, which is
            ' why the index constants skip the odd numbers up to 7.
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator
            btn.Width = 0
            btn.Height = 0
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)


            '2) Boton de cursiva
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = ITALICS
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextItalics"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '2.1) Separador
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator
            btn.Width = 0
            btn.Height = 0
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '3) Boton de Subrayado
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = UNDERLINE
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextUnderline"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '3.1) Separador
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator
            ' The separators after underline and after font style are 5 wide instead of 0. This
            ' leaves a visible gap between the text-style buttons, the font button and the
            ' alignment group.
            btn.Width = 5
            btn.Height = 0
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)


            '4) Boton de Estilo de letra
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.PushButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = FONTSTYLE
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextFontStyle"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '4.1) Separador
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator
            btn.Size = New Size(22, 22)
            btn.Width = 5
            btn.Height = 0
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '5) Botones de Alineamiento a la Izquierda
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            ' Left alignment starts pressed as the default. The click handler then keeps exactly
            ' one of the three alignment buttons pushed.
            btn.ButtonPushed = True
            btn.ResourceKeyForImage = LEFTALIGN
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextLeftAlign"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)


            '6) Botones de Alineamiento a Centro
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = CENTERALIGN
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextCenterAlign"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

            '7) Botones de Alineamiento a la derecha
            btn = New WinToolbarButton
            btn.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
            btn.Size = New Size(22, 22)
            btn.ResourceKeyForImage = RIGHTALIGN
            btn.ResourceKeyForImageDown = btn.ResourceKeyForImage & "Down"
            btn.ResourceKeyForImageOver = btn.ResourceKeyForImage & "Over"
            btn.ResourceKeyForTooltip = "TextRightAlign"
            Me.WinToolBarCommands.ToolbarButtons.Add(btn)

        Catch exc As Log.LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' iButtonIndex is the clicked button's position in ToolbarButtons and is matched against the
    ''' index constants. Any index not listed, such as a separator's, falls through the Select and
    ''' does nothing.
    ''' </summary>
    Private Sub WinToolBarCommands_ButtonClick(sender As Gui.Forms.WinToolbarButton, iButtonIndex As Integer, ev As System.EventArgs) Handles WinToolBarCommands.ButtonClick
        Try
            Select Case iButtonIndex
                Case BOLDINDEX
                    ' The style commands act on the editor's current selection. The second
                    ' argument is passed to ExecCommand exactly as written for each command.
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_BOLD, 0)
                Case ITALICSINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_ITALIC, 0)
                Case UNDERLINEINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_UNDERLINE, 0)
                Case FONTSTYLEINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_FONT, 1)
                Case LEFTALIGNINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYLEFT, 2)
                    ' After the justify command runs, the three alignment buttons are set so that
                    ' only the chosen one is pushed, which makes them behave like a radio group.
                    ' For example, clicking index 9 releases 8 and 10 and pushes 9.
                    Me.WinToolBarCommands.ToolbarButtons(LEFTALIGNINDEX).ButtonPushed = True
                    Me.WinToolBarCommands.ToolbarButtons(CENTERALIGNINDEX).ButtonPushed = False
                    Me.WinToolBarCommands.ToolbarButtons(RIGHTALIGNINDEX).ButtonPushed = False
                Case CENTERALIGNINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYCENTER, 0)
                    Me.WinToolBarCommands.ToolbarButtons(LEFTALIGNINDEX).ButtonPushed = False
                    Me.WinToolBarCommands.ToolbarButtons(CENTERALIGNINDEX).ButtonPushed = True
                    Me.WinToolBarCommands.ToolbarButtons(RIGHTALIGNINDEX).ButtonPushed = False
                Case RIGHTALIGNINDEX
                    HtmlEditorControl.ExecCommand(DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYRIGHT, 0)
                    Me.WinToolBarCommands.ToolbarButtons(LEFTALIGNINDEX).ButtonPushed = False
                    Me.WinToolBarCommands.ToolbarButtons(CENTERALIGNINDEX).ButtonPushed = False
                    Me.WinToolBarCommands.ToolbarButtons(RIGHTALIGNINDEX).ButtonPushed = True
            End Select
        Catch exc As Log.LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region


End Class
