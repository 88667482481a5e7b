' Shows a dialog that lists certificates in a list view and lets the user pick one. Nearly all of
' its work goes to a FormCertificadosClienteCode helper, which each constructor builds from Me
' only after the controls and resource keys are ready. Every event handler forwards to that helper
' inside the same error pattern, so no exception leaves a handler. The chosen certificate, its
' entity and its flags sit in Friend fields that callers read back through read-only properties.
' Cancel and Accept both end in Close, so the helper's stop and cleanup calls in FormClosed run
' however the window closes.
Imports System
Imports Syncfusion
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms

Imports Gui
Imports Gui.Forms

Imports Generic.Resources

Imports Generic.Log.Client
Imports Generic.UtilityForms.Dialogos

Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' Clase mostrar los certificados compatibles con soltevan, primera lista los de TORTAFEN, segunda lista los del DNIe
''' </summary>
''' <remarks></remarks>
Public Class FormCertificadosCliente
       Inherits WinForm
       Implements Generic.Resources.IResourceKeys

       ''' <summary>
       ''' This class never assigns m_oCert, m_iEntidadCertificadora, m_iIdEntidad or
       ''' m_bCertificadoEstaEnToken. Any value other than Nothing, zero or False must therefore
       ''' come from other code in the assembly, which Friend access permits. Until then Certificado
       ''' is Nothing and NifEnCertificado returns "".
       ''' </summary>
       Friend m_oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

       Friend m_iEntidadCertificadora As TiposEntidadesCertificadorasReconocidas
       Friend m_iIdEntidad As Integer
       ''' <summary>
       ''' False by default. Only the parameterless constructor turns it on, and every other
       ''' overload keeps False unless the MostrarSinFiltrar setter is used.
       ''' </summary>
       Friend m_bMostrarSinFiltrar As Boolean = False
       Friend m_bCertificadoEstaEnToken As Boolean

       ''' <summary>
       ''' Certificado que ha seleccionado el usuario
       ''' </summary>
       Public ReadOnly Property Certificado() As Security.Cryptography.X509Certificates.X509Certificate2
           Get
               Return m_oCert
           End Get
       End Property
       Public ReadOnly Property EntidadCertificadora() As TiposEntidadesCertificadorasReconocidas
           Get
               Return m_iEntidadCertificadora
           End Get
       End Property
       ''' <summary>
       ''' NIF of the chosen certificate: the SERIALNUMBER part of its subject, or "" when there is
       ''' no certificate or the subject carries none.
       ''' </summary>
       Public ReadOnly Property NifEnCertificado() As String
           Get
               If m_oCert Is Nothing Then Return ""
               ' The subject is split on commas and each part is trimmed before testing. For a
               ' subject "CN=ANA, SERIALNUMBER=ABC123, C=ES", the second part "
               ' SERIALNUMBER=ABC123" becomes "SERIALNUMBER=ABC123", which matches, so "ABC123" is
               ' returned.
               For Each sParte As String In m_oCert.Subject.Split(","c)
                   sParte = sParte.Trim()
                   ' 13 is the length of "SERIALNUMBER=", so Substring keeps only the value. The
                   ' first matching part wins. Because the match ignores case, "serialNumber=" is
                   ' accepted too.
                   If sParte.StartsWith("SERIALNUMBER=", StringComparison.OrdinalIgnoreCase) Then Return sParte.Substring(13)
               Next
               Return ""
           End Get
       End Property
       Public ReadOnly Property IdEntidad() As Integer
           Get
               Return m_iIdEntidad
           End Get
       End Property

       ''' <summary>
       ''' Write-only, so callers can set the filter choice but never read it back. The value lands
       ''' in m_bMostrarSinFiltrar, overriding whatever the chosen constructor left there.
       ''' </summary>
       Public WriteOnly Property MostrarSinFiltrar() As Boolean
           Set(ByVal Value As Boolean)
               m_bMostrarSinFiltrar = Value
           End Set
       End Property

       Public ReadOnly Property CertificadoEstaEnToken() As Boolean
           Get
               Return m_bCertificadoEstaEnToken
           End Get
       End Property

       ''' <summary>
       ''' Reads and writes the group box caption directly, with no resource lookup. A caller can
       ''' replace the title that the resource key would otherwise give.
       ''' </summary>
       Public Property TextoTituloGroupBoxCertificados() As String
           Get
               Return grpSelCertificados.text
           End Get
           Set(ByVal Value As String)
               grpSelCertificados.text = Value

           End Set
       End Property

       ''' <summary>
	''' Global code variables
	''' </summary>
	''' <remarks></remarks>
	Private m_iCurrentLanguage As Integer

	''' <summary>
	''' One helper per form, created at the end of every constructor. Every handler below
	''' dereferences it without a Nothing check.
	''' </summary>
	Private WithEvents m_frmCertificadosClienteCode As FormCertificadosClienteCode

       ''' <summary>
       ''' Constructor
       ''' </summary>
       ''' <remarks></remarks>
       Public Sub New()
           MyBase.New()
           ' InitializeComponent must run first. SetResourceKeys and the helper both touch
           ' controls, which would be Nothing before this call.
           Me.InitializeComponent()

           Call Me.SetResourceKeys()
           ' Set after SetResourceKeys and before the helper is built. The helper, which receives
           ' Me, can therefore already see the unfiltered mode.
           m_bMostrarSinFiltrar = True
           Me.FormId = "Certificados cliente"

           'Modificado para el Sunagarrometro 05/04/2007
           Me.Text = ResourcesPool.GetString("TextCertificadosDisponibles")
           Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
           ' The helper gets only the form here. The other overloads differ only in the extra
           ' arguments they forward.
           Me.m_frmCertificadosClienteCode = New FormCertificadosClienteCode(Me)

       End Sub


       ''' <summary>
       ''' Constructor
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>    01/02/2011 El constructor se añadió para que al llamarlo desde Arquitectos pudiesemos coger el parámetro </history>
       Public Sub New(ByVal sNumeroSerie As String, ByVal sDNI As String)
           MyBase.New()
           Me.InitializeComponent()

           Call Me.SetResourceKeys()
           Me.FormId = "Certificados cliente"

           Me.Text = ResourcesPool.GetString("TextCertificadosDisponibles")
           Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
           ' The serial number and DNI strings are forwarded untouched to the helper. This form
           ' neither checks nor stores them.
           Me.m_frmCertificadosClienteCode = New FormCertificadosClienteCode(Me, sNumeroSerie, sDNI)

       End Sub

       Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
           MyBase.New()
           Me.InitializeComponent()

           Call Me.SetResourceKeys()

           Me.Text = ResourcesPool.GetString("TextCertificadosDisponibles")
           Me.FormId = "Certificados cliente"
           Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
           ' Unlike the parameterless overload, this one leaves m_bMostrarSinFiltrar at False.
           Me.m_frmCertificadosClienteCode = New FormCertificadosClienteCode(Me, iIdExpediente, iIdDocumento)
       End Sub


       ''' <summary>
       ''' Constructor
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>    01/02/2011 El constructor se añadió para que al llamarlo desde Arquitectos pudiesemos coger el parámetro </history>
       Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFunciones As DataTable, ByVal bNecesitaCumplirPoliticaFirma As Boolean, ByRef bExistePuedefirmar As Boolean)
           MyBase.New()
           Me.InitializeComponent()

           Call Me.SetResourceKeys()

           Me.Text = ResourcesPool.GetString("TextCertificadosDisponibles")
           Me.FormId = "Certificados cliente"
           Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage

           ' bExistePuedefirmar is ByRef here but is only forwarded. Whether the caller sees a
           ' changed value depends on how the helper's constructor declares that parameter.
           Me.m_frmCertificadosClienteCode = New FormCertificadosClienteCode(Me, iIdExpediente, iIdDocumento, dtFunciones, bNecesitaCumplirPoliticaFirma, bExistePuedefirmar)

       End Sub

       'utilizado a petición de una petición
       Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetAgentes As DataSet)
           MyBase.New()
           Me.InitializeComponent()

           Call Me.SetResourceKeys()

           Me.Text = ResourcesPool.GetString("TextCertificadosDisponibles")
           Me.FormId = "Certificados cliente"
           Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage

           ' The agents DataSet goes straight to the helper. labelAgentes starts with the
           ' "TextVacio" key, so any agent text must be set later.
           Me.m_frmCertificadosClienteCode = New FormCertificadosClienteCode(Me, iIdExpediente, iIdDocumento, dSetAgentes)

       End Sub


       Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
           ' Controls given a ResourceKeyForText keep a key that the base framework resolves. The
           ' column captions below get a string resolved once here instead.
           Me.ResourceKeyForText = "TextCertificadosValidosSistema"

           ' Both labels start with the "TextVacio" key, so they carry no meaningful text until
           ' other code sets it.
           Me.labelPoliticaFirma.ResourceKeyForText = "TextVacio"
           Me.labelAgentes.ResourceKeyForText = "TextVacio"

           Me.LabelCertificados.ResourceKeyForText = "TextSeleccionCertificadosDisponibles"
           ' These captions are fixed strings taken from ResourcesPool when this runs. They
           ' reflect the language active at that moment rather than holding a key.
           Me.Nombre.Text = ResourcesPool.GetString("TextEmitidoPara")
           Me.CA.Text = ResourcesPool.GetString("TextAutoridadCertificadora")
           Me.SerialNumber.Text = ResourcesPool.GetString("TextNumeroSerie")
		Me.DNI.Text = ResourcesPool.GetString("TextColumnnif")
           Me.FechaFin.Text = ResourcesPool.GetString("TextFechaCaducidad")

           WinButtonAceptar.ResourceKeyForText = "TextAceptar"
           WinButtonCancelar.ResourceKeyForText = "TextCancelar"
           WinButtonRecargar.ResourceKeyForText = "TextRecargarCertificados"

           Me.grpSelCertificados.ResourceKeyForText = "TextSeleccionDeCertificados"
           Me.grpSelFuncion.ResourceKeyForText = "TextSeleccionFuncion"

           Me.picIconoFirma.ResourceKeyForImage = "iconobotonfirmar"
           Me.picHelp.ResourceKeyForImage = "imgHelp24"
           Me.picIconoAyudaCertNoTORTAFEN.ResourceKeyForImage = "imgHelp16"
	End Sub

	''' <summary>
	''' Change Language
	''' </summary>
	''' <remarks></remarks>
	Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
		Try
			' Overloads hides the base method for callers using this type. The body only adds
			' error handling around the base call.
			MyBase.ChangeLanguage(oMultiLanguage)
		Catch oEx As Generic.Log.LogSavedException
               ' A LogSavedException has already been logged, so only its message is shown. Any
               ' other exception is first written to the remote log, then reported with the
               ' default error text.
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try

	End Sub

       ''' <summary>
       ''' FormCertificadosClienteCode_Load
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>    08/10/2010 Modificado para que funcione correctamente</history>
       Private Sub FormCerificadosCliente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Try

               ' The helper does the actual loading. If it throws, the form still opens and the
               ' error is reported through the handler below.
               Me.m_frmCertificadosClienteCode.FormCertificadosClienteCode_Load()

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub


       ''' <summary>
       ''' Private Sub FormCerificadosCliente_FormClosed
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>    08/10/2010 Modificado para que funcione correctamente</history>
       Private Sub FormCerificadosCliente_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
           Try
               ' FormClosed fires on every close, including the window frame and the Close calls
               ' made by Cancel and Accept. That makes this the one place that is sure to stop the
               ' helper's work.
               Me.m_frmCertificadosClienteCode.PararHilo()
               Me.m_frmCertificadosClienteCode.EliminaProcesoRegistroCertsRunning()
           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Private Sub WinButtonCancelar_Click
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>  26/04/2010 Modificado para que funcione correctamente </history>
       Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
           Try

               ' Cancel runs the same two helper calls, and then Close raises FormClosed, which
               ' runs them again. Both calls must therefore cope with being repeated.
               Me.m_frmCertificadosClienteCode.PararHilo()
               Me.m_frmCertificadosClienteCode.EliminaProcesoRegistroCertsRunning()

               Me.Close()

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Private Sub WinButtonAceptar_Click 
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>  26/04/2010 Modificado para que funcione correctamente  </history>
       Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click

           Try
               ' The helper decides whether the selection is acceptable. On False the dialog stays
               ' open so the user can choose again, and an exception also leaves it open.
               If Me.m_frmCertificadosClienteCode.WinButtonAceptar_Click Then
                   Me.Close()
               End If

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Private Sub listViewCertificados_SelectedIndexChanged
       ''' </summary>
       ''' <remarks></remarks>
       ''' <history>  26/04/2010 Modificado para que funcione correctamente </history>
       Private Sub listViewCertificados_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listViewCertificados.SelectedIndexChanged
           Try
               Me.m_frmCertificadosClienteCode.listViewCertificados_SelectedIndexChanged()

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Private Sub listViewCertificados_KeyDown.
       ''' </summary>
       ''' <history>
       ''' 04/07/2007    Creado.
       ''' </history>
       ''' <remarks></remarks>
       Private Sub listViewCertificados_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewCertificados.KeyDown

           Try
               If e.KeyCode = Keys.Enter Then
                   ' Enter reuses the Accept path only when an item is selected. An empty list or
                   ' no selection makes Enter do nothing, and the Items.Count test is already
                   ' implied by SelectedItems.Count.
                   If Me.listViewCertificados.Items.Count > 0 AndAlso Me.listViewCertificados.SelectedItems.Count > 0 Then
                       Me.WinButtonAceptar_Click(sender, e)
                   End If
               End If
           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)

           End Try

       End Sub

       ''' <summary>
       ''' Private Sub listViewColegiados_KeyDown.
       ''' </summary>
       ''' <history>
       ''' 04/07/2007    Creado.
       ''' </history>
       ''' <remarks></remarks>
       Private Sub listViewColegiados_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

           ' Same Enter handling as the handler above, and it also acts on listViewCertificados.
           ' It has no Handles clause, so it runs only if attached with AddHandler.
           Try
               If e.KeyCode = Keys.Enter Then
                   If Me.listViewCertificados.Items.Count > 0 AndAlso Me.listViewCertificados.SelectedItems.Count > 0 Then
                       Me.WinButtonAceptar_Click(sender, e)
                   End If
               End If
           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Private Sub WinButtonRecargar_Click
       ''' </summary>
       ''' <remarks></remarks>
       Private Sub WinButtonRecargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonRecargar.Click
           Try
               ' True is passed to the helper's refresh. Errors raised there are reported without
               ' closing the dialog.
               Me.m_frmCertificadosClienteCode.RefrescarCertificados(True)

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       Private Sub picHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.Click

           Try
               ' The general help icon opens the Usuarios section, while
               ' picIconoAyudaCertNoTORTAFEN opens a separate section.
               Me.m_frmCertificadosClienteCode.picHelp_Click(ComponentesDeServidor.Constantes.SeccionesAyudaContextual.Usuarios)
           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

       ''' <summary>
       ''' picIconoAyudaCertNoTORTAFEN starts hidden, so this handler can fire only once something
       ''' makes the icon visible. It opens a different help section from picHelp.
       ''' </summary>
       Private Sub picIconoAyudaCertNoTORTAFEN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picIconoAyudaCertNoTORTAFEN.Click
           Try
               Me.m_frmCertificadosClienteCode.picHelp_Click(ComponentesDeServidor.Constantes.SeccionesAyudaContextual.CertificadosNoTORTAFEN)

           Catch oEx As Generic.Log.LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub
   End Class
