' Gives the HTML editor form a context menu with a save item and a print item, built and handled
' by the separate FormEditorHTMLCode helper, which the form creates and passes itself to. The
' helper's menu handlers call back into the form's SaveAsHTML, SaveHTMLFile, SaveTXTFile and
' PrintHTML members. Inside the helper, unexpected exceptions are logged remotely and replaced
' with LogSavedException. The form's property and the menu handlers sit at the UI edge, so they
' show an error box instead of throwing.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Partial Public Class FormEditorHTML
    Implements IContextMenuProvider

    Private m_frmCode As FormEditorHTMLCode

    Sub New()

        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Created after InitializeComponent, so the helper's constructor, which builds the menu,
        ' gets a form whose designer controls already exist.
        m_frmCode = New FormEditorHTMLCode(Me)
        WinRoundPanel1.Visible = False
    End Sub

#Region "Implementación IContextMenuProvider"

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' Any failure here becomes an error box, after which the property returns Nothing, so
            ' callers must handle a missing menu.
            Try
                Return m_frmCode.WinContextMenu
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
            Return Nothing
        End Get
    End Property

#End Region

End Class

Public Class FormEditorHTMLCode

    Private m_frm As FormEditorHTML
    ''' <summary>
    ''' Built once in the constructor; WinContextMenu returns this same instance every time.
    ''' </summary>
    Private m_WXPContextMenuGroup As WinXPContextMenuGroup

    Public Sub New(ByVal frm As FormEditorHTML)

        Try
            Me.m_frm = frm

            m_WXPContextMenuGroup = New WinXPContextMenuGroup()

            InitContextMenu()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Exceptions not yet logged are written to the remote log and replaced by
            ' LogSavedException, so outer handlers show an error without logging it a second time.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    Public ReadOnly Property WinContextMenu() As WinXPContextMenuGroup
        Get
            Try
                Return m_WXPContextMenuGroup
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get

    End Property

    Private Sub InitContextMenu()

        Try

            Dim wxpContextMenuFicheros As New WinXPContextMenu()
            wxpContextMenuFicheros.Name = "WinXPCtxtMenu"
            wxpContextMenuFicheros.ResourceKeyForText = "TextHtmlEditor"

            ' Each item takes a resource key for its caption and a handler with the (sender,
            ' EventArgs) signature.
            wxpContextMenuFicheros.AddMenuItem("TextGuardarTexto", AddressOf Me.GuardarTexto)
            wxpContextMenuFicheros.AddMenuItem("TextPrint", AddressOf Me.Imprimir)

            Me.m_WXPContextMenuGroup.AddContextMenu(wxpContextMenuFicheros)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub GuardarTexto(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim saveFileDialog As New SaveFileDialog
            saveFileDialog.RestoreDirectory = True

            ' The form's SaveAsHTML flag picks both the file filter and, after the dialog, which
            ' save method receives the chosen path.
            If m_frm.SaveAsHTML = True Then
                saveFileDialog.Filter = ResourcesPool.GetString("TextFiltroFicherosHTML")
            Else
                saveFileDialog.Filter = ResourcesPool.GetString("TextFiltroFicherosTXT")
            End If

            ' Cancelling the dialog writes nothing.
            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                If m_frm.SaveAsHTML = True Then
                    m_frm.SaveHTMLFile(saveFileDialog.FileName)
                Else
                    m_frm.SaveTXTFile(saveFileDialog.FileName)
                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    Private Sub Imprimir(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_frm.PrintHTML()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub
End Class
