' Shows a bitmap in a picture box, passing load and close handling to a FormFotoCode helper built
' from the same bitmap and dimensions. The optional signature flag switches to a fixed layout with
' its own title. Both event handlers forward to the helper and turn any exception into an error
' dialog, and SetResourceKeys supplies the resource keys for the form and button texts.
Imports Generic.Resources
Imports Gui.Forms


Public Class FormFoto
    Inherits WinForm
    Implements IResourceKeys
    Private m_bitmapFotoColegiado As Bitmap
    Private m_iDimensionX As Integer
    Private m_iDimensionY As Integer

    Private m_oFormFotoColegiadoCode As FormFotoCode
    Sub New(ByVal bitmapFotoColegiado As Bitmap, _
            ByVal iDimensionX As Integer, _
            ByVal iDimensionY As Integer, _
            Optional ByVal esFirma As Boolean = False)

        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        m_bitmapFotoColegiado = bitmapFotoColegiado
        m_iDimensionX = iDimensionX
        m_iDimensionY = iDimensionY

        ' The helper must exist before Load fires, because the Load handler calls it straight
        ' away.
        m_oFormFotoColegiadoCode = New FormFotoCode(Me, bitmapFotoColegiado, iDimensionX, iDimensionY)


        ' Equal minimum and maximum sizes lock the form at 482x291, so the size the helper sets on
        ' load is clamped back to this.
        If esFirma = True Then
            Me.MaximumSize = New Size(482, 291)
            Me.MinimumSize = New Size(482, 291)
            Me.WBCerrar.Location = New Point(196, 228)
            Me.Text = ResourcesPool.GetString("TextFirma")
        End If
    End Sub

#Region "Handlers del formulario"
    Private Sub FormFoto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                      Handles MyBase.Load
        Try
            Me.m_oFormFotoColegiadoCode.FormFotoColegiado_Load()
        Catch oLogSavedException As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WBCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                               Handles WBCerrar.Click
        Try
            Me.m_oFormFotoColegiadoCode.WBCerrar_Click()
        Catch oLogSavedException As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextFormFoto"
        Me.WBCerrar.ResourceKeyForText = "TextSalir"
    End Sub

End Class
