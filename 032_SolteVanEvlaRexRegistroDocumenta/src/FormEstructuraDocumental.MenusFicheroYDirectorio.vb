' Handles the menu, button, tree and checkbox events of the document-structure form, and nearly
' every handler forwards its work to m_oFrmCode, the FormEstructuraDocumentalCode helper that
' CommonInit builds around this form. Each handler uses the same error pattern: a
' LogSavedException is shown with its message under the default error, and any other exception is
' first saved to the remote log and then shown without detail. The delete, add, replace, restore,
' reorder, save and history handlers also call OperacionesSiError after the message. The other
' handlers only show the message. Handlers call m_oFrmCode directly, so CommonInit has to have run
' successfully before any of them fires.
Imports Generic
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Windows.Forms
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class FormEstructuraDocumental
    Inherits WinForm
    Implements IContextMenuProvider, IResourceKeys, ISolapa


#Region "Variables Formulario"

#End Region

#Region "Inicializaciones"

    ''' <summary>
    ''' Errors here are shown, not rethrown, so a failure before the helper is built leaves
    ''' m_oFrmCode as Nothing while the form stays open.
    ''' </summary>
    Private Sub CommonInit()

        Try
            'Antes que nada mapeamos las keys que tendremos que utilizar a las propiedades del objeto
            Me.SetResourceKeys()
            ' The helper gets a reference to this form so it can read and change its controls, and
            ' it is the one shared object every handler below calls into.
            m_oFrmCode = New FormEstructuraDocumentalCode(Me)

            ' Lets the user rename tree nodes in place by editing their labels.
            treeEstructura.LabelEdit = True

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Bound through its Handles clause to the directory panel button. The menu handlers below have
    ''' no Handles clause, so they run only once attached to an event.
    ''' </summary>
    Protected Friend Overridable Sub m_MenuBorrarArchivosDirectorio(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonInfoDirectorioBorrarArchivos.Click
        Try

            m_oFrmCode.BorrarArchivosCarpeta()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            ' Runs after the message box is closed, so the user sees the error before the form's
            ' recovery steps take place.
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Directory deletion is delegated as a whole to the helper. A failure gets the same recovery
    ''' call as the file operations.
    ''' </summary>
    Public Overridable Sub m_MenuBorrarDirectorio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuBorrarDirectorio_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    Public Sub m_MenuBorrarDirectorioFaseTemporal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the helper's result on success. Any caught exception falls through to Return False
    ''' after the message and OperacionesSiError, so callers get False on failure.
    ''' </summary>
    Public Overridable Function m_MenuAniadirFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try
            Return m_oFrmCode.m_MenuAniadirFichero_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
        ' Reached only after an exception has been handled.
        Return False
    End Function

    ''' <summary>
    ''' Same contract as adding a file: the helper's Boolean on success, False after any handled
    ''' error.
    ''' </summary>
    Public Overridable Function m_MenuSustituirFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try

            Return m_oFrmCode.m_MenuSustituirFichero_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The result starts as the Boolean default False. It stays False when SelectedNodes is empty
    ''' or when an exception occurs before the first node is marked. With two selected nodes, both
    ''' receive the attribute and the result is True.
    ''' </summary>
    Public Overridable Function m_MenuRestaurarFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try
            ' Marks the selected files to be restored; True when there is one, so the caller saves the action.
            For Each oNodo As TreeNode In treeEstructura.SelectedNodes
                ' The attribute is set node by node, so a multi-selection marks every selected
                ' file with the same restore action, stored under the "IDTIPOACCION" key as a
                ' Byte.
                AsignarAtributoANodo(oNodo, "IDTIPOACCION", TipoAtributos.IdTipoAccion, False, GetType(System.Byte), ComponentesDeServidor.Constantes.TiposAcciones.RestaurarFichero)
                m_MenuRestaurarFichero_Click = True
            Next
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours, this returns an Integer from the helper. After a handled exception it
    ''' falls through to Return 0, once the message and OperacionesSiError have run.
    ''' </summary>
    Public Overridable Function m_MenuBorrarFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Integer
        Try

            Return m_oFrmCode.m_MenuBorrarExcluirFichero_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Moving a file up in order is left entirely to the helper, and errors trigger the recovery
    ''' operations.
    ''' </summary>
    Public Overridable Sub m_MenusubirordenFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_menuSubirOrdenfichero_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the move-up handler, calling the helper's move-down routine with the same error
    ''' handling.
    ''' </summary>
    Public Overridable Sub m_MenubajarordenFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_menuBajarOrdenfichero_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' This and the next three handlers only show errors and skip OperacionesSiError, so a failure
    ''' leaves the form as the helper left it.
    ''' </summary>
    Friend Sub m_MenuVisar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuVisar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens an existing compendium through the helper.
    ''' </summary>
    Friend Sub m_MenuAbrirCompendio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuAbrirCompendio_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The wait cursor is set before the helper starts, so it is visible while the compendium is
    ''' generated.
    ''' </summary>
    Friend Sub m_MenuGenerarCompendio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            m_oFrmCode.m_MenuGenerarCompendio_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Denial of the visa is delegated to the helper, with display-only error handling.
    ''' </summary>
    Friend Sub m_MenuDenegarVisado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuDenegarVisado_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the selection highlighting when the button goes down, before the later MouseUp
    ''' handling runs.
    ''' </summary>
    Private Sub treeEstructura_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeEstructura.MouseDown
        Try
            m_oFrmCode.RepintaSeleccionados()
            ' The inner Try discards any exception from reading the node-type attribute of the
            ' selected node, so that failure shows no message box.
            Try
                If treeEstructura.SelectedNode IsNot Nothing AndAlso m_oFrmCode.ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                End If
            Catch ex As Exception

            End Try
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Expanding or collapsing the tree is left to the helper whenever the checkbox changes.
    ''' </summary>
    Private Sub chkExpandir_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExpandir.CheckedChanged
        Try
            m_oFrmCode.chkExpandir_CheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Saving is delegated to the helper. A failed save runs the recovery operations after the
    ''' message.
    ''' </summary>
    Protected Overridable Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_oFrmCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Close can run the form's closing logic, and an exception raised there is reported like in
    ''' the other handlers.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Toggling the history view reloads through the helper, and a failure runs the recovery
    ''' operations.
    ''' </summary>
    Protected Overridable Sub chkHistorico_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHistorico.CheckedChanged
        Try
            m_oFrmCode.chkHistorico_CheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Me.OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Me.OperacionesSiError()
        End Try
    End Sub


    ''' <summary>
    ''' Thin wrapper that builds the initial structure through the helper and only reports errors.
    ''' </summary>
    Private Sub InicializarEstructuraDocumental()
        Try
            m_oFrmCode.InicializarEstructura()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The working panel is hidden on the success path and in every Catch, so it does not stay
    ''' visible after an error. BusinessException is caught first and shown with its own user
    ''' message. Because VB uses the first matching Catch, it has to sit above the general Exception
    ''' branch to be reached.
    ''' </summary>
    Public Overridable Sub MarcarEnvioCompletoEnArbol(ByVal tNodeRaiz As TreeNode)
        Try
            m_oFrmCode.MarcarEnvioCompletoEnArbol(tNodeRaiz, 0)
            WinPanelWorking.Visible = False
        Catch orEx As BusinessException
            WinMsgForm.ShowError(orEx.MessageForUser)
            WinPanelWorking.Visible = False
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            WinPanelWorking.Visible = False
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            WinPanelWorking.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' The base call applies the requested mode first. Forcing the case-file and title boxes
    ''' afterwards means they end up in VIEW whatever mode was requested.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
            Me.textBoxExpediente.ChangeDisplayMode(DisplayModes.VIEW)
            Me.TextBoxTitulo.ChangeDisplayMode(DisplayModes.VIEW)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Navigation to a document goes through the helper, and errors are only displayed.
    ''' </summary>
    Public Overridable Sub m_MenuIrADocumento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuIrADocumento_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a child form through OnFormShow with True, and Friend access limits callers to this
    ''' assembly.
    ''' </summary>
    Friend Sub MostrarFormulario(ByVal frm As WinForm)
        Try
            OnFormShow(frm, True)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The helper's MouseUp logic runs before the repaint, so the highlighting shows the selection
    ''' as the helper leaves it.
    ''' </summary>
    Private Sub treeEstructura_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeEstructura.MouseUp
        Try
            m_oFrmCode.treeEstructura_MouseUp()
            m_oFrmCode.RepintaSeleccionados()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The caption joins the trimmed "TextEstDoc" text with the case-file box text, while FormId
    ''' uses the numeric id. If the resource reads "Estructura ", the box shows "E-12" and the id is
    ''' 45, then Text becomes "Estructura E-12" and FormId becomes "Estructura 45".
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            Me.Text = ResourcesPool.GetString("TextEstDoc").Trim & " " & Me.textBoxExpediente.Text
            Me.FormId = ResourcesPool.GetString("TextEstDoc").Trim & " " & m_iIdExpediente.ToString
            'Ponemos los textos del form en el idioma adecuado
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The helper runs after the base class has set the form texts, so its own texts are
            ' applied last.
            m_oFrmCode.ChangeLanguage()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base runs first so VisibleChanged subscribers are notified. The Nothing check covers
    ''' visibility changes that happen before CommonInit has created the helper, or after it failed
    ''' to.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            If m_oFrmCode IsNot Nothing Then m_oFrmCode.OnVisibleChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the visa communications through the helper and reports errors without recovery steps.
    ''' </summary>
    Private Sub ComprobarComunicacionesVisado()
        Try
            m_oFrmCode.ComprobarComunicacionesVisado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
