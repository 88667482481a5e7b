' Shows a dialog whose document structure tree is filled and handled by a companion code object.
' This form builds the controls, fixes the screen mode, and turns the companion's answers into a
' dialog result and two read-back values. The constructor lays out every control before it creates
' the companion, so the companion finds them ready. Each event handler only forwards to the
' companion. After an OK close, the caller reads the selected node's path and structure id, which
' fall back to an empty string and zero. Multiple selection is turned on only for the
' excluded-files mode.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log.Client.LogClient

''' <summary>
''' Picks nodes of a document's structure tree (FormEstructuraDocumentalSeleccionArbolCode loads the
''' tree and answers Aceptar): in Normal mode one file whose server path and structure id the caller
''' reads (RutaSelectedNode, IdEstructuraSelectedNode); in Excluidos mode the excluded files to restore,
''' with a "select all" box.
''' </summary>
Public Class FormEstructuraDocumentalSeleccionArbol
    Inherits WinForm

    ''' <summary>
    ''' Normal is 1 and Excluidos is 2. The constructor derives m_bMultiselect from this value, so
    ''' adding a mode also means deciding what that flag becomes.
    ''' </summary>
    Public Enum TiposModoPantalla
        Normal = 1
        Excluidos = 2
    End Enum

    ''' <summary>
    ''' These are Friend rather than Private because the constructor passes only Me to the
    ''' companion, which reads the ids and the mode back from these fields.
    ''' </summary>
    Friend m_IdExpediente As Integer
    Friend m_IdDocumento As Integer
    Friend m_bModoPantalla As TiposModoPantalla
    Friend m_bMultiselect As Boolean

    Friend WithEvents treeEstructura As MultiSelectTreeview
    Friend WithEvents CheckBoxSeleccionarTodos As WinCheckBox
    Friend WithEvents ButtonAceptar As WinButton
    Friend WithEvents ButtonCancelar As WinButton
    Friend Labeltitulo As WinLabel
    Friend ImageListIconos As ImageList

    Private m_oFrmCode As FormEstructuraDocumentalSeleccionArbolCode

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iModoPantalla As TiposModoPantalla)
        MyBase.New()
        m_IdExpediente = iIdExpediente
        m_IdDocumento = iIdDocumento
        m_bModoPantalla = iModoPantalla
        ' True only for Excluidos. Normal, or any other value cast to the enum, gives False.
        m_bMultiselect = (iModoPantalla = TiposModoPantalla.Excluidos)

        Me.treeEstructura = New MultiSelectTreeview
        Me.CheckBoxSeleccionarTodos = New WinCheckBox
        Me.ButtonAceptar = New WinButton
        Me.ButtonCancelar = New WinButton
        Me.Labeltitulo = New WinLabel
        Me.ImageListIconos = New ImageList
        Me.SuspendLayout()
        Me.Labeltitulo.Location = New Point(12, 8)
        Me.Labeltitulo.Size = New Size(460, 20)
        ' The title key is the same in both modes.
        Me.Labeltitulo.ResourceKeyForText = "TextSeleccionExcluidos"
        Me.treeEstructura.Location = New Point(12, 32)
        Me.treeEstructura.Size = New Size(460, 360)
        ' The tree points at the same ImageList instance that the companion is asked to initialise
        ' at the end of the constructor.
        Me.treeEstructura.ImageList = Me.ImageListIconos
        Me.CheckBoxSeleccionarTodos.Location = New Point(12, 400)
        Me.CheckBoxSeleccionarTodos.Size = New Size(200, 24)
        Me.CheckBoxSeleccionarTodos.ResourceKeyForText = "TextSeleccionarTodos"
        Me.ButtonAceptar.Location = New Point(292, 400)
        Me.ButtonAceptar.Size = New Size(86, 26)
        Me.ButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.ButtonCancelar.Location = New Point(386, 400)
        Me.ButtonCancelar.Size = New Size(86, 26)
        Me.ButtonCancelar.ResourceKeyForText = "TextCancelar"
        ' With CancelButton set below, both Escape and this button close a modal dialog with
        ' Cancel, and no handler runs. Aceptar has no DialogResult, so it closes the dialog only
        ' when its handler sets one.
        Me.ButtonCancelar.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Me.Labeltitulo, Me.treeEstructura, Me.CheckBoxSeleccionarTodos, Me.ButtonAceptar, Me.ButtonCancelar})
        Me.CancelButton = Me.ButtonCancelar
        Me.ClientSize = New Size(484, 438)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ResumeLayout(False)

        ' The companion is created last, after every control exists, because it receives the whole
        ' form.
        m_oFrmCode = New FormEstructuraDocumentalSeleccionArbolCode(Me)
        m_oFrmCode.InicializarImageList()
    End Sub

    ''' <summary>Server path of the picked file ("" when none is picked).</summary>
    Public ReadOnly Property RutaSelectedNode() As String
        Get
            Dim oValor As Object
            ' No selection, a missing attribute and a database null all give "", so callers cannot
            ' tell them apart.
            If treeEstructura.SelectedNode Is Nothing Then Return ""
            oValor = m_oFrmCode.ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.ArchivoRutaServidor)
            If oValor Is Nothing OrElse oValor Is DBNull.Value Then Return ""
            Return CStr(oValor)
        End Get
    End Property

    ''' <summary>Structure id of the picked node (0 when none is picked).</summary>
    Public ReadOnly Property IdEstructuraSelectedNode() As Integer
        Get
            Dim oValor As Object
            If treeEstructura.SelectedNode Is Nothing Then Return 0
            oValor = m_oFrmCode.ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EstructuraIdEstructura)
            If oValor Is Nothing OrElse oValor Is DBNull.Value Then Return 0
            Return CInt(oValor)
        End Get
    End Property

    Private Sub FormEstructuraDocumentalSeleccionArbol_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' A LogSavedException is shown with its own message. Any other exception is first
            ' written to the remote log and then shown as the default error. Every handler below
            ' follows the same pattern.
            m_oFrmCode.Load()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ButtonAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAceptar.Click
        Try
            ' Setting DialogResult closes a modal dialog with OK. When Aceptar returns False, the
            ' dialog stays open for another choice.
            If m_oFrmCode.Aceptar() Then Me.DialogResult = DialogResult.OK
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub treeEstructura_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles treeEstructura.DoubleClick
        Try
            m_oFrmCode.treeEstructura_DoubleClick()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>"Select all" ticks (or leaves) every file node of the tree.</summary>
    Private Sub CheckBoxSeleccionarTodos_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxSeleccionarTodos.CheckedChanged
        Try
            ' Only the root nodes are passed here, so reaching deeper file nodes depends on the
            ' companion method. The checkbox's Checked value is not read, so ticking and unticking
            ' make the same calls.
            For Each tNode As TreeNode In treeEstructura.Nodes
                m_oFrmCode.SeleccionarNodosSegunAtributo(tNode, TipoAtributos.TipoNodo, TipoNodo.Fichero)
            Next
            ' The repaint runs once, after all roots are processed, rather than once per node.
            m_oFrmCode.RepintaSeleccionados()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
