' A print-preview form that hands nearly all of its work to a FormPrintPreviewCode helper built in
' the constructor. Its Designer controls and its context-menu items call the helper's page, print,
' zoom and page-layout methods, and each call first checks that the helper exists. The constructor
' runs in a fixed order: Designer setup, creation of the page setup dialog, the helper, then the
' menu. Printer settings are edited through a PageSetupDialog bound to the helper's PrintDocument
' and copied back onto that document afterwards. Every entry point catches its own exceptions and
' shows a generic error, so no failure escapes to the caller.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing.Printing

Public Class FormPrintPreview
        Implements Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Class members"

        'private member that will contain all the code that modifies the
        'form layout
        Private m_oFormCode As FormPrintPreviewCode

        'ContextMenu
        Friend m_WXPMenuItemZoomIn As Gui.Forms.WinXPContextMenuItem
        ''' <summary>
        ''' Kept as Friend fields so code in the same assembly can reach these items after
        ''' InitWXPContextMenu has created them.
        ''' </summary>
        Friend m_WXPMenuItemZoomOut As Gui.Forms.WinXPContextMenuItem
        Friend m_WXPMenuShowPrinterSettings As Gui.Forms.WinXPContextMenuItem
        Private Const TEXT_NO_PRINTERS_AVAILABLE As String = "TextNoPrintersAvailable"

#End Region


#Region "Ctor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub New()
            ' CommonInit runs before the helper is created, so the page setup dialog already
            ' exists when the helper starts. The menu is built last, so its items only ever find a
            ' fully built form.
            MyBase.New()

            Try
                'This call is required by the Windows Form Designer.
                'Do not remove it.
                InitializeComponent()


                'Common initializations
                CommonInit()

                'Create an instance of a Form Code to separate the runtime from the presentation code
                m_oFormCode = New FormPrintPreviewCode(Me)


                'context menu
                InitWXPContextMenu()

            Catch ex As Log.LogSavedException
                ' A LogSavedException skips SaveErrorInRemoteLogFile, while any other exception is
                ' written to the remote log first. Both paths show the same default error with an
                ' empty detail text.
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            End Try
        End Sub

#End Region

#Region "IResourceKeys"

        ''' <summary>
        ''' set the resource keys
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys

            ' Resource keys are applied by the helper. If the helper was never built, the
            ' resulting NullReferenceException is handled by the general branch below.
            Try
                'Usercontrols set it
                m_oFormCode.SetResourceKeys()

            Catch ex As Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            End Try

        End Sub

#End Region

#Region "Document"

        ''' <summary>
        ''' The PrintDocument is held by the helper, not by this form. Getting and setting it pass
        ''' straight through to m_oFormCode.Document.
        ''' </summary>
        Public Property Document() As System.Drawing.Printing.PrintDocument
            Get
                Try
                    Return m_oFormCode.Document
                Catch ex As Log.LogSavedException
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
                Catch ex As Exception
                    Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
                End Try
                ' Reached only when the getter caught an exception, so callers must allow for
                ' Nothing.
                Return Nothing
            End Get
            Set(ByVal value As System.Drawing.Printing.PrintDocument)
                Try
                    m_oFormCode.Document = value
                Catch ex As Log.LogSavedException
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
                Catch ex As Exception
                    Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
                End Try
            End Set
        End Property

#End Region

        '*************************************************************************************************************
        '*  EVENTS
        '*************************************************************************************************************
#Region "Actions"

        ''' <summary>
        ''' Fires on each change of the page selector and passes the new value to the helper for
        ''' handling.
        ''' </summary>
        Private Sub numericUpDownPage_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numericUpDownPage.ValueChanged
            Try
                If (m_oFormCode IsNot Nothing) Then _
                m_oFormCode.numericUpDownPage_ValueChanged()
            Catch ex As Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            End Try
        End Sub

        ''' <summary>
        ''' Printing is done entirely by the helper. This handler only adds the null guard and the
        ''' error handling.
        ''' </summary>
        Private Sub buttonPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPrint.Click
            Try
                If (m_oFormCode IsNot Nothing) Then _
                m_oFormCode.buttonPrint_Click()
            Catch ex As Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
            End Try
        End Sub

    ''' <summary>
    ''' These button handlers have no Handles clause. The context-menu subs further down call the
    ''' same helper methods, so a button and its menu item give the same result.
    ''' </summary>
    Private Sub buttonZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonZoomIn_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub buttonZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonZoomOut_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub


    Private Sub buttonOnePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonOnePage_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub buttonTwoPages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonTwoPages_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

 Private Sub buttonFourPages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonFourPages_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region


#Region "ContextMenu"

    ''' <summary>
    ''' Remains Nothing until InitWXPContextMenu runs. WinContextMenu returns it under the
    ''' interface's WinPanel type.
    ''' </summary>
    Dim m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    'inicia el menu contextual xp (barra de menu mas cuerpo del menu)
    Protected Overridable Sub InitWXPContextMenu()
                    
        'menu contextual
        Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup()

        'menu de opciones
        Dim contextMenu As New Gui.Forms.WinXPContextMenu()
        ' Menu titles and item captions are given as resource keys, not as display text.
        contextMenu.ResourceKeyForText = "TextSettings"

            'menu de archivo - configurar impresion
            m_WXPMenuShowPrinterSettings = contextMenu.AddMenuItem("TextPrintSettings", AddressOf Me.MenuShowSettings)

            'add menu 
            Me.m_WXPcontextMenu.AddContextMenu(contextMenu)

        'menu de opciones
        contextMenu = New Gui.Forms.WinXPContextMenu()
        contextMenu.ResourceKeyForText = "TextZoom"

            ' Both zoom items are kept in fields, unlike the three layout items below, whose
            ' return values are discarded.
            m_WXPMenuItemZoomIn = contextMenu.AddMenuItem("TextZoomIn", AddressOf Me.MenuZoomIn)
            m_WXPMenuItemZoomOut = contextMenu.AddMenuItem("TextZoomOut", AddressOf Me.MenuZoomOut)

            'add menu 
            Me.m_WXPcontextMenu.AddContextMenu(contextMenu)

         'menu de opciones
        contextMenu = New Gui.Forms.WinXPContextMenu()
        contextMenu.ResourceKeyForText = "TextVistas"

            ' Each layout item maps to the helper's one, two or four page methods through the
            ' matching Menu sub.
            contextMenu.AddMenuItem("TextOnePage", AddressOf Me.MenuOnePage)
            contextMenu.AddMenuItem("TextTwoPages", AddressOf Me.MenuTwoPages)
            contextMenu.AddMenuItem("TextFourPages", AddressOf Me.MenuFourPages)

            'add menu 
            Me.m_WXPcontextMenu.AddContextMenu(contextMenu)

    End Sub
#End Region



#Region "open Menu"

    Private Sub CommonInit()

        Try
            ' The dialog is created once and reused for every settings request. If this fails, the
            ' field stays Nothing, and MenuShowSettings later falls into its general exception
            ' branch.
            Me.m_oSettingsDialog = New System.Windows.Forms.PageSetupDialog
        Catch ex As Log.LogSavedException
            ' This branch passes ex.Message as the detail, unlike the constructor and event
            ' handlers, which pass an empty string.
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu callbacks have the sender and EventArgs signature that AddMenuItem accepts. They call
    ''' the helper's button methods directly, so no Click event is raised.
    ''' </summary>
    Private Sub MenuZoomIn(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonZoomIn_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuZoomOut(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonZoomOut_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub MenuOnePage(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonOnePage_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuTwoPages(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonTwoPages_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuFourPages(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (m_oFormCode IsNot Nothing) Then _
            m_oFormCode.buttonFourPages_Click()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The dialog is a public field, so code outside the form can reach it between calls.
    ''' </summary>
    Public m_oSettingsDialog As PageSetupDialog

    ''' <summary>
    ''' The dialog is bound to the current document before it is shown, so it opens on that
    ''' document's settings. Document is read twice, and each read goes back to the helper.
    ''' </summary>
    Private Sub MenuShowSettings(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oSettingsDialog.Document = Me.Document
            Me.OnShowPrinterSettings(Me.Document)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Overridable, so a derived form can replace the settings step. It receives the document being
    ''' configured.
    ''' </summary>
    Protected Overridable Sub OnShowPrinterSettings(ByVal oDocument As System.Drawing.Printing.PrintDocument)
        Try
            ' The dialog result is not checked, so the copy on the next line runs after either OK
            ' or Cancel. If Document is Nothing, the assignment throws and the general branch
            ' reports it.
            Me.m_oSettingsDialog.ShowDialog()
            Me.Document.PrinterSettings = m_oSettingsDialog.PrinterSettings

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

End Class
