' A modal dialog that shows two trees side by side, treeEstructuraUltimaVersion (labelled with the
' key "TextUltimaVersion") and TreeEstructura (labelled "TextDocumentacionEnTramite"), for the
' expediente and documento ids given to the constructor. The form only routes events: each handler
' passes the work to a FormEstructuraDocumentalCompararVersionesCode, which is built with a
' reference to this form, and wraps the call in the same error pattern. Selecting in the version
' tree selects the related nodes in the other tree, but only after Load has finished. Aceptar
' closes with OK only when a version node is selected and the code object accepts.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports System.Windows.Forms

Public Class FormEstructuraDocumentalCompararVersiones
    Implements IResourceKeys

    ''' <summary>
    ''' Assigned before InitializeComponent and before the code object is constructed, so both ids
    ''' are already set when that object is created and when Load runs.
    ''' </summary>
    Friend m_IdExpediente As Integer
    Friend m_IdDocumento As Integer

    ''' <summary>
    ''' Stays False until m_oFrmCode.Load() returns without an exception, and the version tree's
    ''' AfterSelect does nothing while it is False. If Load throws, the flag is never set and that
    ''' handler stays inactive for the life of the form.
    ''' </summary>
    Friend m_bFormLoad As Boolean

    ''' <summary>
    ''' Despite the prefix this holds a Color. It is parsed from the RGB string "121,158,192" and is
    ''' used as TreeEstructura's SelectedNodeBackColor only while the related nodes are being
    ''' selected and repainted.
    ''' </summary>
    Friend m_bBackColorTreeNodeSel As Color
    'Formulario que realiza la gestion de eventos.
    Private m_oFrmCode As FormEstructuraDocumentalCompararVersionesCode

#Region "Constructor"

    ''' <summary>
    ''' Constructor del formulario
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        ' The order matters: ids first, then the controls, then resource keys on those controls,
        ' and the code object last, once the form it receives is fully built.
        MyBase.New()

        ' Errors here are shown but not rethrown, so the caller still gets a form instance back.
        Try

            m_IdExpediente = iIdExpediente
            m_IdDocumento = iIdDocumento

            'Inicializar los componentes
            InitializeComponent()

            'Asignar los resorcekeys
            Me.SetResourceKeys()

            'Obtiene los colores de la aplicación
            m_bBackColorTreeNodeSel = Generic.ServiceComponents.Utilities.ColorStringToRGB("121,158,192")

            'Crear codeform.
            m_oFrmCode = New FormEstructuraDocumentalCompararVersionesCode(Me)

        Catch oLogEx As LogSavedException
            ' A LogSavedException is only shown with its own message. Every other exception is
            ' first written to the remote log and then shown with the generic error text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "IResourceKeys"

    ''' <summary>
    ''' Only assigns resource keys to the buttons, labels and the form itself. No text is looked up
    ''' here.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.winButtonCancelar.ResourceKeyForText = "TextCancel"
        Me.Labeltitulo.ResourceKeyForText = "TextCompararVersiones"
        Me.ResourceKeyForText = "TextMenuCompararVersiones"
        Me.labelUltimaVersion.ResourceKeyForText = "TextUltimaVersion"
        Me.labelDocumentoActual.ResourceKeyForText = "TextDocumentacionEnTramite"

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try

            ' The title is assigned before the base call, so whatever the base ChangeLanguage does
            ' to the form runs after this assignment.
            Me.Text = ResourcesPool.GetString("TextRecuperarArchivosExcluidos")
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "events"

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' m_bFormLoad is set only on the line after this call, so an exception in Load skips
            ' it.
            Me.m_oFrmCode.Load()
            Me.m_bFormLoad = True

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click

        Try
            ' With no selection, or a null selection, in the version tree the click does nothing:
            ' there is no message and the form stays open. A False result from Aceptar also keeps
            ' the form open.
            If Not Me.treeEstructuraUltimaVersion.SelectedNodes Is Nothing AndAlso Me.treeEstructuraUltimaVersion.SelectedNodes.Count > 0 Then

                If Me.m_oFrmCode.Aceptar() Then
                    ' DialogResult is set before Close so that the caller of ShowDialog receives
                    ' OK.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If

            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles winButtonCancelar.Click
        Try

            ' Closes without setting DialogResult in this handler.
            Me.Close()

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The flow is: normalise the multiselection in the version tree, select the related nodes in
    ''' TreeEstructura, repaint the selections of both trees, and suppress drawing of both trees for
    ''' the whole sequence.
    ''' </summary>
    Private Sub treeEstructuraUltimaVersion_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeEstructuraUltimaVersion.AfterSelect
        Try

            ' The Finally always restores the Default cursor, including when m_bFormLoad is False
            ' and nothing else runs.
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If Me.m_bFormLoad Then

                ' BeginUpdate on both trees stops each intermediate selection and colour change
                ' from repainting. Each call is paired with an EndUpdate further down.
                Me.treeEstructuraUltimaVersion.BeginUpdate()

                Me.TreeEstructura.BeginUpdate()

                'Comprueba que ha hecho multiselección
                Me.m_oFrmCode.ComprobarMultiSeleccion(Me.treeEstructuraUltimaVersion)

                'Repinta los selecionados( si antes no los tenia selecionados , perderian el color de seleccion)
                If Me.TreeEstructura.Nodes.Count > 0 Then

                    ' Clearing SelectedNode first means the related nodes are selected starting
                    ' from no focused node in TreeEstructura. When TreeEstructura has no nodes
                    ' this whole block is skipped, but the version tree is still repainted below.
                    Me.TreeEstructura.SelectedNode = Nothing

                    'Pone el color de backcolor a los nodos seleccionados
                    Me.TreeEstructura.SelectedNodeBackColor = m_bBackColorTreeNodeSel

                    ' Runs while SelectedNodeBackColor holds the custom colour. Once the repaint
                    ' below is done, the property goes back to SystemColors.Highlight.
                    Me.m_oFrmCode.SeleccionarArchivosEnDocumentoActualRelacionadosConArchivoEnVersion()

                    Me.m_oFrmCode.RepintaSeleccionados(Me.TreeEstructura)

                    'Cuando ya estan seleccionados las archivos , Cambia el color
                    Me.TreeEstructura.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight

                End If

                ' Runs whether or not TreeEstructura had nodes, so the version tree's own
                ' selection is always repainted.
                Me.m_oFrmCode.RepintaSeleccionados(Me.treeEstructuraUltimaVersion)

                Me.treeEstructuraUltimaVersion.EndUpdate()

                Me.TreeEstructura.EndUpdate()

            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' In this tree a key press checks the multiselection first and then repaints, so the repaint
    ''' sees the selection after the check.
    ''' </summary>
    Public Sub treeEstructuraUltimaVersion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeEstructuraUltimaVersion.KeyDown
        Try
            Me.m_oFrmCode.ComprobarMultiSeleccion(Me.treeEstructuraUltimaVersion)
            Me.m_oFrmCode.RepintaSeleccionados(Me.treeEstructuraUltimaVersion)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Mouse handlers only repaint and do not run the multiselection check. That check happens in
    ''' AfterSelect and KeyDown.
    ''' </summary>
    Private Sub treeEstructuraUltimaVersion_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeEstructuraUltimaVersion.MouseUp

        Try

            Me.m_oFrmCode.RepintaSeleccionados(Me.treeEstructuraUltimaVersion)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Repaints on mouse down as well as mouse up, so the selection is drawn again before and after
    ''' the click changes it.
    ''' </summary>
    Private Sub treeEstructuraUltimaVersion_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeEstructuraUltimaVersion.MouseDown
        Try

            Me.m_oFrmCode.RepintaSeleccionados(Me.treeEstructuraUltimaVersion)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Passes TreeEstructura.SelectedNode, which can be Nothing if no node is focused. The same
    ''' code-object method serves double-click and Enter in both trees.
    ''' </summary>
    Private Sub treeEstructura_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeEstructura.DoubleClick
        Try

            Me.m_oFrmCode.treeEstructura_DoubleClick(Me.TreeEstructura.SelectedNode)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared as a Function returning Object but has no Return statement, so it returns Nothing.
    ''' Enter triggers the same action as a double-click, on the version tree's SelectedNode.
    ''' </summary>
    Public Overridable Function treeEstructuraVersion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As Object Handles treeEstructuraUltimaVersion.KeyDown
        Try

            Me.m_oFrmCode.ComprobarMultiSeleccion(Me.treeEstructuraUltimaVersion)
            Me.m_oFrmCode.RepintaSeleccionados(Me.treeEstructuraUltimaVersion)

            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Me.m_oFrmCode.treeEstructura_DoubleClick(Me.treeEstructuraUltimaVersion.SelectedNode)
            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Function

    Private Sub treeEstructuraVersion_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeEstructuraUltimaVersion.DoubleClick
        Try

            Me.m_oFrmCode.treeEstructura_DoubleClick(Me.treeEstructuraUltimaVersion.SelectedNode)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Has no m_bFormLoad check, unlike the version tree's AfterSelect, so it passes every
    ''' selection change in TreeEstructura to the code object.
    ''' </summary>
    Private Sub treeEstructura_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeEstructura.AfterSelect
        Try

            Me.m_oFrmCode.treeEstructura_AfterSelect()

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Puts the form cursor back to Default after every call, even though this handler
            ' never sets a wait cursor.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the version tree's KeyDown: check the multiselection, repaint, then treat
    ''' Enter as a double-click on TreeEstructura's SelectedNode.
    ''' </summary>
    Public Sub treeEstructura_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeEstructura.KeyDown
        Try

            Me.m_oFrmCode.ComprobarMultiSeleccion(Me.TreeEstructura)
            Me.m_oFrmCode.RepintaSeleccionados(Me.TreeEstructura)
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Me.m_oFrmCode.treeEstructura_DoubleClick(Me.TreeEstructura.SelectedNode)
            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Like the version tree, TreeEstructura repaints on both mouse up and mouse down without
    ''' running the multiselection check.
    ''' </summary>
    Private Sub treeEstructura_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeEstructura.MouseUp

        Try

            Me.m_oFrmCode.RepintaSeleccionados(Me.TreeEstructura)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub treeEstructura_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeEstructura.MouseDown
        Try

            Me.m_oFrmCode.RepintaSeleccionados(Me.TreeEstructura)

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

End Class
