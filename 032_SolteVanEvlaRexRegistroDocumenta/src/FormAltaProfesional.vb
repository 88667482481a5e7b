Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades

''' <summary>
''' Registers a professional on a document of an expediente (Documentos_Profesionales) with the
''' professional's subtype, chosen among the types of professional (TIPOS_Profesionales, through the
''' cache, in the active language). The professional is the one given, or the one whose id is typed.
''' The Expediente and Documento components are the server parts it reads and writes through; the
''' opener names the document (IdExpediente, IdDocumento) and its kind (IsRedPrive, IsTipoBitacoraPrevia).
''' </summary>
Public Class FormAltaProfesional
    Inherits WinForm

    Private m_oExpediente As Expediente
    Private m_oDocumento As Documento
    Private m_oProfesional As IProfesional
    Private m_iEnvioCompleto As Integer

    Friend WithEvents textboxExpediente As WinTextBox
    Friend WithEvents textboxProfesional As WinTextBox
    Protected Friend WithEvents ComboSubTipo As WinComboBox
    Friend WithEvents buttonAceptar As WinButton
    Friend WithEvents buttonCancelar As WinButton

    ''' <summary>Registration of a professional on the document, whose id is typed.</summary>
    Public Sub New(ByVal Expediente As Expediente, ByVal EnvioCompleto As Integer)
        Me.New(Expediente, Nothing, New Documento())
        m_iEnvioCompleto = EnvioCompleto
    End Sub

    ''' <summary>Registration of the professional given on the document.</summary>
    Public Sub New(ByVal Expediente As Expediente, ByVal Profesional As IProfesional, ByVal Documento As Documento)
        MyBase.New()
        m_oExpediente = Expediente
        m_oProfesional = Profesional
        m_oDocumento = Documento

        textboxExpediente = New WinTextBox With {.Name = "textboxExpediente", .Location = New Point(16, 16), .Size = New Size(260, 24), .ReadOnly = True}
        textboxProfesional = New WinTextBox With {.Name = "textboxProfesional", .Location = New Point(16, 48), .Size = New Size(260, 24)}
        ComboSubTipo = New WinComboBox With {.Name = "ComboSubTipo", .Location = New Point(16, 80), .Size = New Size(260, 24), .DropDownStyle = ComboBoxStyle.DropDownList}
        buttonAceptar = New WinButton With {.Name = "buttonAceptar", .Location = New Point(96, 120), .Size = New Size(88, 28), .ResourceKeyForText = "TextAceptar"}
        buttonCancelar = New WinButton With {.Name = "buttonCancelar", .Location = New Point(188, 120), .Size = New Size(88, 28), .ResourceKeyForText = "TextCancelar"}
        Me.Controls.AddRange(New Control() {textboxExpediente, textboxProfesional, ComboSubTipo, buttonAceptar, buttonCancelar})
        Me.ClientSize = New Size(292, 164)
        Me.ResourceKeyForText = "TextAltaProfesional"
        If Not Profesional Is Nothing Then
            textboxProfesional.Text = CStr(Profesional.IdProfesional)
            textboxProfesional.ReadOnly = True
        End If
    End Sub

    ''' <summary>The expediente and document the professional is registered on.</summary>
    Public Property IdExpediente() As Integer
    Public Property IdDocumento() As Integer
    ''' <summary>The kind of the document: a red prive document, or a bitácora previa.</summary>
    Public Property IsRedPrive() As Boolean
    Public Property IsTipoBitacoraPrevia() As Boolean

    Public ReadOnly Property EnvioCompleto() As Integer
        Get
            Return m_iEnvioCompleto
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Try
            textboxExpediente.Text = m_oExpediente.DameExpedienteCodigo(IdExpediente) & "," & IdDocumento
            ObtenerSubTipos(m_oProfesional Is Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Lists the professional's subtypes (every type of professional); bRegistro: a professional not given yet.</summary>
    Protected Overridable Sub ObtenerSubTipos(ByVal bRegistro As Boolean)
        Dim dTable As DataTable = TiposProfesionales("")
        ComboSubTipo.DisplayMember = "Nombre"
        ComboSubTipo.ValueMember = "Id_Tipo_Profesional"
        ComboSubTipo.DataSource = dTable
    End Sub

    ''' <summary>The types of professional of a red prive document (TIPOS_Profesionales.Red_Prive).</summary>
    Protected Function ObtenerSubCategoriasRedPrive() As DataTable
        Return TiposProfesionales("Red_Prive = 1")
    End Function

    ''' <summary>The types of professional of a bitácora previa (TIPOS_Profesionales.Bitacora_Previa).</summary>
    Protected Function ObtenerSubCategoriasBitacoraPrevia() As DataTable
        Return TiposProfesionales("Bitacora_Previa = 1")
    End Function

    Private Shared Function TiposProfesionales(ByVal sFiltro As String) As DataTable
        Return New CacheBDCliente().DameTablaEnIdioma(New DataSet, "TIPOS_Profesionales", "Id_Tipo_Profesional", ResourcesPool.ActualLanguage, sFiltro)
    End Function

    ''' <summary>Registers the professional on the document with the chosen subtype, and closes.</summary>
    Private Sub buttonAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonAceptar.Click
        Try
            Dim iIdProfesional As Integer = If(m_oProfesional Is Nothing, CInt(textboxProfesional.Text), m_oProfesional.IdProfesional)
            m_oDocumento.InsertarProfesionalDeDocumento(Nothing, IdExpediente, IdDocumento, iIdProfesional, CInt(ComboSubTipo.SelectedValue), 0, 0, "", New Object() {EstadoDeUsuario.UsuarioConectado})
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancelar.Click
        Me.Close()
    End Sub

End Class
