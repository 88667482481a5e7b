''' <summary>
''' Changes an entity's NIF. The dialog shows the current NIF, which is locked when one was passed
''' in, and takes a new NIF and a registration date. It applies the change through the server-side
''' Entidad component. The form holds the state (current NIF, entity id) and the controls, while
''' FormCambioNifCode holds a reference back to the form and does the loading, validation and
''' saving. Both event handlers hand off to that helper and show an error for LogSavedException,
''' logging any other exception remotely first.
''' </summary>
Public Class FormCambioNif
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' The helper is created in a field initializer, before InitializeComponent runs, so its
    ''' constructor must only store the form reference and not touch controls.
    ''' </summary>
    Private m_frmCambioNifCode As New FormCambioNifCode(Me)
    Private m_sNIF As String
    ''' <summary>
    ''' Friend so the helper can pass it to CambioNIF; it stays 0 unless the two-argument
    ''' constructor is used.
    ''' </summary>
    Friend m_iIdEntidad As Integer

    'Constructores del formulario
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        SetResourceKeys()
    End Sub

    Public Sub New(ByVal sNIF As String)
        MyBase.New()
        InitializeComponent()
        SetResourceKeys()
        m_sNIF = sNIF
    End Sub

    Public Sub New(ByVal iIdEntidad As Integer, ByVal sNIF As String)
        MyBase.New()
        InitializeComponent()
        SetResourceKeys()
        m_iIdEntidad = iIdEntidad
        m_sNIF = sNIF
    End Sub

    ''' <summary>
    ''' Returns the constructor's NIF until a save succeeds, then the new NIF as typed.
    ''' </summary>
    Public ReadOnly Property NIF() As String
        Get
            NIF = m_sNIF
        End Get
    End Property

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextCambioNif"
        Me.WinLabelNif.ResourceKeyForText = "TextNif"
        Me.WinLabelNuevoNif.ResourceKeyForText = "TextNuevoNif"
        Me.WinLabelFechaAlta.ResourceKeyForText = "TextFechaAlta"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
    End Sub


    ''Llamada al cargar el formulario
    Private Sub FormCambioNif_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_frmCambioNifCode.Form_Load()
        Catch LogSavedEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, LogSavedEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''Modificacion del NIF
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click

        Try
            'Se valida que se puedan modificar los datos
            m_frmCambioNifCode.Aceptar()
            ' This runs only when Aceptar saved the change and set DialogResult to OK.
            If Me.DialogResult = DialogResult.OK Then
                ' This stores the raw textbox text, while the value sent to CambioNIF was trimmed.
                m_sNIF = Me.WinTextBoxNuevoNif.Text
            End If
        Catch LogSavedEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, LogSavedEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

End Class

Public Class FormCambioNifCode

    Private m_frmCambioNif As FormCambioNif

    Public Sub New(ByRef frmCambioNif As FormCambioNif)
        Try
            m_frmCambioNif = frmCambioNif
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' A non-empty NIF is copied into the current-NIF box and that box is disabled, so only the new
    ''' NIF can be typed; VB compares Nothing equal to "", so the parameterless constructor leaves
    ''' the box editable.
    ''' </summary>
    Friend Sub Form_Load()

        Try

            If m_frmCambioNif.NIF <> "" Then
                m_frmCambioNif.WinTextBoxNif.Text = m_frmCambioNif.NIF
                m_frmCambioNif.WinTextBoxNif.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            ' LogSavedException is rethrown as is because it was already logged; any other
            ' exception is logged remotely and replaced by a new LogSavedException, which the
            ' form's handlers turn into a message.
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Sub


    ''Obtenemos el nuevo nif y actualizamos los datos
    Friend Sub Aceptar()

        Try

            ' Checks run in order: required fields, then the current NIF must exist, then the new
            ' NIF must not. For example, if old "A" exists and new "B" also exists, only
            ' TextNuevoNifExiste is shown, nothing is saved and DialogResult is left unset.
            If ComprobarCamposObligatorios() = True Then

                Dim oEntidad As New ComponentesDeServidor.Entidad
                If oEntidad.ExisteNIF(m_frmCambioNif.WinTextBoxNif.Text.Trim) = True Then
                    If oEntidad.ExisteNIF(m_frmCambioNif.WinTextBoxNuevoNif.Text.Trim) = False Then
                        ' Sends the entity id, both trimmed NIFs, the picker's date and the
                        ' connected user state.
                        oEntidad.CambioNIF(m_frmCambioNif.m_iIdEntidad, m_frmCambioNif.WinTextBoxNif.Text.Trim, m_frmCambioNif.WinTextBoxNuevoNif.Text.Trim, m_frmCambioNif.WinDateTimePickerFAlta.Value, EstadoDeUsuario.UsuarioConectado)
                        ' DialogResult is set before Close so the click handler can tell a save
                        ' from a rejected attempt.
                        m_frmCambioNif.DialogResult = DialogResult.OK
                        m_frmCambioNif.Close()
                    Else
                        'Ya existe el nif, no se puede cambiar
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNuevoNifExiste"))
                        Exit Sub
                    End If
                Else
                    'No existe el nif que se quiere cambiar
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNoExisteNif"))
                    Exit Sub
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Sub

    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            ComprobarCamposObligatorios = True
            ' The first failing check decides the result: a blank or whitespace-only new NIF moves
            ' focus back to its box, and a date compared with Now, time of day included, fails
            ' when it lies even minutes ahead.
            If m_frmCambioNif.WinTextBoxNuevoNif.Text.Trim = "" Then
                ComprobarCamposObligatorios = False
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
                m_frmCambioNif.WinTextBoxNuevoNif.Focus()
            ElseIf m_frmCambioNif.WinDateTimePickerFAlta.Value > Now Then
                ComprobarCamposObligatorios = False
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFechaAltaMenor"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

End Class
