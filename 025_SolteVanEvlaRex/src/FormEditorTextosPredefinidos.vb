' Edits a predefined text and keeps its name, text id, type id and format code, and calls the
' FormEditorTextosPredefinidosCode helper to load, save and print. Both constructors end in
' CommonInit, which builds the form's own save and print context menu and then creates the helper.
' On load, the plain-text and HTML radio buttons are set from the stored format. On save, the
' radio buttons are mapped back to a format code that is passed to the helper. Errors are shown to
' the user here rather than rethrown.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Partial Public Class FormEditorTextosPredefinidos
    Implements IContextMenuProvider

    Private m_frmCode As FormEditorTextosPredefinidosCode
    Private m_WXPContextMenuGroup As WinXPContextMenuGroup
    Private m_sNombreTexto As String
    Private m_Id_Tipo_Texto As Integer
    Private m_Id_Formato As Integer
    Private m_Id_Texto As Integer

#Region "Propiedades"
    ''' <summary>
    ''' Declared without a type, so this property and the id properties return Object and are
    ''' compared late bound.
    ''' </summary>
    Public ReadOnly Property NombreTexto()
        Get
            Return Me.m_sNombreTexto
        End Get
    End Property

    Public ReadOnly Property IdTexto()
        Get
            Return Me.m_Id_Texto
        End Get
    End Property

    Public ReadOnly Property IdTipoTexto()
        Get
            Return Me.m_Id_Tipo_Texto
        End Get
    End Property

    Public ReadOnly Property IdFormato()
        Get
            Return Me.m_Id_Formato
        End Get
    End Property

    ''' <summary>
    ''' The text as the last save stored it: later saves update it, under this id and type.
    ''' </summary>
    Friend Sub TextoGuardado(ByVal iIdTexto As Integer, ByVal iIdTipoTexto As Integer)
        m_Id_Texto = iIdTexto
        m_Id_Tipo_Texto = iIdTipoTexto
    End Sub
#End Region

#Region "Implementación IContextMenuProvider"

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPContextMenuGroup
        End Get
    End Property

    ''' <summary>
    ''' Unlike the HTML editor's helper, a failure here shows an error box and lets construction
    ''' continue, which can leave the group unset or partly filled.
    ''' </summary>
    Private Sub InitContextMenu()

        Try
            m_WXPContextMenuGroup = New WinXPContextMenuGroup()

            Dim wxpContextMenuFicheros As New WinXPContextMenu()
            wxpContextMenuFicheros.Name = "WinXPCtxtMenu"
            wxpContextMenuFicheros.ResourceKeyForText = "TextHtmlEditor"

            wxpContextMenuFicheros.AddMenuItem("TextGuardarTexto", AddressOf Me.GuardarTexto)
            wxpContextMenuFicheros.AddMenuItem("TextPrint", AddressOf Me.Imprimir)

            Me.m_WXPContextMenuGroup.AddContextMenu(wxpContextMenuFicheros)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

    Public Sub New()

        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Inicializaciones Comunes
        CommonInit()
        ' Set after CommonInit, so the menu and helper are created while the id is still 0; the
        ' format id stays 0 for a new text.
        m_Id_Texto = -1

    End Sub

    ''' <summary>
    ''' These fields are set before CommonInit, so the helper is created with the text's id, name,
    ''' type and format already in place.
    ''' </summary>
    Public Sub New(ByVal iIdTexto As Integer, ByVal sNombreTexto As String, ByVal iIdTipoTexto As Integer, ByVal iIdFormato As Integer)
        MyBase.New()

        'El Diséñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Para seleccionar un texto
        Me.m_Id_Texto = iIdTexto
        m_sNombreTexto = sNombreTexto
        m_Id_Tipo_Texto = iIdTipoTexto
        m_Id_Formato = iIdFormato

        'Inicializaciones Comunes
        CommonInit()

    End Sub

    Private Sub CommonInit()
        ResourceKeyForText = "TextTexto"
        InitContextMenu()
        m_frmCode = New FormEditorTextosPredefinidosCode(Me)
        WinRoundPanel1.Visible = False

    End Sub

    Private Sub FormEditorTextosPredefinidos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The helper's load runs first, and the radio buttons are set only if it does not
            ' throw.
            m_frmCode.FormEditorTextosPredefinidos_Load()
            ' A text with a name takes its radio state from its format: code 1 checks plain text,
            ' and any other code, for example 2, checks HTML. Without a name, plain text is
            ' preselected.
            If (Me.NombreTexto <> "") Then
                If Me.IdFormato = 1 Then
                    Me.radioSaveAsPlainText.Checked = True
                    Me.radioSaveAsHTML.Checked = False
                Else
                    Me.radioSaveAsPlainText.Checked = False
                    Me.radioSaveAsHTML.Checked = True
                End If
            Else
                Me.radioSaveAsPlainText.Checked = True
                Me.radioSaveAsHTML.Checked = False
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub GuardarTexto(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Maps the radio buttons to a format code, for example HTML checked gives 2, and
            ' stores it in the field, so IdFormato reflects the last save choice.
            If Me.radioSaveAsHTML.Checked = True Then
                Me.m_Id_Formato = 2
            Else
                Me.m_Id_Formato = 1
            End If

            m_frmCode.GuardarTexto(m_Id_Formato)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try


    End Sub

    Private Sub Imprimir(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_frmCode.Imprimir()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try


    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Try
            MyBase.OnResize(e)

            ' Skips resize calls made before the editor control is assigned.
            If (Not Me.UcHtmlEditor Is Nothing) Then
                ' The editor keeps a fixed 722 by 445 box at (5, 70) whatever the form size. Only
                ' the bottom panel follows the height: a 600-pixel-high form puts its top at 530.
                Me.UcHtmlEditor.Top = 70
                Me.UcHtmlEditor.Left = 5
                Me.UcHtmlEditor.Height = 445
                Me.UcHtmlEditor.Width = 722
                WinRoundPanel1.Top = Me.Height - 70
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

End Class
