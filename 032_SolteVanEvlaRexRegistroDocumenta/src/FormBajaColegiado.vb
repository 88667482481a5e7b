' Windows form whose logic lives in a FormBajaColegiadoCode helper, which receives the form itself
' and the two input ids. Each override and event handler forwards to that helper inside the same
' error handling. A LogSavedException only has its message shown. Any other exception is first
' saved to the remote log and then reported with the generic default error. Changes to the list
' selection or the combo, and double-clicks on the list, re-run CheckEverythingSelected. The check
' box triggers PasarHistorico and the accept button triggers the helper's accept routine.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Security
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class FormBajaColegiado
    Inherits WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Shared by every method below. It is assigned in the constructor before any handler can fire.
    ''' </summary>
    Private m_oFrmCode As FormBajaColegiadoCode
    'Parámetros de entrada
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' Receives the file and document ids and passes them on unchanged to the helper.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer)
        MyBase.New()

        Try
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            ' The helper is built before InitializeComponent, so its constructor runs before the
            ' designer controls exist. It keeps a reference to this form to reach those controls
            ' later.
            m_oFrmCode = New FormBajaColegiadoCode(Me, m_iIdExpediente, m_iIdDocumento)
            'Inicializaciones
            InitializeComponent()
            ' Runs after InitializeComponent because the helper's SetResourceKeys works against
            ' controls that must already be created.
            SetResourceKeys()
        Catch ex As LogSavedException
            ' A LogSavedException is reported with its own message next to the default error text,
            ' and it is not logged again here.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is logged remotely first, and the user only sees the generic
            ' error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Methods "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The base call raises the Load event before the helper's load logic runs.
        MyBase.OnLoad(e)

        Try
            m_oFrmCode.OnLoad()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Try
            m_oFrmCode.SetResourceKeys()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region 'Methods

#Region " Form Event Handlers "

    ''' <summary>
    ''' Double-clicking a row re-evaluates the same selection check as a plain selection change.
    ''' </summary>
    Private Sub listViewColegiados_ItemDblClick(ByVal sender As System.Object, ByVal dRow As System.Collections.ArrayList) Handles listViewColegiados.ItemDblClick
        Try
            m_oFrmCode.CheckEverythingSelected()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing another value in comboTipoBaja re-runs the check that depends on both the list and
    ''' the combo.
    ''' </summary>
    Private Sub comboTipoBaja_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboTipoBaja.SelectedValueChanged
        Try
            m_oFrmCode.CheckEverythingSelected()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All of the accept work is done by the helper; this form only shows errors.
    ''' </summary>
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_oFrmCode.buttonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Closing is wrapped in the same error handling as every other handler.
            Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listViewColegiados_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewColegiados.SelectedIndexChanged
        Try
            m_oFrmCode.CheckEverythingSelected()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Every change of the check box, whether checked or cleared, calls PasarHistorico.
    ''' </summary>
    Private Sub WinCheckBoxPasarAlHistorico_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxPasarAlHistorico.CheckedChanged
        Try
            m_oFrmCode.PasarHistorico()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region 'Form Event Handlers

End Class
