''' <summary>
''' Shows a list of files in a Syncfusion grid and lets the user confirm them in a dialog. Loading,
''' cell styling, acceptance and most grid events are handed to m_oFrmCode, which is built with a
''' reference to this form. The form itself keeps the first column header showing the current row
''' count, and it closes with OK only when the helper's Aceptar returns True. The caller can then
''' read dTableArchivos, which commits pending edits first. Every handler uses the same error
''' pattern: a LogSavedException is only shown with its message, while any other exception is logged
''' remotely and then shown as the generic error.
''' </summary>
Public Class FormEstructuraDocumentalConfirmacionIncorporacionArchivos
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region "Declaraciones"
    ''' <summary>
    ''' These identifiers are set once in the constructor and are Friend, so any code in the
    ''' assembly can read them.
    ''' </summary>
    Friend m_IdExpediente As Integer
    Friend m_IdTipoDocumentoTitulo As Integer
    Friend m_IdDocumento As Integer
    ''' <summary>
    ''' This is the same DataTable instance the caller passed in, not a copy, so edits made through
    ''' it are visible to the caller.
    ''' </summary>
    Friend m_dTableArchivos As DataTable
    ''' <summary>
    ''' Set to True only after the helper's Load has returned without throwing.
    ''' </summary>
    Private m_bFormLoad As Boolean
    ''' <summary>
    ''' Created in the constructor and applied to the grid in Form_Load. If the constructor fails
    ''' before this point, the field stays Nothing.
    ''' </summary>
    Private m_FontNormal As Font

    ''' <summary>
    ''' Created right after InitializeComponent so the helper can reach the form's controls.
    ''' </summary>
    Private m_oFrmCode As FormEstructuraDocumentalConfirmacionIncorporacionArchivosCode
#End Region
    ''' <summary>
    ''' Every read has a side effect: AcceptChanges commits all pending changes, which leaves every
    ''' row Unchanged and removes rows marked as deleted, before the table is returned.
    ''' </summary>
    Public ReadOnly Property dTableArchivos() As DataTable
        Get
            m_dTableArchivos.AcceptChanges()
            Return m_dTableArchivos
        End Get
    End Property
#Region "Constructor"
    ''' <summary>
    ''' Exceptions are caught and shown rather than rethrown, so a failure here still produces a
    ''' form, possibly without its helper, fields or font set.
    ''' </summary>
    Public Sub New(ByVal sTraballo As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                    ByVal iIdtipoDocumentoTitulo As Integer, _
                    ByVal dTableArchivos As DataTable, _
                    ByVal iIdEstructuraCarpeta As Integer, ByVal sTituloCarpeta As String, ByVal iIdTipoDocumentacionCarpeta As Integer)

        ' Llamada necesaria para el Diseñador de Windows Forms.
        Try
            InitializeComponent()

            ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
            Me.m_oFrmCode = New FormEstructuraDocumentalConfirmacionIncorporacionArchivosCode(Me)

            'Inicializar variables.
            Me.m_IdExpediente = iIdExpediente
            Me.m_IdDocumento = iIdDocumento
            'el identificador del tipo de documento titulo, es el indicado en la tabla de tiposdocumentotitulo
            Me.m_IdTipoDocumentoTitulo = iIdtipoDocumentoTitulo
            Me.m_dTableArchivos = dTableArchivos

            ' The caller's text goes into the label. ChangeLanguage saves this text and restores
            ' it so it is not lost.
            Me.labelArchivos.Text = sTraballo

            ' Inicializar recursos: botones de actualización, etc.
            Me.SetResourceKeys()

            ' The font is created after SetResourceKeys, so an exception in any earlier step
            ' leaves m_FontNormal as Nothing.
            m_FontNormal = New Font("Microsoft Sans Serif", 9.25, FontStyle.Regular)

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it is only displayed. Other
            ' exceptions are sent to the remote log first and then reported generically.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                       , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
#Region "Claves Para idiomas"
    ''' <summary>
    ''' Only resource keys are assigned here; no text is set. The texts come from these keys when
    ''' the base form resolves them.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        '...Botones
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.winButtonCancelar.ResourceKeyForText = "TextCancel"
        '...Titulo formulario.
        Me.ResourceKeyForText = "TextIncorporacionArchivos"
        '...Etiquetas
        Me.Labeltitulo.ResourceKeyForText = "TextAsimiliacionDestinoSegunTituloArchivo"
        Me.labelArchivos.ResourceKeyForText = "TextArchivosAsimilacion"
        ' This second assignment replaces the title key set above, so the form's title key ends up
        ' as "Textvacio".
        Me.ResourceKeyForText = "Textvacio"

        Me.picHelp.ResourceKeyForImage = "imgHelp16"

    End Sub

    ''' <summary>
    ''' The label text is saved before the base call and put back after it, so sTraballo survives
    ''' whatever the base sets from the resource keys. The window title is then set to a fixed
    ''' literal whatever the language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            Dim sTitulo As String = labelArchivos.Text
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.Text = "Asignación automática de carpetas de destino de pdfs en Estr. Doc."
            Me.labelArchivos.Text = sTitulo
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                       , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The helper's Load must run before the header update, because the Binder and its columns are
    ''' read only after it.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oFrmCode.Load()
            m_bFormLoad = True
            Me.GridArchivos.Font = m_FontNormal
            'incluyo el numero de archivos en el título de la primera columna
            If (Not Me.GridArchivos.Binder Is Nothing AndAlso Me.GridArchivos.Binder.InternalColumns.Count > 0) Then
                ' The header is the resource text with every colon removed, followed by the record
                ' count. For example, "Nombre archivo:" with 12 records becomes "Nombre archivo
                ' (12)".
                Me.GridArchivos.Binder.InternalColumns(0).HeaderText = Generic.Resources.ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") + " (" & Me.GridArchivos.Binder.RecordCount & ")"
                Me.GridArchivos.Refresh()
            End If

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                        , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#Region "GRID PRINCIPAL"
    ''' <summary>
    ''' Runs for each cell as it is drawn; all styling decisions belong to the helper.
    ''' </summary>
    Private Sub Gri_PrepareViewStyleInfo1(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridArchivos.PrepareViewStyleInfo
        Try
            m_oFrmCode.Grid_PrepareViewStyleInfo(sender, e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                        , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
#Region "Botones"
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' DialogResult is set before Close so a ShowDialog caller receives OK. If Aceptar
            ' returns False, the form stays open.
            If Me.m_oFrmCode.Aceptar Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                      , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles winButtonCancelar.Click
        Try
            ' DialogResult is left unchanged, so for a modal dialog closing here gives Cancel.
            Me.Close()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                       , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
#Region "Metodos Propios"
    Private Sub GridArchivos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridArchivos.CurrentCellChanged
        Try
            m_oFrmCode.GridArchivos_CurrentCellChanged(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                           , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridArchivos_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs) Handles GridArchivos.CellMouseHover
        Try
            m_oFrmCode.GridArchivos_CellMouseHover(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                           , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The header count is recomputed after the helper runs, so it reflects the grid as the helper
    ''' left it.
    ''' </summary>
    Private Sub GridArchivos_CellDoubleClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridArchivos.CellDoubleClick
        Try
            m_oFrmCode.GridArchivos_currentcellcontroldoubleclick(sender, e)
            'incluyo el numero de archivos en el título de la primera columna
            If (Not Me.GridArchivos.Binder Is Nothing AndAlso Me.GridArchivos.Binder.InternalColumns.Count <> 0) Then
                Me.GridArchivos.Binder.InternalColumns(0).HeaderText = Generic.Resources.ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") + " (" & Me.GridArchivos.Binder.RecordCount & ")"
                Me.GridArchivos.Refresh()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                           , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            ' The Finally block always restores the default cursor, even when the helper or the
            ' header update throws.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the header count in step after deletions. For example, deleting 2 of 5 rows changes
    ''' "(5)" to "(3)".
    ''' </summary>
    Private Sub GridArchivos_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridArchivos.RowsDeleted
        Try
            'incluyo el numero de archivos en el título de la primera columna
            If (Not Me.GridArchivos.Binder Is Nothing AndAlso Me.GridArchivos.Binder.InternalColumns.Count <> 0) Then
                Me.GridArchivos.Binder.InternalColumns(0).HeaderText = Generic.Resources.ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") + " (" & Me.GridArchivos.Binder.RecordCount & ")"
                Me.GridArchivos.Refresh()
            End If
        Catch ex As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                        , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub picHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHelp.Click
        Try
            Dim sUrlAppAvantius As String = _
                System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & 3
            Generic.ServiceComponents.IOUtils.StartFile(sUrlAppAvantius)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                        , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' When the editor in column 9 shows " - ", the value from the same column in the row above is
    ''' copied into it, unless that row also shows " - ". For example, focusing row 4 when row 3
    ''' holds a value copies row 3's CellValue. The guard RowIndex - 1 &gt; 0 requires RowIndex to
    ''' be at least 2.
    ''' </summary>
    Private Sub GridArchivos_CurrentCellControlGotFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) _
    Handles GridArchivos.CurrentCellControlGotFocus
        Try
            ' The empty inner Catch swallows every exception from this block, so the outer
            ' handlers never see failures here.
            Try
                'si estamos actualizando valores de condición, ponemos por defecto el valor de la anterior celda fijo... siempre que
                'la celda siguiente a actualizar oculta, sea nothing o blancos (del valor de casillas asociadas a condiciones)
                If Me.GridArchivos.CurrentCell.RowIndex - 1 > 0 AndAlso Me.GridArchivos.CurrentCell.ColIndex = 9 AndAlso Me.GridArchivos.CurrentCell.Renderer.ControlText = " - " Then
                    If Not Me.GridArchivos.Item(Me.GridArchivos.CurrentCell.RowIndex - 1, 9).Text = " - " Then
                        Me.GridArchivos.CurrentCell.Renderer.ControlValue = Me.GridArchivos.Item(Me.GridArchivos.CurrentCell.RowIndex - 1, 9).CellValue
                    End If
                End If
            Catch

            End Try

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                           , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridArchivos_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
      Handles GridArchivos.CurrentCellKeyDown
        Try

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError _
                                           , ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
