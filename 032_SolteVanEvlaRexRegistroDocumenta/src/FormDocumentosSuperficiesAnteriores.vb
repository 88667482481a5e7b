Imports Gui.Forms

''' <summary>
''' Imports the surfaces of earlier documents (of the expediente and of its antecedent) into the
''' current one: the technical data screens open it from "Importar superficies" and refresh their
''' surfaces when it closes with OK. It lists the documents DatosTecnicos.dSetGetDocumentosSuperficiesAnteriores
''' returns (those with technical-supervision surfaces when bSuperficiesSupervisionTecnica, those with
''' baremación surfaces otherwise); Aceptar copies the surfaces of the ticked ones with
''' Documento.CopiarSuperficies, adding them to the ones the document has.
''' </summary>
Public Class FormDocumentosSuperficiesAnteriores
    Inherits WinForm

    Private Const TABLA_SUPERFICIES_SUPERVISION_TECNICA As String = "Superficies_Nuevo_Baremo"
    Private Const COLUMNA_IMPORTAR As String = "Importar"

    Friend WithEvents GridDocumentos As DataGridView
    Friend WithEvents ButtonAceptar As WinButton
    Friend WithEvents ButtonCancelar As WinButton

    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_bSuperficiesSupervisionTecnica As Boolean
    Private m_dTableDocumentos As DataTable

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpedienteCodigo As String, ByVal bSuperficiesSupervisionTecnica As Boolean)
        MyBase.New()
        m_iIdExpediente = iIdExpediente
        m_iIdDocumento = iIdDocumento
        m_bSuperficiesSupervisionTecnica = bSuperficiesSupervisionTecnica

        Me.GridDocumentos = New DataGridView
        Me.ButtonAceptar = New WinButton
        Me.ButtonCancelar = New WinButton
        Me.SuspendLayout()
        Me.GridDocumentos.Location = New Point(12, 12)
        Me.GridDocumentos.Size = New Size(560, 260)
        Me.GridDocumentos.AllowUserToAddRows = False
        Me.GridDocumentos.AllowUserToDeleteRows = False
        Me.GridDocumentos.RowHeadersVisible = False
        Me.ButtonAceptar.Location = New Point(392, 284)
        Me.ButtonAceptar.Size = New Size(86, 26)
        Me.ButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.ButtonCancelar.Location = New Point(486, 284)
        Me.ButtonCancelar.Size = New Size(86, 26)
        Me.ButtonCancelar.ResourceKeyForText = "TextCancelar"
        Me.ButtonCancelar.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Me.GridDocumentos, Me.ButtonAceptar, Me.ButtonCancelar})
        Me.CancelButton = Me.ButtonCancelar
        Me.ClientSize = New Size(584, 322)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ResourceKeyForText = "TextImportarSuperficies"
        Me.Text = sExpedienteCodigo
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The earlier documents, each with the Importar check the user ticks.</summary>
    Public ReadOnly Property DocumentosAnteriores() As DataTable
        Get
            Return m_dTableDocumentos
        End Get
    End Property

    Private Sub FormDocumentosSuperficiesAnteriores_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            CargarDocumentos()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the earlier documents once; a document listed twice (several surface rows) is shown once.
    ''' </summary>
    Friend Sub CargarDocumentos()
        Dim dSet As DataSet
        Dim sTabla As String

        dSet = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos().dSetGetDocumentosSuperficiesAnteriores(m_iIdExpediente, m_iIdDocumento)
        sTabla = If(m_bSuperficiesSupervisionTecnica, TABLA_SUPERFICIES_SUPERVISION_TECNICA, ComponentesDeServidor.RegistroDocumental.DatosTecnicos.DOCUMENTOS_SUPERFICIES_ANTERIORES)
        If dSet.Tables.Contains(sTabla) Then
            m_dTableDocumentos = New DataView(dSet.Tables(sTabla)).ToTable(True, "Id_Expediente", "Expediente_Codigo", "Id_Documento", "Titulo")
        Else
            m_dTableDocumentos = New DataTable
        End If
        m_dTableDocumentos.Columns.Add(COLUMNA_IMPORTAR, GetType(Boolean)).DefaultValue = False
        For Each dRow As DataRow In m_dTableDocumentos.Rows
            dRow(COLUMNA_IMPORTAR) = False
        Next
        Me.GridDocumentos.DataSource = m_dTableDocumentos
        For Each oColumna As DataGridViewColumn In Me.GridDocumentos.Columns
            oColumna.ReadOnly = (oColumna.Name <> COLUMNA_IMPORTAR)
        Next
        If Me.GridDocumentos.Columns.Contains("Id_Expediente") Then Me.GridDocumentos.Columns("Id_Expediente").Visible = False
    End Sub

    ''' <summary>
    ''' The (Id_Expediente, Id_Documento) pairs of the ticked documents, as CopiarSuperficies takes them.
    ''' </summary>
    Friend Function DocumentosSeleccionados() As ArrayList
        Dim alDocumentos As New ArrayList
        If m_dTableDocumentos IsNot Nothing Then
            For Each dRow As DataRow In m_dTableDocumentos.Rows
                If CBool(dRow(COLUMNA_IMPORTAR)) Then
                    alDocumentos.Add(New Object() {CInt(dRow("Id_Expediente")), CInt(dRow("Id_Documento"))})
                End If
            Next
        End If
        Return alDocumentos
    End Function

    Private Sub ButtonAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAceptar.Click
        Dim alDocumentos As ArrayList
        Try
            Me.GridDocumentos.EndEdit()
            alDocumentos = DocumentosSeleccionados()
            ' Nothing ticked: nothing is copied and the screen stays open.
            If alDocumentos.Count = 0 Then Exit Sub

            Me.Cursor = Cursors.WaitCursor
            Call New ComponentesDeServidor.RegistroDocumental.Documento().CopiarSuperficies(m_iIdExpediente, m_iIdDocumento, alDocumentos, True, False, New Object() {EstadoDeUsuario.UsuarioConectado})
            Me.DialogResult = DialogResult.OK
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
