' Form for a new document incidence that adds navigation to its expediente and document. The
' constructor creates a FormIncidenciasDocumentoNuevoCode before the designer controls. The menu
' overrides call into that object, which answers by raising FormShow with the form to open. The
' handler here passes that form to OnFormShow. The context menu and load overrides only wrap the
' base calls in the shared error handling.
Imports System.Data.SqlClient
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.ButtonAdv
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.GridFormulaCell
Imports Syncfusion.Grid.Grouping
Imports Syncfusion.Grid
Imports Syncfusion.Drawing
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormIncidenciasDocumentoNuevo

        ''' <summary>
        ''' Declared WithEvents so that the Handles clause on m_frmFormCode_FormShow receives the
        ''' code object's FormShow event.
        ''' </summary>
        Friend WithEvents ofrmCode As FormIncidenciasDocumentoNuevoCode

#Region "Constructor"
        Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal TipoFormato As TiposFormatos, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
            MyBase.New(iIdExpediente, iIdDocumento, TipoFormato, iIdTipoDocumentoTitulo, iIdDelegacionTramite)

            ' The ids passed are the m_iIdExpediente and m_iIdDocumento members, not the
            ' parameters, so the code object gets whatever those members hold after the base
            ' constructor runs. Nothing here catches errors, so a LogSavedException from the code
            ' object reaches whoever creates this form.
            Me.ofrmCode = New FormIncidenciasDocumentoNuevoCode(Me, m_iIdExpediente, m_iIdDocumento, TipoFormato, iIdTipoDocumentoTitulo, iIdDelegacionTramite)

            '//Carga de componentes
            Me.InitializeComponent()
        End Sub

#End Region

#Region "WinXPContextMenu"
        Protected Overrides Sub InitWXPContextMenu()
            Try
                MyBase.InitWXPContextMenu()

            Catch exLog As LogSavedException
                ' In every handler of this form, a LogSavedException shows its message. Any other
                ' error is logged remotely, and only the default error text is shown, without the
                ' exception message.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub
#End Region

#Region "Eventos"

        Protected Overrides Sub [OnLoad](ByVal e As System.EventArgs)
            Try
                MyBase.OnLoad(e)

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub

#End Region

#Region "Eventos Menús"
        Protected Overrides Sub MenuIrAExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' Delegates to the code object, which builds the expediente form and hands it back
                ' through FormShow instead of showing it itself.
                Me.ofrmCode.MenuIrAExpediente()

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub

        Protected Overrides Sub MenuIrADocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                Me.ofrmCode.MenuIrADocumento()

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub

#End Region

#Region "Eventos del Code"
        ''' <summary>
        ''' Forwards the form built by the code object to OnFormShow. bTieneHijos arrives as True
        ''' from both menu actions of the code object.
        ''' </summary>
        Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles ofrmCode.FormShow
            Try
                Me.OnFormShow(frm, bTieneHijos)

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)

            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub
#End Region
    End Class
End Namespace
