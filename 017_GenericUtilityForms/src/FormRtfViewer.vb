' Read-only rich-text viewer split into a form and a helper class: the form owns the UI, the
' context menu and error display, while FormRtfViewerCode loads RTF into the form's
' RichTextViewer. Content arrives either from a caller through ViewRTF or from a file picked
' through the single context-menu entry, which calls AbrirFichero. The helper logs unexpected
' exceptions remotely and rethrows them as LogSavedException, so the form's handlers show an error
' without logging it twice. Any other exception that reaches the form is logged there first.
Imports Gui.Forms
Imports Gui.Modules
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports AxDHTMLEDLib.DHTMLEDITLib
Imports mshtml
Imports System.IO

#Region "Windows Form"

Partial Public Class FormRtfViewer
	Implements IResourceKeys, IContextMenuProvider

	#Region "Attributes"
	
	Private m_oMeFormRtfViewer As FormRtfViewerCode
	Private m_WXPcontextMenu As WinXPContextMenuGroup
	
	#End Region

	#Region "Initialization"
	
	Public Sub New()
		MyBase.New()
		' The helper is built before InitializeComponent, so RichTextViewer may still be Nothing
		' when its constructor runs; the helper skips that case.
		m_oMeFormRtfViewer = New FormRtfViewerCode(Me)
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
		SetResourceKeys()
		InitWXPContextMenu()
	End Sub
	
	#End Region

	#Region "IResourceKeys methods"
	Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
		Me.ResourceKeyForText = "TextRtfViewer"
	End Sub
	
	#End Region

	#Region "ContextMenu"
	Public Overridable ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
		Get
			Return m_WXPContextMenu
			'Se debe definir el contextmenu por winpanel
		End Get
	End Property

	''' <summary>
	''' Builds the group returned by WinContextMenu: one menu, titled with the form's own resource
	''' key, holding a single item that opens a file through MenuAbrirArchivo.
	''' </summary>
	Private Sub InitWXPContextMenu()
		'Creamos menu contextual
		m_WXPContextMenu = New WinXPContextMenuGroup

		'Creamos y establecemos la propiedad Extends en True para asociar ese menu al formulario general
		Dim VencWin As WinXPContextMenu = New WinXPContextMenu
		VencWin.ResourceKeyForText = "TextRtfViewer"


		'Declaramos el método a que corresponde el evento Click de cada item
		VencWin.AddMenuItem("TextAbrirArchivo", New System.EventHandler(AddressOf MenuAbrirArchivo))

		'Añadimos el menu creado al que tiene el form principal en el propio form de Property
		m_WXPContextMenu.AddContextMenu(VencWin)
	End Sub
	
	Private Sub MenuAbrirArchivo(ByVal sender As Object, ByVal e As System.EventArgs)
     Try
       m_oMeFormRtfViewer.AbrirFichero()
     Catch ex As LogSavedException
       ' The helper has already logged this error, so only its message is shown.
       WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
     Catch ex As Exception
       LogClient.SaveErrorInRemoteLogFile(ex)
       WinMsgForm.ShowError(ResourcesPool.DefaultError)
     End Try
	End Sub
   #End Region

	#Region "Public Methods"
	
	Public Sub ViewRTF(ByVal sRTFText As String)
		Try
			m_oMeFormRtfViewer.ViewRTFText(sRTFText)
		Catch exLog As LogSavedException
			' Unlike MenuAbrirArchivo, this shows no detail text for an error that is already
			' logged.
			WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
		Catch Err As Exception
			LogClient.SaveErrorInRemoteLogFile(Err)
			WinMsgForm.ShowError(ResourcesPool.DefaultError, Err.Message)
		End Try
	End Sub
	
	#End Region
End Class

#End Region

#Region "Windows Form Code "

Public Class FormRtfViewerCode
	#Region "Atributes"
	
	Private m_frmMeFormRtfViwer As FormRtfViewer
	
	#End Region
		
	#Region "Initialization"
	
	Public Sub New(ByRef frmFormRtfViewer As FormRtfViewer)
		Try
			m_frmMeFormRtfViwer = frmFormRtfViewer
       ' Without this check, construction would fail when it runs before the form's controls
       ' exist.
       If m_frmMeFormRtfViwer.RichTextViewer IsNot Nothing Then
         m_frmMeFormRtfViwer.RichTextViewer.ReadOnly = True
       End If
		Catch exLog As LogSavedException
			Throw exLog
		Catch Err As Exception
			LogClient.SaveErrorInRemoteLogFile(Err)
			Throw New LogSavedException
		End Try
	End Sub
	
	#End Region

	#Region "Public Methods"
	
	Public Sub ViewRTFText(ByVal sRTFText As String)
		Try
			' Read-only is lifted only for the assignment and restored before the form is shown,
			' so the viewer stays non-editable; Show runs on every call.
			m_frmMeFormRtfViwer.RichTextViewer.ReadOnly = False
			m_frmMeFormRtfViwer.RichTextViewer.Rtf = sRTFText
			m_frmMeFormRtfViwer.RichTextViewer.ReadOnly = True
			m_frmMeFormRtfViwer.Show()
		Catch exLog As LogSavedException
			Throw exLog
		Catch Err As Exception
			LogClient.SaveErrorInRemoteLogFile(Err)
			Throw New LogSavedException
		End Try
	End Sub

   Public Sub AbrirFichero()
     Try
       Dim openfile As OpenFileDialog = New OpenFileDialog()
       openfile.RestoreDirectory = True
       openfile.Filter = "Formato rico de texto (*.rtf)|*.rtf|Todos los archivos (*.*)|*.*"
       ' If the dialog is cancelled, the current content is left unchanged.
       If openfile.ShowDialog() = DialogResult.OK Then
         Dim archivoSteam As FileStream = New FileStream(openfile.FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
         Dim archivoLectura As StreamReader = New StreamReader(archivoSteam)
         Try
           ' The whole file is read as text with the reader's default encoding and assigned to
           ' Rtf. If the file is not valid RTF, the setter throws, and the error is logged and
           ' rethrown below.
           Dim texto As String = archivoLectura.ReadToEnd()
           m_frmMeFormRtfViwer.RichTextViewer.Rtf = texto
           m_frmMeFormRtfViwer.RichTextViewer.ReadOnly = True
         Finally
           ' Closing the reader also closes the FileStream beneath it, even when loading fails.
           archivoLectura.Close()
         End Try
       End If
     Catch exLog As LogSavedException
       Throw exLog
     Catch Err As Exception
       LogClient.SaveErrorInRemoteLogFile(Err)
       Throw New LogSavedException
     End Try
   End Sub
	
	#End Region
End Class

#End Region
