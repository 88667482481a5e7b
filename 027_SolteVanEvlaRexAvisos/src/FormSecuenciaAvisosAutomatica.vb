' Generates automatic notice sequences through a Windows form that hands all real work to a
' companion code object, created first in the constructor and given this form. The form assigns
' resource keys for its captions and builds a context menu whose two entries call the companion's
' generate and pending-notices methods. Load, language change and non-numeric input in the days
' box are also forwarded to the companion. Every handler uses the same guard: a LogSavedException
' shows its message under the default error, and any other exception is saved to the remote log
' before a generic error is shown.
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports Gui
Imports System.ComponentModel
Imports Generic.Resources

''' -----------------------------------------------------------------------------
''' <summary>
''' 	Definicion de la clase FormSecuenciaAvisosAutomatica.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class FormSecuenciaAvisosAutomatica
	Inherits WinForm
       Implements Generic.Resources.IResourceKeys, IContextMenuProvider

#Region "Controles y Variables"

	''' <summary>
	''' Declared WithEvents so that the FormShow event raised by the companion reaches
	''' m_oFormCode_FormShow below.
	''' </summary>
	Friend WithEvents m_FormSecuenciaAvisosAutomaticaCode As FormSecuenciaAvisosAutomaticaCode
	''' <summary>
	''' Built by InitWXPContextMenu in the constructor. Until that call it is Nothing, and so is the
	''' value WinContextMenu returns.
	''' </summary>
	Private m_WXPcontextMenu As WinXPContextMenuGroup

	Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements IContextMenuProvider.WinContextMenu
		Get
			Return m_WXPcontextMenu
		End Get
	End Property

	''' <summary>
	''' Builds a single menu captioned by the "TextAvisos" resource key. Each item pairs a resource
	''' key for its text with a handler on this form, so the menu only routes clicks and holds no
	''' logic of its own.
	''' </summary>
	Private Sub InitWXPContextMenu()

		m_WXPcontextMenu = New WinXPContextMenuGroup

		Dim iContextMenu As WinXPContextMenu

		iContextMenu = New WinXPContextMenu
		iContextMenu.ResourceKeyForText = "TextAvisos"
           ' Clicking this entry runs Generar, which calls the companion's GenerarAvisos.
           iContextMenu.AddMenuItem("TextGenerarAvisos", AddressOf Generar)
           iContextMenu.AddMenuItem("TextNombreFormularioAvisosPendientes", AddressOf AvisosPendientes)


		m_WXPcontextMenu.AddContextMenu(iContextMenu)

	End Sub

#End Region

#Region " Constructor "

	Sub New()
		MyBase.New()

		' Created before InitializeComponent and before the menu is built, so the companion
		' already exists when any handler that forwards to it can run.
		m_FormSecuenciaAvisosAutomaticaCode = New FormSecuenciaAvisosAutomaticaCode(Me)

		'El Diseñador de Windows Forms requiere esta llamada.
		InitializeComponent()

		'Establece el contexto del formulario para utilizarlo desde los ficheros resx
		' que contine los recursos para cada idioma.
		SetResourceKeys()

		'Se inicializa el menu contextual para que se pueda utilizar
		InitWXPContextMenu()

		'La propiedad FormId se usa para identificar los formularios que 
		' falsa apariciones en el menu WinXP.
		FormId = ResourcesPool.GetString("TextGenerarSecuenciaAvisos")

		'Titulo de la ventana
		Me.Text = ResourcesPool.GetString("TextGenerarSecuenciaAvisos")

	End Sub

#End Region

#Region " Funcionalidad del formulario"

	''' <summary>
	''' Any failure in the base display-mode change is caught here, so it is reported to the user
	''' and never propagates to the caller.
	''' </summary>
	Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
		Try
			MyBase.ChangeDisplayMode(iMode)
		Catch objLogSavedException As Generic.Log.LogSavedException
			Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objLogSavedException.Message)
		Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

       ''' <summary>
       ''' Assigns resource keys instead of literal texts, so each caption is looked up in the
       ''' per-language resources. A key missing from those resources affects only its own control.
       ''' </summary>
       Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

           Me.ResourceKeyForText = "TextGenerarSecuenciaAvisos"

           RadioPrimerAviso.ResourceKeyForText = "TextPrimerosAvisos"
           radioSegundoAviso.ResourceKeyForText = "TextSegundosAvisos"
           radioTercerAviso.ResourceKeyForText = "TextTercerosAvisos"
           WinRadioButtonColegiado.ResourceKeyForText = "TextColegiados"
           WinRadioButtonEncargante.ResourceKeyForText = "TextEncargantes"
           labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
           LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
           groupFechas.ResourceKeyForText = "TextIntervaloPlazos"
           groupTipoAvisos.ResourceKeyForText = "TextGenerar"
           labelPeriodo.ResourceKeyForText = "TextPeriodoGeneracionSecuenciaAvisos"

       End Sub

       ''' <summary>
       ''' The base class updates first and the companion second, so the companion's language
       ''' changes are applied after the form's own.
       ''' </summary>
       Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
           Try
               MyBase.ChangeLanguage(oMultiLanguage)
               m_FormSecuenciaAvisosAutomaticaCode.ChangeLanguage(oMultiLanguage)
           Catch objLogSavedException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objLogSavedException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Hands both the offending textbox and the message to the companion, which decides how to
       ''' report the bad input.
       ''' </summary>
       Private Sub textboxNumeroDias_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroDias.TextIsNotNumberException
           Try
               Me.m_FormSecuenciaAvisosAutomaticaCode.TextIsNotNumberException(textboxNumeroDias, sMessage)
           Catch objLogSavedException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objLogSavedException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub


#End Region

#Region " Manejo Formulario"

       ''' <summary>
       ''' Wraps the companion's Form_Load so that a failure during loading shows an error and does
       ''' not leave the load event unhandled.
       ''' </summary>
       Private Sub FormCobro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Try
               m_FormSecuenciaAvisosAutomaticaCode.Form_Load()
           Catch objLogSavedException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objLogSavedException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

#End Region

#Region " Mantenimiento"

       ''' <summary>
       ''' Here a BusinessException is taken to mean there is no data to generate notices from. It
       ''' is shown as a plain message, without logging or the error form.
       ''' </summary>
       Private Sub Generar(ByVal sender As Object, ByVal e As System.EventArgs)
           Try
               m_FormSecuenciaAvisosAutomaticaCode.GenerarAvisos()
           Catch objBusinessException As Generic.ServiceComponents.BusinessException
               Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
           Catch objLogSavedException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objLogSavedException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

       ''' <summary>
       ''' Unlike Generar, this handler has no BusinessException branch, so such an exception falls
       ''' into the general case and is logged remotely.
       ''' </summary>
       Private Sub AvisosPendientes(ByVal sender As Object, ByVal e As System.EventArgs)
           Try
               m_FormSecuenciaAvisosAutomaticaCode.AvisosPendientes()
           Catch objBusinessException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objBusinessException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

#End Region

       ''' <summary>
       ''' Relays the companion's request to show another form, together with its has-children flag,
       ''' to the inherited OnFormShow.
       ''' </summary>
       Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_FormSecuenciaAvisosAutomaticaCode.FormShow
           Try
               OnFormShow(frm, bTieneHijos)
           Catch objBusinessException As Generic.Log.LogSavedException
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, objBusinessException.Message)
           Catch objException As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
               Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

   End Class
