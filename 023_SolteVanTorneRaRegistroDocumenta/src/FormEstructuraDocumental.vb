' Extends the base document-structure form so that each action that changes the tree (add,
' replace, restore or delete a file, delete a folder or its files, drag, key, sign, full send) is
' followed by a save through the companion object in m_oFormCodeHijo, usually followed by clearing
' absolute and empty paths. Most overrides call the base implementation first and use its return
' value or a base flag to decide whether anything changed before saving. DesactivarGuardar
' brackets these operations: it locks buttons, check boxes and the context menu and sets
' m_bAnadiendoBorrandoFicheros, which Refrescar and the Closed handler read to skip their work
' while an operation runs. Errors are shown to the user, and those not already logged are first
' sent to the remote log; OperacionesSiError clears the change flag and reloads the view.
Imports Generic
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Databases
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Arquitectos
Namespace SolteVan.TorneRa.RegistroDocumental
Public Class FormEstructuraDocumental
    Inherits EvlaRex.RegistroDocumental.FormEstructuraDocumental

    ''' <summary>
    ''' Resource key for the message shown by both parameterised constructors when
    ''' m_bEsperandoImportacion is set.
    ''' </summary>
    Private Const KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION As String = "TextExpedienteEsperandoImportacion"
    Private Const KEY_MENSAJE_FIRMAR_OK As String = "TextFirmaOK"

    ''' <summary>
    ''' Companion object created by the parameterised constructors with a reference to this form; it
    ''' does the saving, path cleanup, navigation and context-menu work. Only
    ''' treeEstructura_AfterSelect tests it for Nothing, so a selection event that arrives before it
    ''' is assigned, or after a constructor failure, reaches the base handler only.
    ''' </summary>
    Friend m_oFormCodeHijo As FormEstructuraDocumentalCode
    Friend m_bEsperandoImportacion As Boolean = False
    Friend m_bFormLoad As Boolean

    ''' <summary>
    ''' Creates no companion object, so m_oFormCodeHijo stays Nothing for forms built this way.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base builds the form for the given file id first; the companion is created last, passing
    ''' Me so it can reach this form's controls and fields. Failures are shown but not rethrown, so
    ''' construction completes even with m_oFormCodeHijo left as Nothing.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer)
        MyBase.New(iIdExpediente)

        Try
            Dim oExpediente As New Expediente

            If m_bEsperandoImportacion Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION))
            End If
            m_oFormCodeHijo = New FormEstructuraDocumentalCode(Me)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the single-id constructor, with the document id also handed to the base
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New(iIdExpediente, iIdDocumento)

        Try
            Dim oExpediente As New Expediente

            If m_bEsperandoImportacion Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION))
            End If
            m_oFormCodeHijo = New FormEstructuraDocumentalCode(Me)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Form.OnLoad raises the Load event, so the base load work runs before the companion builds
    ''' the context menu; the file and title boxes are then put into view-only mode.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
            m_oFormCodeHijo.InicializarMenuContextual()
            textBoxExpediente.ChangeDisplayMode(DisplayModes.View)
            TextBoxTitulo.ChangeDisplayMode(DisplayModes.View)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Protected Overrides Sub FormEstructuraDocumental_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            MyBase.FormEstructuraDocumental_Load(sender, e)
            ' Repaints the form once the base load has filled it.
            MyBase.Refresh()
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion's save returns True only when it actually saved; path cleanup and the success
    ''' message depend on that. On any exception OperacionesSiError drops the pending-changes flag
    ''' and reloads the structure.
    ''' </summary>
    Protected Overrides Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If m_oFormCodeHijo.buttonGuardar_Click() Then
                m_oFormCodeHijo.BorrarRutasAbsolutas()
                m_oFormCodeHijo.BorrarRutasVacias()
                ' The working panel is hidden and repainted at once so it is not left drawn behind
                ' the modal success message.
                Me.WinPanelWorking.Visible = False
                Me.WinPanelWorking.Refresh()
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEstructuraGuardadaOK"))
            End If

        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError(sender, e)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while m_bAnadiendoBorrandoFicheros is True, that is, between DesactivarGuardar(True)
    ''' and DesactivarGuardar(False); in that case the call only resets the cursor in Finally.
    ''' </summary>
    Public Overrides Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If m_bAnadiendoBorrandoFicheros = False Then
                MyBase.Refrescar(sender, e)
                Me.WinPanelWorking.Visible = False
                ' A completed reload re-enables the save button, the check boxes and the context
                ' menu.
                DesactivarGuardar(False)
            End If
        Catch exLogSavedE As Log.LogSavedException
            Me.WinPanelWorking.Visible = False
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSavedE.Message)
        Catch ex As Exception
            Me.WinPanelWorking.Visible = False
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            MyBase.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The base handles the selection first. The context menu and the detail panels are refreshed
    ''' only when the companion exists and the base's m_bIgnorarEvento flag is clear, and the cursor
    ''' is reset only under that same flag, so programmatic selections leave both untouched.
    ''' </summary>
    Protected Overrides Function treeEstructura_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) As Boolean

        Try
            MyBase.treeEstructura_AfterSelect(sender, e)

            If m_oFormCodeHijo IsNot Nothing Then
                If Not m_bIgnorarEvento Then
                    m_oFormCodeHijo.m_oContextMenu_Update()
                    MyBase.DesplegarInfoDeFichero(True)
                    MyBase.DesplegarInfoDeDocumentoODirectorioOFichero(True)
                End If
            End If

        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            If Not m_bIgnorarEvento Then
                MyBase.Cursor = Cursors.Default
            End If
        End Try
    End Function

    ''' <summary>
    ''' An m_iIdExpediente of 0 means no file is loaded, so the user is told and the form closes
    ''' instead of navigating.
    ''' </summary>
    Public Overloads Overrides Sub m_MenuIrAExpediente_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_iIdExpediente <> 0 Then
                m_oFormCodeHijo.m_MenuIrAExpediente_Click()
            Else
                WinMsgForm.ShowError("Expediente inexistente.")
                MyBase.Close()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Controls are locked before the base runs so the user cannot start a second operation. The
    ''' base returns True once a file has been added; the progress bar is then started with a count
    ''' of 1 and the structure is saved with the Agregar action. Path cleanup runs whatever the base
    ''' returned.
    ''' </summary>
    Public Overrides Function m_MenuAniadirFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Boolean
        Try
            DesactivarGuardar(True)

            If MyBase.m_MenuAniadirFichero_Click(sender, e) Then
                m_oFormCodeHijo.InicializaLaBarra(1, ResourcesPool.GetString("TextIncorporando"))
                m_oFormCodeHijo.buttonGuardar_Click(ComponentesDeServidor.Constantes.TiposAcciones.Agregar)
            End If
            m_oFormCodeHijo.BorrarRutasAbsolutas()
            m_oFormCodeHijo.BorrarRutasVacias()
        Catch exBusiness As Generic.ServiceComponents.BusinessException
            ' Business errors add the server's user-facing message to the resource text.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAnadiendoFichero") & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            ' Finally ends tree batch updating, hides the working panel and unlocks the controls
            ' on every exit path, including after OperacionesSiError.
            MyBase.treeEstructura.EndUpdate()
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as adding a file, but the save carries the Sustituir action.
    ''' </summary>
    Public Overrides Function m_MenuSustituirFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Boolean
        Try
            DesactivarGuardar(True)
            If MyBase.m_MenuSustituirFichero_Click(sender, e) Then
                m_oFormCodeHijo.InicializaLaBarra(1, ResourcesPool.GetString("TextIncorporando"))
                m_oFormCodeHijo.buttonGuardar_Click(ComponentesDeServidor.Constantes.TiposAcciones.Sustituir)
            End If

            ' Path cleanup has its own Try so that an exception there does not reach the outer
            ' handlers and trigger OperacionesSiError.
            Try
                m_oFormCodeHijo.BorrarRutasAbsolutas()
                m_oFormCodeHijo.BorrarRutasVacias()
            Catch ex As Exception
                'Cuando me dan al botón cancelar, el temporizador está todavía sin crear y da NullPointerException.
                'Simplemente lo ignoro
            End Try

        Catch exBusiness As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAnadiendoFichero") & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
            MyBase.treeEstructura.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' No progress bar is started here, and path cleanup runs only after a successful restore;
    ''' EndUpdate is called at the end of the Try and again in Finally.
    ''' </summary>
    Public Overrides Function m_MenuRestaurarFichero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Boolean

        Try
            DesactivarGuardar(True)

            If MyBase.m_MenuRestaurarFichero_Click(sender, e) Then
                m_oFormCodeHijo.buttonGuardar_Click(ComponentesDeServidor.Constantes.TiposAcciones.RestaurarFichero)
                m_oFormCodeHijo.BorrarRutasAbsolutas()
                m_oFormCodeHijo.BorrarRutasVacias()
            End If
            MyBase.treeEstructura.EndUpdate()
        Catch exBusiness As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAnadiendoFichero") & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            MyBase.treeEstructura.EndUpdate()
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
        End Try
    End Function

    ''' <summary>
    ''' The flag is cleared before the base call, so the check that follows sees only what happened
    ''' during that call. On success the structure is saved again so the files carry the signed
    ''' document's fingerprint; Finally clears the flag again.
    ''' </summary>
    Public Overrides Sub m_MenuFirmar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_bSeHaFirmadoConExito = False
            MyBase.m_MenuFirmar_Click(sender, e)

            If m_bSeHaFirmadoConExito Then
                'Guardo los ficheros con la huella del documento que se ha firmado.
                DesactivarGuardar(True)
                Me.Cursor = Cursors.WaitCursor
                m_oFormCodeHijo.buttonGuardar_Click()
                WinPanelWorking.Visible = False
                Me.WinPanelWorking.Refresh()
            End If


        Catch exBusiness As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ResourcesPool.DefaultError & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            Me.Cursor = Cursors.Default
            m_bSeHaFirmadoConExito = False
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)

        End Try
    End Sub

    ''' <summary>
    ''' The base returns a String that CBool converts: "True" leads to a lock, save and cleanup,
    ''' "False" does nothing, and a string CBool cannot convert throws InvalidCastException, which
    ''' the general handler reports.
    ''' </summary>
    Public Overrides Function TreeEstructura_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) As String

        Try
            If CBool(MyBase.TreeEstructura_DragDrop(sender, e)) Then
                DesactivarGuardar(True)
                m_oFormCodeHijo.buttonGuardar_Click()
                m_oFormCodeHijo.BorrarRutasAbsolutas()
                m_oFormCodeHijo.BorrarRutasVacias()
            End If
        Catch exBusiness As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ResourcesPool.DefaultError & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            Me.Cursor = Cursors.Default
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)

        End Try

    End Function

    ''' <summary>
    ''' The companion checks for pending unsaved changes before the base performs the send. The
    ''' base's byte result picks the follow-up: 1 saves and confirms, 3 opens the technical data
    ''' view, 4 opens the document view, and 2 has no follow-up.
    ''' </summary>
    Public Overrides Function m_MenuEnvioCompleto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Byte
        Try

            m_oFormCodeHijo.ComprobarPendienteGuardar()

            Dim bResultado As Byte = MyBase.m_MenuEnvioCompleto_Click(sender, e)

            If bResultado = 2 Then
                'Falta firmar el documento. 
            End If
            If bResultado = 3 Then
                'No se pueden enviar los ficheros que actualmente se envían en menos de 5 segundos. Pasa a datos técnicos para modificar ese valor.
                m_oFormCodeHijo.MuestraDatosTecnicos()
            End If
            If bResultado = 4 Then
                'El usuario no tiene firma digital. Se le envía a la vista de edición del documento en la que puede generar su firma digital.
                m_oFormCodeHijo.m_MenuIrADocumento_Click()
            End If

            ' Only code 1 saves. The separate Ifs test one value, so at most one branch runs.
            If bResultado = 1 Then
                Me.Cursor = Cursors.WaitCursor
                m_oFormCodeHijo.buttonGuardar_Click()
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEnvioCompletoExito"))
            End If

        Catch exBusiness As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ResourcesPool.DefaultError & ": " & exBusiness.MessageForUser)
            OperacionesSiError(sender, e)
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            OperacionesSiError(sender, e)
        Finally
            Me.Cursor = Cursors.Default
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
        End Try
    End Function

    Public Overrides Sub m_MenuIrADocumento_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'No cargo la estructura pero sí me guardo los datos de la ventana al pasar de documento
            m_oFormCodeHijo.m_MenuIrADocumento_Click()
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub m_MenuIrAIncidencias_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'No cargo la estructura pero sí me guardo los datos de la ventana al pasar a Incidencias
            m_oFormCodeHijo.m_MenuIrAIncidencias_Click()
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion switches to the technical data view.
    ''' </summary>
    Public Overrides Sub m_MenuIrADatosTecnicos_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormCodeHijo.MuestraDatosTecnicos()
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion switches to the economic data view.
    ''' </summary>
    Public Overrides Sub m_MenuIrADatosEconomicos_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormCodeHijo.MuestraDatosEconomicos()
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base's result is returned unchanged, and any value above 0 leads to a save with the
    ''' Eliminar action. For example, 2 saves and returns 2, while an exception in the base leaves
    ''' iResultado at its default 0, so 0 is returned.
    ''' </summary>
    Public Overrides Function m_MenuBorrarFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Integer

        Dim iResultado As Integer

        Try
            iResultado = MyBase.m_MenuBorrarFichero_Click(sender, e)
            If iResultado > 0 Then
                'Cambio de estado y lo guardo
                MyBase.Cursor = Cursors.WaitCursor
                m_oFormCodeHijo.buttonGuardar_Click(ComponentesDeServidor.Constantes.TiposAcciones.Eliminar)
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            MyBase.treeEstructura.EndUpdate()
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
            MyBase.Cursor = Cursors.Default
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Relies on the base setting m_bCambiosEstructuraDocumental when the folder removal changed
    ''' the structure; only then is the structure saved.
    ''' </summary>
    Public Overrides Sub m_MenuBorrarDirectorio_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            MyBase.m_MenuBorrarDirectorio_Click(sender, e)
            If m_bCambiosEstructuraDocumental Then
                m_oFormCodeHijo.buttonGuardar_Click()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            MyBase.treeEstructura.EndUpdate()
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
        End Try
    End Sub

    ''' <summary>
    ''' The base's Object result is converted with CBool, and True triggers the locked save and
    ''' cleanup; a result CBool cannot convert throws and is reported by the general handler.
    ''' </summary>
    Public Overrides Function treeEstructura_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As Object

        Try
            If CBool(MyBase.treeEstructura_KeyDown(sender, e)) Then
                DesactivarGuardar(True)
                m_oFormCodeHijo.buttonGuardar_Click()
                m_oFormCodeHijo.BorrarRutasAbsolutas()
                m_oFormCodeHijo.BorrarRutasVacias()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.WinPanelWorking.Visible = False
            DesactivarGuardar(False)
        End Try


    End Function

    ''' <summary>
    ''' The companion's close handling is skipped while a file operation still holds the lock flag.
    ''' </summary>
    Private Sub FormEstructuraDocumental_Closed1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            If Not m_bAnadiendoBorrandoFicheros Then
                m_oFormCodeHijo.OnClose()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored while the base is changing controls itself (m_bIgnorarEvento); otherwise the
    ''' companion switches the historic view under a wait cursor.
    ''' </summary>
    Protected Overrides Sub chkHistorico_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not m_bIgnorarEvento Then
                Me.Cursor = Cursors.WaitCursor
                m_oFormCodeHijo.chkHistorico_CheckedChanged()
                WinPanelWorking.Visible = False
            End If
        Catch exLogSaved As Log.LogSavedException
            Me.WinPanelWorking.Visible = False
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
            OperacionesSiError(sender, e)
        Catch ex As Exception
            Me.WinPanelWorking.Visible = False
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError(sender, e)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' True locks the save and cancel buttons, both check boxes and the context menu, and raises
    ''' m_bAnadiendoBorrandoFicheros. False releases them, but the save button stays disabled while
    ''' the historic view is checked. Unexpected errors are logged and rethrown as
    ''' LogSavedException, so callers show the message without logging again.
    ''' </summary>
    Private Sub DesactivarGuardar(ByVal bDesactivar As Boolean)
        Try
            If bDesactivar Then
                buttonGuardar.Enabled = False
                buttonCancelar.Enabled = False
                chkHistorico.Enabled = False
                chkExpandir.Enabled = False
                m_bAnadiendoBorrandoFicheros = True
                m_oContextMenu.Enabled = False
            Else
                If Not chkHistorico.Checked Then
                    buttonGuardar.Enabled = True
                End If

                buttonCancelar.Enabled = True
                chkHistorico.Enabled = True
                chkExpandir.Enabled = True
                m_bAnadiendoBorrandoFicheros = False
                m_oContextMenu.Enabled = True
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clears the pending-changes flag before calling Refrescar, so the reload does not treat the
    ''' failed changes as pending.
    ''' </summary>
    Private Sub OperacionesSiError(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WinPanelWorking.Visible = False

        m_bCambiosEstructuraDocumental = False
        Refrescar(sender, e)
    End Sub

    ''' <summary>
    ''' The menu handlers called by these panel buttons already show their own errors; here a
    ''' LogSavedException is swallowed and anything else is only logged.
    ''' </summary>
    Private Sub buttonInfoDirectorioAnadirFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoDirectorioAnadirfichero.Click

        Try
            m_MenuAniadirFichero_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try

    End Sub

    Private Sub buttonInfoFicheroSustituir_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoFicheroSustituir.Click
        Try
            m_MenuSustituirFichero_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    Private Sub buttonInfoFicheroExcluir_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoFicheroExcluir.Click
        Try
            m_MenuBorrarFichero_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Saves only when the base reports a structural change; unlike the other delete handlers it
    ''' does not lock the controls, hide the panel or end tree updating.
    ''' </summary>
    Protected Overrides Sub m_MenuBorrarArchivosDirectorio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            MyBase.m_MenuBorrarArchivosDirectorio(sender, e)
            If m_bCambiosEstructuraDocumental Then
                m_oFormCodeHijo.buttonGuardar_Click()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The document, file and folder panels each have a sign button, and all three share
    ''' m_MenuFirmar_Click.
    ''' </summary>
    Private Sub buttonInfoDocFirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoDocFirmar.Click
        Try
            m_MenuFirmar_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    Private Sub buttonInfoFicheroFirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoFicheroFirmar.Click
        Try
            m_MenuFirmar_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    Private Sub buttonInfoDirectorioFirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoDirectoriofirmar.Click
        Try
            m_MenuFirmar_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The panel's prepare-to-send button runs the full-send flow.
    ''' </summary>
    Private Sub buttonInfoDocEnvioCompleto_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonInfoDocPrepararParaEnviar.Click
        Try
            m_MenuEnvioCompleto_Click(sender, e)
        Catch exLogSaved As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The companion creates the new document inside the current file.
    ''' </summary>
    Protected Overrides Sub m_MenuNuevoDocumento_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_iIdExpediente <> 0 Then
                Dim iIdDocumento As Integer = m_iIdDocumento
                m_oFormCodeHijo.MenuNuevoDocumento(m_iIdExpediente)

            Else
                WinMsgForm.ShowError("Expediente inexistente.")
                MyBase.Close()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The document id is captured before the companion creates the new assignment. If
    ''' m_iIdDocumento has changed afterwards, for example from 10 to 11, the last child of the
    ''' first root node is selected and the base's new-document flow starts. If the id is unchanged,
    ''' nothing further happens.
    ''' </summary>
    Protected Overrides Sub m_MenuNuevoEncargo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_iIdExpediente <> 0 Then
                Dim iIdDocumento As Integer = m_iIdDocumento
                m_oFormCodeHijo.MenuNuevoEncargo(m_iIdExpediente)
                If iIdDocumento <> m_iIdDocumento Then
                    'Selecciono el nodo y el punto de organización para poder crear el primer documento
                    Try
                        ' The inner Try swallows failures here, so the assignment already created
                        ' is not reported as an error.
                        If MyBase.treeEstructura.Nodes.Count > 0 Then
                            MyBase.treeEstructura.SelectedNode = MyBase.treeEstructura.Nodes.Item(0).LastNode
                            MyBase.m_MenuNuevoDocumento_Click(sender, e)
                        End If
                    Catch ex As Exception

                    End Try
                End If

            Else
                WinMsgForm.ShowError("Expediente inexistente.")
                MyBase.Close()
            End If
        Catch exLogSaved As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the assignment only when the user's setting for work in modal windows is on.
    ''' </summary>
    Protected Overrides Sub WinLinkLabelTipoEncomenda_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            If EvlaRex.ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                m_oFormCodeHijo.m_MenuIraEncargo_Click()
            End If
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Public entry point that starts the new-assignment or new-document flow with no sender or
    ''' event args. Errors already shown are swallowed, and others are only logged.
    ''' </summary>
    Public Sub NuevoTrabajo(ByVal bEncargo As Boolean)
        Try
            If bEncargo Then
                m_MenuNuevoEncargo_Click(Nothing, Nothing)
            Else
                m_MenuNuevoDocumento_Click(Nothing, Nothing)
            End If
        Catch exLogSaved As Log.LogSavedException
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

End Class

End Namespace
