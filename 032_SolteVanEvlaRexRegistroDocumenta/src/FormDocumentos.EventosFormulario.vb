' Forwards the document form's UI events (title combo, load, three grid cell clicks, the ITE
' checkbox and context-menu actions) to the m_oFormDocumentosCode object, which does the actual
' work. Every handler wraps that call the same way: a LogSavedException shows its own message, and
' any other exception is first logged remotely and then reported with the generic error text. A
' few handlers add logic of their own. Deleting a document and moving to the next or previous
' document raise events that carry identifiers and expediente codes, taken from the Documento
' table or from textBoxExpediente. Closing disposes every child control and marks the form's Tag.
Imports System.Text
Imports System.Windows.Forms
Imports System.Drawing
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports Gui.DataGrids

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos

Imports SolteVan.ComponentesDeServidor.Entidades
Imports WinControls.ListView

Imports Generic.Log
Imports Generic.Log.Client




Partial Public Class FormDocumentos
    Inherits WinForm
    Implements IContextMenuProvider
    Implements IResourceKeys
    Implements ISolapa

    ''' <summary>
    ''' Returns whatever EstablecerTitulo last stored in m_sTitulo, so the title changes only
    ''' through that method.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return Me.m_sTitulo
        End Get
    End Property

    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Eventos Formulario Documentos "

    ''' <summary>
    ''' The error pattern used throughout: LogSavedException means the failure was already logged,
    ''' so only its message is shown; any other exception is logged remotely here before a generic
    ''' message, and in neither case does the exception leave the handler.
    ''' </summary>
    Private Sub comboTitulo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboTitulo.SelectedValueChanged
        Try
            m_oFormDocumentosCode.CambioComboTitulo()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    '<summary> Muestra las pestañas y carga el formulario </summary>
    Private Sub FormDocumentos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' All setup work is delegated to the code object; if it fails, the user sees an error
            ' box and the form's Load continues without rethrowing.
            m_oFormDocumentosCode.FormDocumentos_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable so a derived form can replace the click behaviour; only the click arguments are
    ''' passed on, not the sender grid.
    ''' </summary>
    Protected Overridable Sub WinDataGridColegiadosDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles dataGridColegiadosDocumento.CellClick
        Try
            m_oFormDocumentosCode.WinDataGridColegiadosDocumento_CellClick(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub WinDataGridEncargantesDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles winDataGridEncargantesDocumento.CellClick
        Try
            m_oFormDocumentosCode.WinDataGridEncargantesDocumento_CellClick(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite the handler's spelling, the Handles clause binds it to WinDataGridProfesionales, and
    ''' it calls the code object's matching method.
    ''' </summary>
    Protected Overridable Sub WinDataGridProresionalesDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles WinDataGridProfesionales.CellClick
        Try
            m_oFormDocumentosCode.WinDataGridProfesionales_CellClick(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A public entry point, not an event handler, so callers outside the form can trigger it and
    ''' still get the form's error reporting.
    ''' </summary>
    Public Overridable Sub ActivarMenuESS()
        Try
            m_oFormDocumentosCode.ActivarMenuESS()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '<summary> Actualiza la solapa con el código del documento </summary>
    Public Sub ActualizarTituloSolapa() Implements ISolapa.ActualizarTituloSolapa
        ' Unlike the event handlers, this method rethrows: a LogSavedException passes through
        ' unchanged, and any other error is logged and replaced by a new LogSavedException so the
        ' caller shows it without logging it twice.
        Try
            ' Example: with m_sCodigoDocumento "D123", the tab text is the TextDoc resource
            ' followed by "D123", and FormId becomes "Doc. D123".
            Me.Text = ResourcesPool.GetString("TextDoc") & Me.m_oFormDocumentosCode.m_sCodigoDocumento
            Me.FormId = "Doc. " & Me.m_oFormDocumentosCode.m_sCodigoDocumento

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Fires on every change of the current cell in the colegiados grid, including programmatic
    ''' ones, so the code object's handler runs often.
    ''' </summary>
    Private Sub dataGridColegiadosDocumento_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataGridColegiadosDocumento.CurrentCellChanged
        Try
            m_oFormDocumentosCode.DataGridColegiadosDocumento_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDocumentos_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            ' The Controls collection is copied into an ArrayList first, because disposing a
            ' control removes it from its parent's Controls and would change the collection while
            ' the loop walks it.
            For Each oControl As System.Windows.Forms.Control In New System.Collections.ArrayList(Me.Controls)
                If Not oControl Is Nothing Then
                    oControl.Dispose()
                    ' Clears only the loop variable; the control itself has already been disposed
                    ' on the line above.
                    oControl = Nothing
                End If
            Next

            ' Tag is an Object, so an unset (Nothing) Tag also compares equal to "" here; the
            ' forced collection therefore runs only while Tag has not yet been marked "Closed", so
            ' a second Closed event skips it.
            If Me.Tag = "" Then
                System.GC.Collect()
            End If

            Me.Tag = "Closed"

        Catch ex As LogSavedException

        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike most handlers, this one passes both sender and e through, so the code object can read
    ''' the checkbox state from the sender.
    ''' </summary>
    Private Sub CheckBoxITE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxITE.CheckedChanged
        Try
            m_oFormDocumentosCode.checkboxITE_CheckedChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' The menu handlers have event-handler signatures but no Handles clause, so they run only if
    ''' they are attached with AddHandler.
    ''' </summary>
    Protected Overridable Sub MenuMostrarExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MostrarExpediente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuDocumentoEliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Holds the expediente reference: the part of textBoxExpediente before its first
            ' comma.
            Dim sRef As String
            ' IndexOf(",") > 0 rejects a comma in the first position, so the prefix is never
            ' empty; e.g. "EXP-01, Calle Mayor" gives sRef "EXP-01", and text with no comma leaves
            ' sRef Nothing.
            If Me.textBoxExpediente.Text.Trim <> "" _
                And Me.textBoxExpediente.Text.IndexOf(",") > 0 Then
                sRef = Me.textBoxExpediente.Text.Substring(0, Me.textBoxExpediente.Text.IndexOf(","))
            End If
            ' EliminarDocumento is raised only when the code object returns 1 and a non-blank
            ' reference was parsed; any other return value leaves listeners unnotified.
            If Me.m_oFormDocumentosCode.MenuDocumentoEliminar() = 1 Then
                If sRef IsNot Nothing AndAlso sRef.Trim <> "" Then
                    ' IdExpediente and IdDocumento are read after MenuDocumentoEliminar has
                    ' returned, so they carry whatever values that call leaves behind.
                    RaiseEvent EliminarDocumento(Me.IdExpediente, Me.IdDocumento, sRef)
                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuDocumentoEliminarDeColas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuDocumentoEliminarDeColas()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub MenuRenuncias(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.GestionarAvisosRenuncias()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub MenuMenuNuevaFaseESS(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuNuevaFaseESS()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub MenuMenuMostrarFasesESS(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuMostrarFasesESS()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes sender and e through, so the code object can tell which menu item triggered the
    ''' refresh.
    ''' </summary>
    Protected Overridable Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuRefrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuImprimirPegatinasVisado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuImprimirPegatinasVisado()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuDocumentacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuTramitacionCFO(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuTramitacionCFO()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuTramitacionRenuncias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormDocumentosCode.MenuTramitacionRenuncias()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuNextDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim sCodExp As String
            Dim sCodArchivo As String
            ' Navigation runs first, so IdDocumento and m_dSetDocumento already describe the newly
            ' loaded document when they are read below; an IdDocumento of -1 skips the whole
            ' notification.
            Me.m_oFormDocumentosCode.NextDocumento()
            If Me.IdDocumento <> -1 Then
                If Not Me.m_oFormDocumentosCode.m_dSetDocumento Is Nothing AndAlso _
                    Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    ' Both codes come from the first row of the Documento table; a DBNull archive
                    ' code becomes "" rather than raising a cast error.
                    sCodExp = m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo")
                    If m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo") IsNot DBNull.Value Then
                        sCodArchivo = m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo")
                    Else
                        sCodArchivo = ""
                    End If
                Else
                    ' Takes the text before the first comma, trimmed; without a comma the whole
                    ' text is used untrimmed, and sCodArchivo stays Nothing on this path.
                    If Me.textBoxExpediente.Text.IndexOf(",") > 0 Then
                        sCodExp = Me.textBoxExpediente.Text.Substring(0, Me.textBoxExpediente.Text.IndexOf(",")).Trim
                    Else
                        sCodExp = Me.textBoxExpediente.Text
                    End If
                End If
                ' FormDocumentoAExplorador is raised only when the Documento table has at least
                ' one row, and it hands the dataset itself to listeners along with the identifiers
                ' and codes.
                If Me.m_oFormDocumentosCode.m_dSetDocumento IsNot Nothing AndAlso Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    RaiseEvent FormDocumentoAExplorador(Me.IdExpediente, Me.IdDocumento, sCodExp, sCodArchivo, m_oFormDocumentosCode.m_dSetDocumento)
                End If

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as MenuNextDocumento, except that it loads the previous document before reading
    ''' the identifiers and codes.
    ''' </summary>
    Protected Overridable Sub MenuPreviousDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim sCodExp As String
            Dim sCodArchivo As String
            Me.m_oFormDocumentosCode.PreviousDocumento()
            If Me.IdDocumento <> -1 Then
                If Not Me.m_oFormDocumentosCode.m_dSetDocumento Is Nothing AndAlso _
                    Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    sCodExp = m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo")

                    If m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo") IsNot DBNull.Value Then
                        sCodArchivo = m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo")
                    Else
                        sCodArchivo = ""
                    End If
                Else
                    If Me.textBoxExpediente.Text.IndexOf(",") > 0 Then
                        sCodExp = Me.textBoxExpediente.Text.Substring(0, Me.textBoxExpediente.Text.IndexOf(",")).Trim
                    Else
                        sCodExp = Me.textBoxExpediente.Text
                    End If

                End If
                If Me.m_oFormDocumentosCode.m_dSetDocumento IsNot Nothing AndAlso Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    RaiseEvent FormDocumentoAExplorador(Me.IdExpediente, Me.IdDocumento, sCodExp, sCodArchivo, m_oFormDocumentosCode.m_dSetDocumento)
                End If


            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception 'ErrorHandler
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Propiedades del formulario de diagrama "
    ''' <summary>
    ''' If the code object throws, the error is shown and the getter ends without a Return, so
    ''' callers receive 0, the Integer default.
    ''' </summary>
    Public ReadOnly Property EnvioCompleto() As Integer
        Get
            Try
                Return Me.m_oFormDocumentosCode.EnvioCompleto
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception 'ErrorHandler
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same fallback as EnvioCompleto: after an error, the property yields 0 instead of raising to
    ''' the caller.
    ''' </summary>
    Public ReadOnly Property IdObjetoUnicoWorkflow() As Integer
        Get
            Try
                Return Me.m_oFormDocumentosCode.IdObjetoUnicoWorkflow
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception 'ErrorHandler
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property


#End Region
    '''''''''''   CODIGO GENERADO POR FORMULARIO DE DIAGRAMAS  '''''''''''''''''''''
End Class
