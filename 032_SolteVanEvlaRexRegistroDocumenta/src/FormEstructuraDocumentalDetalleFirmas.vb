' Shows the details of one signing certificate found in a file, lets a permitted user exclude that
' certificate from control, and asks the server for an OCSP check. The parameterized constructor
' stores every value in fields, and the Load handler copies them into the text boxes. Load then
' calls MostrarAuditoriaExclusion, which asks the server whether an exclusion already exists and
' locks the exclusion controls if so. The exclude button writes the exclusion and calls the same
' method again to refresh the screen, while the Validar button sends the certificate data to
' ComprobarOCSP.
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports Generic.Resources
Imports Gui
Imports Generic
Imports Generic.Log
Imports SolteVan.EvlaRex.Seguridad.Permisos

''' <summary>
''' ventana para ampliar información sobre cada firma
''' </summary>
''' <remarks></remarks>
Public Class FormEstructuraDocumentalDetalleFirmas
    Inherits WinForm
    Implements IResourceKeys

#Region "Campos"
    ''' <summary>
    ''' Together with m_sNumeroSerie, this is the key for reading an exclusion and for excluding a
    ''' single file.
    ''' </summary>
    Private m_iIdArchivo As Integer
    Private m_sExpedienteCodigo As String
    Private m_iIdDocumento As Integer
    Private m_sEntrega As String
    Private m_sArchivo As String
    Private m_sNif As String
    Private m_sCa As String
    Private m_sNumeroSerie As String
    Private m_sFechaDesde As String
    Private m_sFechaHasta As String
    Private m_sNombre As String
    ''' <summary>
    ''' This entry date is sent to the OCSP check and shown in its result message.
    ''' </summary>
    Private m_dFechaEntrada As Date
    ''' <summary>
    ''' Although it is named like a date, this is a String, and any non-empty value locks the
    ''' exclusion controls in MostrarAuditoriaExclusion.
    ''' </summary>
    Private m_dFechavisado As String
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Every field keeps its default value here (0 or Nothing), so Load fills empty boxes and the
    ''' server lookups receive those defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier otra inicialización después de la llamada a InitializeComponent().
        Me.SetResourceKeys()

    End Sub
    'constructor que acepta envia id del archivo.
    Public Sub New(ByVal iIdArchivo As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As String, ByVal sEntrega As String, ByVal dtFechaEntrada As Date, ByVal dtFechaVisado As String, ByVal sNif As String, ByVal sNombre As String, _
                   ByVal sCa As String, ByVal sNumeroSerie As String, ByVal sFechaDesde As String, ByVal sFechaHasta As String, ByVal sArchivo As String)
        ' InitializeComponent must run before SetResourceKeys, because SetResourceKeys writes to
        ' the controls it creates. iIdDocumento arrives as a String and is converted implicitly
        ' into the Integer field, so it must hold a number.
        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier otra inicialización después de la llamada a InitializeComponent().
        Me.SetResourceKeys()
        m_sNif = sNif
        m_sCa = sCa
        m_sNumeroSerie = sNumeroSerie
        m_sFechaDesde = sFechaDesde
        m_sFechaHasta = sFechaHasta
        m_sNombre = sNombre
        m_dFechaEntrada = dtFechaEntrada
        m_dFechavisado = dtFechaVisado
        m_sArchivo = sArchivo
        m_iIdArchivo = iIdArchivo
        m_sExpedienteCodigo = sExpedienteCodigo
        m_iIdDocumento = iIdDocumento
        m_sEntrega = sEntrega
    End Sub
#End Region

#Region "Métodos públicos"
    ''' <summary>
    ''' Here and in every handler below, a LogSavedException shows its own message, while any other
    ''' exception is first saved to the remote log and then reported with the generic error text.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Both constructors call this right after InitializeComponent. It sets resource keys first
        ' and then assigns the fixed Spanish captions directly.
        labelArchivo.ResourceKeyForText = "Textvacio"
        labelnumeroserie.ResourceKeyForText = "TextVacio"
        labelValidodesde.ResourceKeyForText = "TextVacio"
        labelValidoHasta.ResourceKeyForText = "TextVacio"
        labelEntidadCa.ResourceKeyForText = "TextVacio"
        labelnif.ResourceKeyForText = "Textvacio"
        labelEntidadCa.ResourceKeyForText = "textvacio"
        checkboxExcluir.ResourceKeyForText = "textvacio"
        chekboxTodos.ResourceKeyForText = "textvacio"
        buttonExcluir.ResourceKeyForText = "textvacio"
        buttonOscp.ResourceKeyForText = "Textvacio"

        labelFechaExclusionControl.Text = "textvacio"
        labelnumeroserie.Text = "Numero de serie:"
        buttonExcluir.Text = "Excluir de control"
        chekboxTodos.Text = "Revisados todos .pdf que presentan este certificado, aplicar para todo .pdf"
        labelValidodesde.Text = "Válido desde:"
        labelValidoHasta.Text = "Valido hasta:"
        labelNombreEnArchivo.Text = "Persona:"
        labelEntidadCa.Text = "Entidad CA:"
        labelnif.Text = "Nif:"
        checkboxExcluir.Text = "Realizadas verificacións oportunas que permiten excluir certificado de control en este .pdf"
        buttonOscp.Text = "Validar"
        labelFechaExclusionControl.Text = "Excluído de control:"
    End Sub
#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Al cargar formulario rellena los campos.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub FormEstructuraDocumentalDetalleFirmas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The audit controls start hidden, and MostrarAuditoriaExclusion makes them visible only
        ' when an exclusion date comes back.
        Try
            textboxFechaExclusionControl.Visible = False
            textboxUsuario.Visible = False
            labelFechaExclusionControl.Visible = False
            textboxNif.Text = m_sNif
            textboxEntidadCa.Text = m_sCa
            textboxNombreEnArchivo.Text = m_sNombre
            textboxNumeroSerie.Text = m_sNumeroSerie
            textboxValidoDesde.Text = m_sFechaDesde
            textboxValidoHasta.Text = m_sFechaHasta
            labelArchivo.Text = m_sArchivo
            ' This runs last so that its locking overrides the default enabled state of the
            ' controls. It reads the fields, not the text boxes.
            Me.MostrarAuditoriaExclusion()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The button is enabled only while the checkbox is ticked. When MostrarAuditoriaExclusion
    ''' ticks the box, this handler fires and enables the button, and that method then disables it
    ''' again on the following lines.
    ''' </summary>
    Private Sub checkboxValido_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxExcluir.CheckedChanged
        'Si se marca el checkbox nos activa el botón.
        buttonExcluir.Enabled = checkboxExcluir.Checked
    End Sub
    Private Sub MostrarAuditoriaExclusion()
        'Muestra la auditoría de eliminación del fichero, si se ha exlcuido con anterioridad. 
        Dim oEntidadEstructuraDocumenal As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            'obtenemos fecha y control que excluyo fila.
            textboxFechaExclusionControl.Text = oEntidadEstructuraDocumenal.DameFechaFinalInstanciasNuevasFirmas(m_iIdArchivo, m_sNumeroSerie)
            ' Both lookups use the file id and serial number. The first gives the exclusion date
            ' and the second gives the audit user text.
            textboxUsuario.Text = oEntidadEstructuraDocumenal.DameAuditoriaInstanciasNuevasFirmas(m_iIdArchivo, m_sNumeroSerie)
            ' An empty date means no exclusion exists. Any other text ticks and locks the
            ' checkbox, hides the apply-to-all option, disables the button and shows the audit
            ' fields.
            If textboxFechaExclusionControl.Text <> "" Then
                checkboxExcluir.Checked = True
                checkboxExcluir.Enabled = False
                chekboxTodos.Visible = False
                buttonExcluir.Enabled = False
                textboxFechaExclusionControl.Visible = True
                textboxUsuario.Visible = True
                labelFechaExclusionControl.Visible = True
            End If
            ' A visado value locks the same controls but does not tick the box or show the audit.
            ' For example, with an empty exclusion date and a visado value, the box stays unticked
            ' and disabled, and the button is disabled.
            If m_dFechavisado <> "" Then
                checkboxExcluir.Enabled = False
                chekboxTodos.Visible = False
                buttonExcluir.Enabled = False
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' The server entity is released here whether or not the lookups threw an exception.
            oEntidadEstructuraDocumenal = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Muestra auditoria de la exclusión cuano se haga.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonExcluir.Click
        'Actualiza fecha de exclusión, a hoy.
        Dim oEntidadEstructuraDocumenal As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            Dim iAfectados As Integer
            ' Either permission is enough. Or evaluates both permission checks before the result
            ' is tested.
            If PermisosUsuario.TienePermisosPara(Funcionalidades.GestorDocumental) Or PermisosUsuario.TienePermisosPara(Funcionalidades.AdministradorGlobal) Then
                If WinMsgForm.ShowQuestion("¿Está seguro de obviar este certificado en control?", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                    ' When the apply-to-all box is unticked, only this file is updated, keyed by
                    ' file id and serial number. When it is ticked, the overload keyed by
                    ' expediente code, document id, entrega and serial number is used instead.
                    If Not chekboxTodos.Checked Then
                        ' The connected user's state is passed in an object array together with
                        ' the keys.
                        iAfectados = oEntidadEstructuraDocumenal.ActualizarFechaFinalInstanciasNuevasFirmas(m_iIdArchivo, m_sNumeroSerie, New Object() {EstadoDeUsuario.UsuarioConectado})
                    Else
                        iAfectados = oEntidadEstructuraDocumenal.ActualizarFechaFinalInstanciasNuevasFirmas(m_sExpedienteCodigo, m_iIdDocumento, m_sEntrega, m_sNumeroSerie, New Object() {EstadoDeUsuario.UsuarioConectado})
                    End If

                    ' The returned row count is shown, and MostrarAuditoriaExclusion then runs
                    ' again, so a date that is now set locks the controls and shows who made the
                    ' exclusion.
                    WinMsgForm.ShowMsg(iAfectados.ToString + " afectados. Proceso realizado. ")

                    'Muestra auditoria de a exlcusión
                    Me.MostrarAuditoriaExclusion()
                End If
            Else
                ' Without either permission, nothing is written to the server.
                WinMsgForm.ShowMsg("Sin permisos adecuados para realizar operación.")
            End If

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Al pulsar sobre el botón, realizará la consulta de la fecha del resultado de comprobar el certificado en el ocsp, 
    ''' la diferencia entre uno y otro, es que en uno se pide la fecha de última comprobación,
    ''' y en otro te permite poner como parámetro la fecha de entrada por lo tanto, obtiene el estado 
    ''' en ese momento, y si es bueno, te devuelve los métodos de validación.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub buttonOscp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOscp.Click
        Dim oCertificadoRemoto As New ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
        Dim eTipoRespuestaOCSP As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Dim bResultadoValidado As Boolean
        Dim binaryFileSignatureRespuesta As Byte()
        Try
            ' The OCSP check receives the serial number, the CA, the valid-until text, the entry
            ' date and the NIF. bResultadoValidado is declared False here and is read after the
            ' call.
            eTipoRespuestaOCSP = oCertificadoRemoto.ComprobarOCSP(Me.m_sNumeroSerie, Me.m_sCa, Me.m_sFechaHasta, Me.m_dFechaEntrada, binaryFileSignatureRespuesta, bResultadoValidado, True, Me.m_sNif)
            ' The message has the form "<response name> en entrada: <entry date>", followed by "-
            ' Resultado validado" only when the flag is True.
            WinMsgForm.ShowMsg(eTipoRespuestaOCSP.ToString + _
                               " en entrada: " + _
                               m_dFechaEntrada.ToString + _
                               " " + _
                               IIf(bResultadoValidado, "- Resultado validado", ""))
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
