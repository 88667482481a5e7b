Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Public Class FormFirmasDocumento
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Holds the form's logic; it is created once in the constructor, and the event handlers below
    ''' only forward to it.
    ''' </summary>
    Private m_oMeFormCode As FormFirmasDocumentoCode
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        'Inicializa el componente.
        InitializeComponent()

        ' Any failure building the form is logged once and surfaces as LogSavedException, so
        ' callers never receive a half-built form.
        Try
            ''
            'si usamos objetos de recursos
            'llamar a SetResourceKeys desde el constructor
            ''
            SetResourceKeys()
            ''
            'inicializamos la capa logica del formulario
            ''
            m_oMeFormCode = New FormFirmasDocumentoCode(Me, iIdExpediente, iIdDocumento)

        Catch ex As LogSavedException
            ''
            'rethrow de todas las excepciones que ya han sido logadas.
            ''
            Throw ex
        Catch ex As Exception
            ''
            'low level
            '
            LogClient.SaveErrorInRemoteLogFile(ex)
            ''
            'Lanzamos una excepcion de log salvada para que el servidor
            'no vuelva a salvar la excepcion y asi poder evitar la perdida de eficiencia
            'producida por el hecho de tener que serializar al cliente multiples veces la excepcion
            ''
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Runs only after InitializeComponent, because it sets properties on the designer-created
    ''' controls.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            ' The title is looked up once here, while the labels and buttons receive only their
            ' resource keys.
            Me.Text = ResourcesPool.GetString("TextAutoriaFirmas")
            Me.LabelTituloFirmasColegiados.ResourceKeyForText = "TextDocumentacionFirmadaPorColegiados"
            Me.LabelFirmasGenerico.ResourceKeyForText = "TextDocumentacionFirmadaGenerica"
            Me.btnCerrar.ResourceKeyForText = "TextCerrar"
            Me.btnValidar.ResourceKeyForText = "TextValidarFirmas"

        Catch ex As LogSavedException
            ''
            'rethrow de todas las excepciones que ya han sido logadas.
            ''
            Throw ex
        Catch ex As Exception
            ''
            'low level
            ''
            LogClient.SaveErrorInRemoteLogFile(ex)
            ''
            'Lanzamos una excepcion de log salvada para que el servidor
            'no vuelva a salvar la excepcion y asi poder evitar la perdida de eficiencia
            'producida por el hecho de tener que serializar al cliente multiples veces la excepcion
            ''
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Form Load
    ''' </summary>
    Private Sub FormFirmasDocumento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' m_oMeFormCode is always set by the time Load runs, because the constructor throws if
            ' creating it fails.
            m_oMeFormCode.FormFirmasDocumentoCode_Load()
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            ' Other exceptions are logged remotely here and replaced by LogSavedException, so
            ' outer layers that see that type rethrow it without logging it again.
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub btnValidar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValidar.Click
        Try
            m_oMeFormCode.btnValidar_Click()
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Closing needs no call into the logic layer.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Try
            Me.Close()
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' CellFormatting fires for each cell as it is displayed, so this call runs many times per
    ''' repaint.
    ''' </summary>
    Private Sub GridFirmasGenerico_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles GridFirmasGenerico.CellFormatting
        Try
            m_oMeFormCode.GridFirmasGenerico_CellFormatting(sender, e)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub gridFirmasColegiados_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles gridFirmasColegiados.CellFormatting
        Try
            m_oMeFormCode.GridFirmasColegiados_CellFormatting(sender, e)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Handling DataError here stops the grid from showing its default error dialog.
    ''' </summary>
    Private Sub GridFirmasGenerico_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles GridFirmasGenerico.DataError
        Try
            m_oMeFormCode.GridFirmasGenerico_DataError(sender, e)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub
End Class
