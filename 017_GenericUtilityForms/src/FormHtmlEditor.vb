Imports System.IO
Imports Gui.Forms

''' <summary>
''' Form around UCHtmlEditor that the HTML editors of the application inherit (FormEditorHTML,
''' FormEditorTextosPredefinidos). The two radio buttons choose whether the text is kept as HTML
''' or as plain text; the round panel holds the derived forms' buttons. Written from those callers,
''' as no file of the project declares it. Errors follow the editor control's rule: a
''' LogSavedException passes through, anything else is logged once and replaced by one.
''' </summary>
Public Class FormHtmlEditor
    Inherits Gui.Forms.WinForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents UcHtmlEditor As UCHtmlEditor
    Protected Friend WithEvents radioSaveAsHTML As WinRadioButton
    Protected Friend WithEvents radioSaveAsPlainText As WinRadioButton
    Protected Friend WithEvents WinRoundPanel1 As WinRoundPanel

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UcHtmlEditor = New UCHtmlEditor()
        Me.radioSaveAsHTML = New WinRadioButton()
        Me.radioSaveAsPlainText = New WinRadioButton()
        Me.WinRoundPanel1 = New WinRoundPanel()
        Me.SuspendLayout()
        '
        'radioSaveAsHTML
        '
        Me.radioSaveAsHTML.Location = New System.Drawing.Point(15, 10)
        Me.radioSaveAsHTML.Name = "radioSaveAsHTML"
        Me.radioSaveAsHTML.ResourceKeyForText = "TextGuardarComoHTML"
        Me.radioSaveAsHTML.Size = New System.Drawing.Size(200, 20)
        Me.radioSaveAsHTML.TabIndex = 3
        Me.radioSaveAsHTML.Checked = True
        '
        'radioSaveAsPlainText
        '
        Me.radioSaveAsPlainText.Location = New System.Drawing.Point(230, 10)
        Me.radioSaveAsPlainText.Name = "radioSaveAsPlainText"
        Me.radioSaveAsPlainText.ResourceKeyForText = "TextGuardarComoTexto"
        Me.radioSaveAsPlainText.Size = New System.Drawing.Size(200, 20)
        Me.radioSaveAsPlainText.TabIndex = 4
        '
        'UcHtmlEditor
        '
        Me.UcHtmlEditor.Location = New System.Drawing.Point(5, 40)
        Me.UcHtmlEditor.Name = "UcHtmlEditor"
        Me.UcHtmlEditor.Size = New System.Drawing.Size(722, 445)
        Me.UcHtmlEditor.TabIndex = 5
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(550, 495)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(177, 40)
        Me.WinRoundPanel1.TabIndex = 6
        '
        'FormHtmlEditor
        '
        Me.ClientSize = New System.Drawing.Size(740, 540)
        Me.Controls.Add(Me.radioSaveAsHTML)
        Me.Controls.Add(Me.radioSaveAsPlainText)
        Me.Controls.Add(Me.UcHtmlEditor)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormHtmlEditor"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>True when the text is to be kept as HTML, False for plain text.</summary>
    Public ReadOnly Property SaveAsHTML() As Boolean
        Get
            Return Me.radioSaveAsHTML.Checked
        End Get
    End Property

    ''' <summary>Puts an HTML document in the editor.</summary>
    Public Sub SetHTML(ByVal sHTML As String)
        Try
            Me.UcHtmlEditor.DocumentHTML = sHTML
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>The whole HTML document in the editor.</summary>
    Public Function GetHTML() As String
        Try
            Return Me.UcHtmlEditor.DocumentHTML
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>The text of the document's body, without tags.</summary>
    Public Function GetBodyText() As String
        Try
            Return Me.UcHtmlEditor.BodyText
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Sub SaveHTMLFile(ByVal sPath As String)
        Try
            Me.UcHtmlEditor.SaveDocument(sPath)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub SaveTXTFile(ByVal sPath As String)
        Try
            File.WriteAllText(sPath, Me.UcHtmlEditor.BodyText)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub PrintHTML()
        Try
            Me.UcHtmlEditor.PrintDocument()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
