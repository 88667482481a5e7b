' Gives the case-file form its context-menu commands, list and grid click handlers, language,
' colour and display-mode refreshes, and tab-title upkeep. Nearly every handler hands the real
' work to the companion object m_oMeFormExpedienteCode and wraps the call in the same error
' pattern. An already-logged LogSavedException shows its own message, and any other exception is
' written to the remote log before a generic error is shown. Several handlers then raise an event
' to the hosting explorer, passing the case id, codes and the companion's dataset as they stand
' after the companion call. ActualizarTituloSolapa differs from the rest: it propagates errors
' instead of showing them.
Imports Generic

Partial Public Class FormExpediente
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider, ISolapa

    '*****************************
    '   Contextual menu 
    '*****************************
#Region " Contextual menu "

#End Region


    ''' <summary>
    ''' Reads the trimmed code before the companion runs, so the event carries the code that was on
    ''' screen when deletion was requested. EliminaExpediente is raised only when the companion
    ''' returns True; a False result ends the handler with nothing raised.
    ''' </summary>
    Protected Sub MenuExpedienteEliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim sRefExp As String = Me.WinTextBoxCodigo.Text.Trim

            If Me.m_oMeFormExpedienteCode.MenuExpedienteEliminar() Then
                RaiseEvent EliminaExpediente(Me.IdExpediente, sRefExp)
            End If
        Catch ex As Log.LogSavedException
            ' LogSavedException means the error was already written to the log, so only its
            ' message is shown. The general branch below logs remotely first and then shows the
            ' default text with no detail. Every handler in this class repeats this pair of
            ' branches.
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Pure delegation: the companion builds and shows the technical summary, and this handler only
    ''' adds the error handling.
    ''' </summary>
    Protected Sub MenuResumenDatosTecnicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.MenuResumenDatosTecnicos()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)

        End Try
    End Sub


    Protected Sub MenuVerExpedientesRelacionados(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' An id of -1 skips the call silently. An id of 0 still passes this check, whereas
            ' MenuVerEditarOrdenes tests for 0 instead.
            If Me.m_iIdExpediente <> -1 Then
                Me.m_oMeFormExpedienteCode.MenuVerExpedientesRelacionados()
            End If
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Relays the companion's FormShow event to this form's OnFormShow, passing through the form to
    ''' show, whether it has children and its icon index unchanged.
    ''' </summary>
    Private Sub m_oMeFormExpedienteCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean, ByVal iIndexIcono As Integer) Handles m_oMeFormExpedienteCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos, iIndexIcono)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The companion reacts to the double-click first. The document id is then taken from the first
    ''' subitem of the first selected row. If no row is selected, SelectedItems(0) throws, and the
    ''' general catch logs it and shows the default error without raising the event.
    ''' </summary>
    Protected Overridable Sub WinListViewDocumentos_ItemDblClick(ByVal sender As Object, ByVal dRow As ArrayList) Handles WinListViewDocumentos.ItemDblClick
        Dim iIdDocumento As Integer
        Try
            Me.m_oMeFormExpedienteCode.WinListViewDocumentos_ItemDblClick()

            ' Only numeric text is converted. For example, "123" gives 123, while "abc" leaves
            ' iIdDocumento at its default of 0, and the event still fires with 0.
            If IsNumeric(Me.WinListViewDocumentos.Items(Me.WinListViewDocumentos.SelectedItems(0).Index).SubItems(0).Text) Then
                iIdDocumento = CType(Me.WinListViewDocumentos.Items(Me.WinListViewDocumentos.SelectedItems(0).Index).SubItems(0).Text, Integer)
            End If

            ' The "documentos" table is passed only when both the dataset and that table exist.
            ' Looking up a missing table name in DataSet.Tables returns Nothing, so both checks
            ' are needed to choose between the two RaiseEvent forms.
            If Not (Me.m_oMeFormExpedienteCode.m_dSetExpediente Is Nothing) AndAlso Not (Me.m_oMeFormExpedienteCode.m_dSetExpediente.Tables("documentos") Is Nothing) Then
                RaiseEvent FormDocumentoFocusEnExplorador(Me.IdExpediente, iIdDocumento, Me.CodigoExpediente, Me.CodigoArchivoExpediente, Me.m_oMeFormExpedienteCode.m_dSetExpediente.Tables("documentos"))
            Else
                RaiseEvent FormDocumentoFocusEnExplorador(Me.IdExpediente, iIdDocumento, Me.CodigoExpediente, Me.CodigoArchivoExpediente, Nothing)
            End If

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Only the companion handles address double-clicks. No event is raised to the explorer here,
    ''' unlike the documents list above.
    ''' </summary>
    Protected Overridable Sub WinListViewDirecciones_ItemDblClick(ByVal sender As Object, ByVal dRow As ArrayList) Handles WinListViewDirecciones.ItemDblClick
        Try
            Me.m_oMeFormExpedienteCode.WinListViewDirecciones_ItemDblClick()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Skips the companion call when the id is 0. Overridable, so a derived form can replace the
    ''' orders command entirely.
    ''' </summary>
    Protected Overridable Sub MenuVerEditarOrdenes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not (Me.m_iIdExpediente = 0) Then
                Me.m_oMeFormExpedienteCode.MenuVerEditarOrdenes()
            End If
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Reloading is done wholly by the companion; this form keeps no data of its own to refresh.
    ''' </summary>
    Protected Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.Refrescar()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Friend rather than Protected, so other code in the same assembly can trigger
    ''' resynchronisation directly with a sender and arguments.
    ''' </summary>
    Friend Sub DocumentosReSincronizar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.DocumentosReSincronizar()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The companion moves to the next case first. The id, codes and dataset are read only after
    ''' that call returns, so the explorer receives whatever the move left in them. If the move
    ''' throws, the event is not raised.
    ''' </summary>
    Protected Sub MenuNextExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.NextExpediente()
            RaiseEvent FormExpedienteAExplorador(Me.m_iIdExpediente, Me.CodigoExpediente, Me.CodigoArchivoExpediente, m_oMeFormExpedienteCode.m_dSetExpediente)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.MenuDocumentacion()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same order as MenuNextExpediente: move first, then report the resulting case to the
    ''' explorer.
    ''' </summary>
    Protected Sub MenuPreviousExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.PreviousExpediente()
            RaiseEvent FormExpedienteAExplorador(Me.m_iIdExpediente, Me.CodigoExpediente, Me.CodigoArchivoExpediente, m_oMeFormExpedienteCode.m_dSetExpediente)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same move-then-report pattern, with the companion's archive-scoped navigation.
    ''' </summary>
    Protected Sub MenuNextExpedienteEnArchivo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.NextExpedienteEnArchivo()
            RaiseEvent FormExpedienteAExplorador(Me.m_iIdExpediente, Me.CodigoExpediente, Me.CodigoArchivoExpediente, m_oMeFormExpedienteCode.m_dSetExpediente)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Archive-scoped previous move; the event is raised only when the move completes without an
    ''' exception.
    ''' </summary>
    Protected Sub MenuPreviousExpedienteEnArchivo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.PreviousExpedienteEnArchivo()
            RaiseEvent FormExpedienteAExplorador(Me.m_iIdExpediente, Me.CodigoExpediente, Me.CodigoArchivoExpediente, m_oMeFormExpedienteCode.m_dSetExpediente)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Delegates to the companion with no id check, unlike the related-cases and orders commands.
    ''' </summary>
    Protected Sub MenuIncidenciasAntiguas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.MenuIncidenciasAntiguas()

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Takes an explicit document id instead of reading the list selection. Protected Friend
    ''' Overridable lets both assembly code and derived forms open a document by id.
    ''' </summary>
    Protected Friend Overridable Sub MostrarDocumento(ByVal iIdDocumento As Integer)
        Try
            Me.m_oMeFormExpedienteCode.MostrarDocumentoDeExpediente(iIdDocumento)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion finds and shows the holders' documents; nothing is raised to the explorer.
    ''' </summary>
    Private Sub MenuMostrarDocumentosTitulares(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormExpedienteCode.MostrarDocumentosTitulares()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    '*********************************************************************************************************************************
    '   Para el multi-idioma
    '*********************************************************************************************************************************
#Region " Cambiar a multi-idioma "
    ''' <summary>
    ''' Skipped while Tag equals "Closing". With late-bound comparison, a Tag of Nothing compares as
    ''' an empty string, so the refresh still runs. The caption is the resource "TextExp" followed
    ''' by the case code; for example, "Exp. " and "A-12" give "Exp. A-12".
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            If Not Me.Tag = "Closing" Then
                Me.Text = Resources.ResourcesPool.GetString("TextExp") & Me.m_sCodigoExpediente
                ' The base class relabels first and the companion second. The gray colour is set
                ' after both calls, so it wins over whatever they apply to that label.
                MyBase.ChangeLanguage(oMultiLanguage)
                Me.m_oMeFormExpedienteCode.ChangeLanguage()
                Me.WinLabelTipoObraAutorizacionMunicipal.ForeColor = System.Drawing.Color.Gray
            End If
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same "Closing" guard as ChangeLanguage. The gray label colour is reapplied after the base
    ''' pass so it keeps its fixed colour in every theme.
    ''' </summary>
    Public Overrides Sub ChangeColor()
        Try
            If Not Me.Tag = "Closing" Then
                MyBase.ChangeColor()
                Me.WinLabelTipoObraAutorizacionMunicipal.ForeColor = System.Drawing.Color.Gray
            End If
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

    ' *********************************************************************************************************************************
    '   Para el titulo ( Como ocurre con el multi-idioma , ChangeLanauge y FormTitle deben cambiarse juntos)
    ' *********************************************************************************************************************************
#Region " Titulo de la solapa "
    ''' <summary>
    ''' Returns m_sTitulo as last stored by EstablecerTitulo, which stays Nothing until that method
    ''' is first called. It is independent of the Text caption built in ChangeLanguage.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get

    End Property

    ''' <summary>
    ''' Only stores the title and does not update Text or FormId. A visible change therefore depends
    ''' on the host reading FormTitle again.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    '*********************************************************************************************************************************
    '   Para cambiar el display mode
    ' *********************************************************************************************************************************
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        ' The base class switches mode before the companion does. The companion is the only one
        ' checked for Nothing here, so this method can run before the companion is created.
        Try
            MyBase.ChangeDisplayMode(iMode)
            If Not Me.m_oMeFormExpedienteCode Is Nothing Then _
                Me.m_oMeFormExpedienteCode.ChangeDisplayMode(iMode)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public and overridable: the companion opens a new, empty document view, with errors shown
    ''' rather than propagated.
    ''' </summary>
    Public Overridable Sub MostrarDocumentoNuevo()
        Try
            Me.m_oMeFormExpedienteCode.MostrarDocumentoNuevo()
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Sets Text and FormId to the same "TextExp" plus code string, so the tab caption and the
    ''' form's identifier change together. Errors are not shown here. A LogSavedException is
    ''' rethrown, and any other exception is logged and replaced by a new LogSavedException, so the
    ''' caller shows it without logging it twice.
    ''' </summary>
    Public Sub ActualizarTituloSolapa() Implements ISolapa.ActualizarTituloSolapa
        Try
            'Establecemos el title 
            Me.Text = Resources.ResourcesPool.GetString("TextExp") & Me.m_sCodigoExpediente

            Me.FormId = Resources.ResourcesPool.GetString("TextExp") & Me.m_sCodigoExpediente

        Catch ex As Log.LogSavedException

            Throw ex

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid's sender and click arguments unchanged, so the companion decides from the
    ''' clicked cell what to do.
    ''' </summary>
    Protected Overridable Sub dataGridColegiados_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles dataGridColegiados.CellClick
        Try
            Me.m_oMeFormExpedienteCode.dataGridColegiados_CellClick(sender, e)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The body applies no styling, so cells keep the grid's own style. Being overridable, a
    ''' derived form can supply per-cell styling here.
    ''' </summary>
    Protected Overridable Sub dataGridColegiados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles dataGridColegiados.PrepareViewStyleInfo
        Try
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Private and not overridable, unlike the colegiados grid handler, so derived forms cannot
    ''' replace this click behaviour. The click still goes straight to the companion with the
    ''' original sender and arguments.
    ''' </summary>
    Private Sub dataGridEncargantes_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles dataGridEncargantes.CellClick
        Try
            Me.m_oMeFormExpedienteCode.dataGridEncargantes_CellClick(sender, e)
        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
