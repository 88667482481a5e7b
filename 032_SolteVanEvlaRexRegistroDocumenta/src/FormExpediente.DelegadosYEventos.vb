' Event handlers and delegate types for the FormExpediente form, where nearly every handler passes
' the work to the m_oMeFormExpedienteCode object and only adds error handling around it. Two error
' paths recur. A LogSavedException carries an error that was already logged, so only its message
' is shown. Any other exception is first saved with LogClient.SaveErrorInRemoteLogFile and then
' reported with the default error text. The form-level KeyDown, Activated and Closing handlers
' rethrow instead of showing a message, while activation publishes the current expediente to
' listeners and closing releases lists, grids and child controls.
#Region " Imports "
Imports System.Runtime.InteropServices
Imports SolteVan.EvlaRex.Avisos.IAvisosFacade
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Resources.ResourcesPool
Imports Generic.Log
Imports SolteVan.EvlaRex.Arquitectos.IColectivoFacade
Imports System.Threading.Thread
Imports SolteVan.EvlaRex.RegistroDocumental.FacadeExpediente
Imports System.Drawing
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms.Grid
Imports System.Windows.Forms

#End Region

Partial Public Class FormExpediente
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements ISolapa

#Region " Variables Locales "

#End Region

#Region " Delegados y Eventos "

    ''' <summary>
    ''' Handler signature carrying an expediente's numeric id and its code string.
    ''' </summary>
    Public Delegate Sub EliminaExpedienteEventHandler(ByVal iIdExpediente As Integer, ByVal sCodExp As String)
    ''' <summary>
    ''' Handler signature carrying the expediente id, a document id, the expediente code, the
    ''' archive code and a DataTable of documents.
    ''' </summary>
    Public Delegate Sub FormDocumentoFocusEnExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dTableDocumentos As DataTable)
    ''' <summary>
    ''' Handler signature with the same argument types that FormExpediente_Activated raises: id,
    ''' expediente code, archive code and the expediente DataSet.
    ''' </summary>
    Public Delegate Sub FormExpedienteAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)

#End Region

#Region " Propiedades "

#End Region

#Region " Procedimientos WinDataGrid "

    Private Sub dataGridEncargantes_PrepareViewStyleInfo(ByVal sender As System.Object, ByVal e As GridPrepareViewStyleInfoEventArgs) Handles dataGridEncargantes.PrepareViewStyleInfo
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

#End Region

#Region " Eventos "

    Private Sub WinTextBoxAntecedente_LostFocus(sender As Object, e As EventArgs) Handles WinTextBoxAntecedente.LostFocus
        Try
            ' Leaving the antecedent text box hands the work to the code object, and any error is
            ' reported here rather than passed up to the focus change.
            m_oMeFormExpedienteCode.WinTextBoxAntecedente_LostFocus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Private Sub WinPictureExp_Click(sender As Object, e As EventArgs) Handles WinPictureExp.Click
        Try
            ' Clicking the expediente picture runs the same action as the menu entry that goes to
            ' the antecedent expediente.
            m_oMeFormExpedienteCode.MenuIraExpedienteAntecedente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Private Sub FormExpediente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' KeyCode holds only the key without modifiers, so A alone, Shift+A or Ctrl+A all
            ' close the form through the base class Close.
            If e.KeyCode = Keys.A Then
                MyBase.Close()
            End If
        Catch ex As LogSavedException
            ' Already-logged errors go to the caller unchanged, while others are logged once and
            ' replaced by an empty LogSavedException, so callers that follow the same pattern only
            ' display it.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Lamada en el form principal cuando se le da a refrescar
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub RefrescarPantalla(sender As Object, e As EventArgs)
        Try
            ' Refreshing happens only in View mode, so a form in any other display mode ignores
            ' the main form's refresh request.
            If Me.DisplayMode = Gui.DisplayModes.View Then
                Cursor = Cursors.WaitCursor
                Refrescar(sender, e)
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        Finally
            ' The cursor is reset in Finally, so it returns to default even when Refrescar throws
            ' or the mode check skips the refresh.
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Evento Activated -> informa al explorador que el objeto activo es el expediente. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormExpediente_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            ' While the id is -1 nothing is shown or raised; any other value reveals the
            ' status/date group, the attribute grid and the panel before notifying listeners.
            If m_iIdExpediente <> -1 Then
                WinGroupBoxEstadoFechas.Visible = True
                gridAtributos.Visible = True
                WinRoundPanel1.Visible = True
                ' Listeners receive the id, both codes and the DataSet held by the code object,
                ' read at the moment of activation.
                RaiseEvent FormExpedienteAExplorador(m_iIdExpediente, CodigoExpediente, CodigoArchivoExpediente, m_oMeFormExpedienteCode.m_dSetExpediente)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub FormExpediente_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try

            ' Each field is disposed and then set to Nothing, and the Nothing check makes a later
            ' Closing pass skip what was already released.
            If WinListViewDocumentos IsNot Nothing Then
                WinListViewDocumentos.Dispose()
                WinListViewDocumentos = Nothing
            End If

            If WinListViewDirecciones IsNot Nothing Then
                WinListViewDirecciones.Dispose()
                WinListViewDirecciones = Nothing
            End If
            If ImageListDocumentos IsNot Nothing Then
                ImageListDocumentos.Dispose()
                ImageListDocumentos = Nothing
            End If

            If dataGridColegiados IsNot Nothing Then
                dataGridColegiados.Dispose()
                dataGridColegiados = Nothing
            End If
            If dataGridEncargantes IsNot Nothing Then
                dataGridEncargantes.Dispose()
                dataGridEncargantes = Nothing
            End If

            ' Each top-level control's children are disposed before the control itself, and
            ' failures on single controls are swallowed so one failing Dispose does not stop the
            ' rest of the loop.
            For Each ctrlWP As Control In Controls
                If ctrlWP IsNot Nothing Then
                    For Each ctrl As Control In ctrlWP.Controls
                        If ctrl IsNot Nothing Then
                            Try
                                ctrl.Dispose()
                                ctrl = Nothing

                            Catch ex As Exception

                            End Try
                        End If
                    Next
                    Try
                        ctrlWP.Dispose()
                        ctrlWP = Nothing

                    Catch ex As Exception

                    End Try
                End If
            Next
            ' Collection is forced only while Tag still equals an empty string, and Tag is then
            ' set to "Closing", so a repeated Closing event on the same form skips GC.Collect.
            If Tag = "" Then
                GC.Collect()
            End If
            Tag = "Closing"
        Catch ex As LogSavedException
            ' As in KeyDown, logged errors are rethrown as they are and other errors are logged
            ' and turned into a new LogSavedException.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region  ' Eventos del formulario

#Region "Menu Lista expedientes"

    Private Sub MenuMostrarObrasEncarganteMunicipio(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Menu callback with the standard EventHandler signature that only forwards to the
            ' code object and reports errors itself.
            m_oMeFormExpedienteCode.MenuMostrarObrasEncarganteMunicipio()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Private Sub MenuMarcarParaRecuperarArquivo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Forwards to MenuMarcarparaRecuperarArquivo on the code object, whose name differs
            ' from this method's only in letter case.
            m_oMeFormExpedienteCode.MenuMarcarparaRecuperarArquivo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Private Sub MenuMostraravisos(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Forwards to MenuMostrarAvisos on the code object, with errors shown to the user
            ' instead of propagated.
            m_oMeFormExpedienteCode.MenuMostrarAvisos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Private Sub m_MenuAsesoria(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Forwards to the code object's m_MenuAsesoria_Click and reports failures with the
            ' shared two-branch error handling.
            m_oMeFormExpedienteCode.m_MenuAsesoria_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

#End Region

#Region "Funciones informes"

    Protected Friend Sub CargarDataSetDirecciones()
        Try
            ' Protected Friend, so code elsewhere in the assembly can load the address data
            ' through the form while errors are still shown here.
            m_oMeFormExpedienteCode.CargarDataSetDirecciones()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    Protected Friend Sub CargarDataSetDireccionesEnControles()
        Try
            ' Same forwarding as CargarDataSetDirecciones, but the code object's method of this
            ' name is called, and errors are again reported here.
            m_oMeFormExpedienteCode.CargarDataSetDireccionesEnControles()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

#End Region

#Region "Utilidades Archivo"
    Private Sub WinLinkLabeInfoExpurgo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles WinLinkLabeInfoExpurgo.LinkClicked
        Try
            ' Clicking the link runs MostrarInfoExpurgo on the code object, and any error appears
            ' as a message box rather than an exception.
            m_oMeFormExpedienteCode.MostrarInfoExpurgo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
#End Region
End Class
