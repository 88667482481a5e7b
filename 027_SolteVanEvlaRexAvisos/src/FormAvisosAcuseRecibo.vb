' Holds the identifiers of a notice, entity, case file and document, plus an acknowledgement
' state, for a WinForms dialog whose work is done by a companion FormAvisosAcuseReciboCode object.
' The constructor stores the values, assigns resource keys, builds a translated title and then
' creates the companion, passing the form itself. Load and the upload, save, delete and view
' buttons each forward to one companion method inside the same two-tier error handling. The type
' combo box is the only event with logic of its own: it sets the notification checkbox.
Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports SolteVan.EvlaRex

Public Class FormAvisosAcuseRecibo
#Region "Propiedades"
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Stays Nothing until the last line of the constructor, so every handler below relies on the
    ''' constructor having finished first.
    ''' </summary>
    Friend WithEvents m_frmFormCode As Avisos.FormAvisosAcuseReciboCode

    Private m_iIdAviso As Integer
    Private m_iIdEntidad As Integer
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_sAcuse As String

#End Region

#Region "Metodos Públicos"

    ''' <summary>
    ''' These read-only properties are declared As String but return Integer fields, so Visual Basic
    ''' converts them implicitly; an id of 42 is read as "42".
    ''' </summary>
    Public ReadOnly Property iIdAviso() As String
        Get
            Return m_iIdAviso
        End Get
    End Property

    Public ReadOnly Property iIdEntidad() As String
        Get
            Return m_iIdEntidad
        End Get
    End Property

    Public ReadOnly Property iIdExpediente() As String
        Get
            Return m_iIdExpediente
        End Get
    End Property
    Public ReadOnly Property iIdDocumento() As String
        Get
            Return m_iIdDocumento
        End Get
    End Property

    ''' <summary>
    ''' This is the only writable property; it starts with the sAcuse value passed to the
    ''' constructor and the setter replaces it.
    ''' </summary>
    Public Property sEstadoAcuseRecibo() As String
        Get
            Return m_sAcuse
        End Get
        Set(ByVal value As String)
            m_sAcuse = value
        End Set
    End Property
    ''' <summary>
    ''' The argument order (entity, notice, case file, document) differs from the field order, so
    ''' callers must pass the ids in this parameter sequence.
    ''' </summary>
    Public Sub New(ByVal iIdEntidad As Integer, ByVal iIdAviso As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sReferencia As String, ByVal sDestino As String, ByVal sSerie As String, ByVal sAcuse As String)

        ' Llamada necesaria para el Diseñador de formularios Windows.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().


        Me.m_iIdAviso = iIdAviso
        Me.m_iIdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento
        Me.m_iIdEntidad = iIdEntidad
        Me.m_sAcuse = sAcuse
        ' Keys are assigned before the title is read and before the companion exists, so the
        ' companion sees a form whose controls already carry their resource keys.
        SetResourceKeys()
        ' Title example: with reference "R1", destination "D" and series "S", the result is the
        ' translated text followed by " R1 D S". An empty series still leaves a trailing space.
        Me.Text = ResourcesPool.GetString("TextAcuseRecibo") + " " + sReferencia + " " + sDestino + " " + sSerie
        ' Created last so that, by the time Load fires, the companion can read every id and the
        ' state through the properties.
        m_frmFormCode = New FormAvisosAcuseReciboCode(Me)


    End Sub

#End Region

#Region " IResourceKeys "

    '****************************************************************************************************
    ' Set in this procedure all the ResourceKeys for controls and other visual elements
    ' that will be translated to the current language
    '****************************************************************************************************
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only resource keys are set here, not display text; ChangeLanguage calls this again
        ' before handing control to the base form.
        Try

            Me.WinLabelEstado.ResourceKeyForText = "TextEstadoAcuseRecibo"
            Me.WinLabelArchivo.ResourceKeyForText = "TextRutaAcuseRecibo"
            Me.btnSubirArchivos.ResourceKeyForText = "TextSubirArchivo"
            Me.btnEliminar.ResourceKeyForText = "TextEliminarArchivo"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.buttonAceptar.ResourceKeyForText = "TextGuardar"
            Me.grpArchivo.ResourceKeyForText = "TextCVEArchivo"
            Me.btnVerArchivo.ResourceKeyForText = "TextVerArchivo"
            Me.WinCheckBoxGenerarAvisoAlColegiado.ResourceKeyForText = "TextGenerarAvisoAcuseAlColegiado"

        Catch Exc As Generic.Log.LogSavedException
            ' This handling is repeated in every handler. An exception that has already been
            ' logged shows its own message, while any other exception is first saved to the remote
            ' log and then shown as a generic error.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '****************************************************************************************************
    ' Do not change this procedure except you really know what you're doing
    '****************************************************************************************************
    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Keys are refreshed before the base call, so the base implementation works with the
            ' current set of keys.
            Me.SetResourceKeys()

            MyBase.ChangeLanguage(oMultiLanguage)

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "Eventos"

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' All loading logic runs in the companion; this handler only adds the error handling.
            m_frmFormCode.Form_Load()

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub btnSubrArchivos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubirArchivos.Click
        Try
            m_frmFormCode.btnSubirArchivo_Click()
        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_frmFormCode.buttonAceptar_Click()

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub WinComboBoxTipoAcuse_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboBoxTipoAcuse.SelectedIndexChanged
        Try
            ' A null selection, which can occur before the list has a current item, leaves the
            ' checkbox exactly as it is.
            If Not WinComboBoxTipoAcuse.SelectedValue Is Nothing Then
                ' The box is checked only when the path box is editable and the value is Positivo
                ' or Negativo. Any other value, or a read-only path, unchecks it. Example: with
                ' WinTextBoxRuta.ReadOnly set to True, choosing Positivo still unchecks the box.
                ' Or evaluates both comparisons, unlike OrElse.
                If Not WinTextBoxRuta.ReadOnly AndAlso (WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Positivo Or WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Negativo) Then
                    WinCheckBoxGenerarAvisoAlColegiado.Checked = True
                Else
                    WinCheckBoxGenerarAvisoAlColegiado.Checked = False
                End If
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub WinCheckBoxGenerarAvisoAlColegiado_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxGenerarAvisoAlColegiado.CheckedChanged
        Try
        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click

        Try
            ' Deleting the file is left entirely to the companion.
            m_frmFormCode.buttonEliminar_Click()

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub
    Private Sub btnVerArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerArchivo.Click

        Try
            ' Opening the file for viewing is likewise left to the companion, wrapped in the same
            ' error reporting as the other buttons.
            m_frmFormCode.VerArchivo()


        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

End Class
