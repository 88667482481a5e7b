' A Windows form for linking a case file to related case files. Its handlers only forward work to
' a FormExpedientesRelacionadosCode helper: form load, list selection, language change, the
' Add/Delete/Go-to context menu and the Add button. The helper receives this form in its
' constructor and raises FormShow back to it. Each handler catches errors the same way: a
' LogSavedException shows the default error plus its message, and any other exception is sent to
' the remote log before the default error is shown.
Option Strict Off
Option Explicit On

#Region " Imports "

Imports Generic
Imports Generic.Log
Imports Gui.Forms
Imports Generic.Resources

#End Region


Partial Public Class FormExpedientesRelacionados
	Inherits Gui.Forms.WinForm
	Implements IResourceKeys, IContextMenuProvider

#Region " Miembros privados y variables "
	
	''' <summary>
	''' Stays 0 when the parameterless constructor is used, as do the two code fields below (left
	''' Nothing).
	''' </summary>
	Friend m_iIdExpediente As Integer
       Private m_sCodigoExpediente As String
       Private m_sCodigoExpedienteArchivo As String
       ''' <summary>
       ''' Declared WithEvents so the FormShow handler below is attached automatically once
       ''' CommonInit assigns the helper.
       ''' </summary>
       Private WithEvents m_oMeFormExpedientesRelacionadosCode As FormExpedientesRelacionadosCode
#End Region
#Region " Propiedades "

       Friend ReadOnly Property IdExpediente() As Integer
           Get
               Return Me.m_iIdExpediente
           End Get
       End Property

       Friend ReadOnly Property CodigoExpediente() As String
           Get
               Return Me.m_sCodigoExpediente
           End Get
       End Property

       Friend ReadOnly Property CodigoExpedienteArchivo() As String
           Get
               Return Me.m_sCodigoExpedienteArchivo
           End Get
       End Property
#End Region
#Region " Constructores "

       Public Sub New()
           MyBase.New()

           'El Diseñador de Windows Forms requiere esta llamada.
           InitializeComponent()

           Me.CommonInit()

       End Sub

       ''' <summary>
       ''' The three values are stored before InitializeComponent and CommonInit, so the properties
       ''' already return them when the helper is built with a reference to this form.
       ''' </summary>
       Public Sub New(ByVal iIdExpediente As Integer, ByVal sCodigo As String, ByVal sCodigoArchivo As String)
           MyBase.New()
           Me.m_iIdExpediente = iIdExpediente
           Me.m_sCodigoExpediente = sCodigo
           Me.m_sCodigoExpedienteArchivo = sCodigoArchivo

           'El Diseñador de Windows Forms requiere esta llamada.
           InitializeComponent()

           Me.CommonInit()
       End Sub

       ''' <summary>
       ''' This runs after InitializeComponent because SetResourceKeys touches designer controls,
       ''' which would be Nothing earlier. The helper is created last, once the menu and resource
       ''' keys exist.
       ''' </summary>
       Private Sub CommonInit()
           Me.SetResourceKeys()
           Me.InitWXPContextMenu()

           Me.m_oMeFormExpedientesRelacionadosCode = New FormExpedientesRelacionadosCode(Me)
       End Sub

#End Region
	
#Region " Interfaz IResourceKeys "
	
	''' <summary>
	''' The Accept button uses the TextAnadir key and the Cancel button uses TextFinalizar, which
	''' matches their handlers: one adds a relation and the other closes the form.
	''' </summary>
	Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
		Me.ResourceKeyForText = "TextExpedientesRelacionados"
		Me.WinLabelExpediente.ResourceKeyForText = "TextExpediente"
		Me.WinLabelExpRelacionado.ResourceKeyForText = "TextExpedienteRelacionado"
		Me.WinLabelTipoRelacion.ResourceKeyForText = "textTipoRelacion"
		Me.WinLabelObservaciones.ResourceKeyForText = "textObservaciones"
		Me.WinButtonAceptar.ResourceKeyForText = "TextAnadir"
		Me.WinButtonCancelar.ResourceKeyForText = "TextFinalizar"
	End Sub
	
#End Region
	
#Region " Context menu y toolbar "
	
	''' <summary>
	''' Filled by InitWXPContextMenu and exposed to callers through WinContextMenu.
	''' </summary>
	Friend m_WXPcontextMenu As WinXPContextMenuGroup
	
	''' <summary>
	''' Returns Nothing if InitWXPContextMenu failed before the group was created.
	''' </summary>
	Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
		Get
			Return m_WXPcontextMenu
		End Get
	End Property
	
	''' <summary>
	''' Builds one menu with three items, each bound to a handler that forwards to the helper. Any
	''' failure is caught here, so construction continues even if the menu is missing or only partly
	''' filled.
	''' </summary>
	Private Sub InitWXPContextMenu()
		Try
			Me.m_WXPcontextMenu = New WinXPContextMenuGroup()
			Dim oWXPcontextMenu As New WinXPContextMenu()
			
			oWXPcontextMenu.ResourceKeyForText = "TextExpediente"
			
			oWXPcontextMenu.AddMenuItem("TextAnadir", New EventHandler(AddressOf Me.MenuAnadir))
			oWXPcontextMenu.AddMenuItem("TextEliminar", New EventHandler(AddressOf Me.MenuEliminar))
			oWXPcontextMenu.AddMenuItem("TextIrAFicha", New EventHandler(AddressOf Me.MenuIrAFicha))
			
			Me.m_WXPcontextMenu.AddContextMenu(oWXPcontextMenu)
			
		Catch ex As LogSavedException
			' Unlike the other handlers in this form, this branch does not pass ex.Message to the
			' error dialog.
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub
	
	''' <summary>
	''' Forwards the helper's FormShow request to the base form's OnFormShow, passing along the form
	''' to show and the children flag.
	''' </summary>
	Private Sub m_oMeFormExpedienteRelacionados_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormExpedientesRelacionadosCode.FormShow
		Try
			Me.OnFormShow(frm, bTieneHijos)
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub
#End Region

	Private Sub FormExpedientesRelacionados_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.FormExpedientesRelacionados_Load()
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub
	
	''' <summary>
	''' The base class updates its own resources first, then the helper refreshes whatever text it
	''' manages.
	''' </summary>
	Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
		Try
			MyBase.ChangeLanguage(oMultiLanguage)
			Me.m_oMeFormExpedientesRelacionadosCode.ChangeLanguage()
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	''' <summary>
	''' The helper reads the current selection itself, so no arguments are passed.
	''' </summary>
	Private Sub WinListViewExpedientes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewExpedientes.SelectedIndexChanged
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.WinListViewExpedientes_SelectedIndexChanged()

		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

#Region " Menú contextual "

	''' <summary>
	''' Runs the same helper operation as the Accept button.
	''' </summary>
	Private Sub MenuAnadir(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.Anadir()

		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub MenuEliminar(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.Eliminar()
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub MenuIrAFicha(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.IraFicha()

		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub
	
#End Region

	''' <summary>
	''' Shares Anadir with the context menu, so both paths behave the same.
	''' </summary>
	Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
		Try
			Me.m_oMeFormExpedientesRelacionadosCode.Anadir()
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	''' <summary>
	''' This handler is attached to WinButtonCancelar, despite its name. Dispose is called right
	''' after Close, so the form cannot be shown again after this button is used.
	''' </summary>
	Private Sub WinButtonFinalizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
		Try
			Me.Close()
			Me.Dispose()
			
		Catch ex As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
			
		Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

End Class
