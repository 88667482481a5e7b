' Generates, opens and exports compendium PDFs for the expediente or document selected in the
' structure tree of m_frm. Each entry point reads ids from the selected node's attributes. It then
' gets the latest entrega from EstructuraDocumental.BuscarUltimaEntrega through a two-slot Object
' array (number, name) and hands it to CacheEngine or EstructuraDocumental to build the output.
' Generating into the local cache can then open the PDF, list files removed in the entrega, flag
' the document En_Revision and append a line to the visado control log. Exporting writes into a
' user-chosen folder under Exp_<code>\<id>_<title> subfolders.
Imports System.Configuration
Imports Generic
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormEstructuraDocumentalCode




    ''' <summary>
    ''' Sets the En_Revision field of the document to 1 when its state allows it. This happens
    ''' without asking when the workflow owner returned by GetWorkflowTitularidadVisadorObjeto
    ''' equals the connected user's entity id. For anyone else it happens only after the user
    ''' confirms. It reads the selected tree node, so the document node must still be selected.
    ''' </summary>
    Private Sub MarcarSiProcedeEnRevision(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Dim ocDocumento As New Documento

        ' Nothing happens unless ComprobarEstados reports the DocFirmadoEnConforme state for this
        ' document. OrElse skips the confirmation dialog entirely when the caller is the owner.
        Try

            ' antes comprobamos que la ultima entrega no esté firmada
            If ocDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DocFirmadoEnConforme) Then

                ' comprobamos que el que intenta bloquear es el propietario o preguntamos si quiere hacerlo
                If ocDocumento.GetWorkflowTitularidadVisadorObjeto(iIdExpediente, iIdDocumento) = EstadoDeUsuario.IdEntidadUsuario OrElse _
                    WinMsgForm.ShowQuestion("¿Marcar Traballo como En revisión? Esto impide Auto Retención.", MessageBoxButtons.YesNo) = DialogResult.Yes Then

                    ' bloqueamos la ultima entrega
                    ocDocumento.UpdateValorCampoEnDocumento(iIdExpediente, iIdDocumento, "En_Revision", CStr(1), EstadoDeUsuario.UsuarioConectado)

                    ' Mirrors the stored flag in the UI: it shows the En Revisión menu picture and
                    ' records an EnRevision Boolean attribute on the selected node, so the tree
                    ' reflects the change without reloading.
                    Me.m_frm.m_MenuEnRevision.PictureVisible = True
                    ' almacenamos como atributo el estado de marcado de enrevisión
                    AsignarAtributoANodo(Me.m_frm.treeEstructura.SelectedNode, "En_Revision", TipoAtributos.EnRevision, True, GetType(Boolean), True)

                End If

            End If

        Catch ex As Log.LogSavedException
            ' An exception already sent to the log passes up unchanged, so it is not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written once to the remote log file. It is then replaced by a
            ' new LogSavedException created without arguments, so callers only learn that it was
            ' logged.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ocDocumento = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Builds the compendium PDF of the latest entrega in the local cache and opens it. If the file
    ''' is missing, it is generated after prompts. If it already exists, the user may keep it or
    ''' regenerate it. For documents that are not visado, opening it also lists deleted files, may
    ''' flag the document En_Revision and appends a control-log line.
    ''' </summary>
    Friend Sub m_MenuGenerarCompendio_Click()

        Dim nodo As TreeNode
        Dim ocEstructura As EstructuraDocumental

        Dim iIdTipoNodo As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim sCodigoExpediente As String
        Dim bDiferencial As Boolean
        Dim iNumeroUltimoVisado As Integer
        Dim sNombreUltimoVisado As String

        Dim iopcion As Byte
        Dim bIncluirAnexos As Boolean
        Dim bEsVisado As Boolean
        Dim sRutaFichero As String
        Dim oExpediente As Expediente
        Dim ocClienteFicheros As ClienteFicherosSeguro
        Dim args(1) As Object

        Try

            ' The wait cursor is set and DoEvents pumps messages so the cursor repaints before the
            ' server calls block the UI thread.
            Me.m_frm.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            Dim ocDocumento As New Documento
            ocEstructura = New EstructuraDocumental
            oExpediente = New Expediente
            nodo = New TreeNode

            nodo = Me.m_frm.treeEstructura.SelectedNode
            ' The expediente code comes from row 0 of the TAG_EXPEDIENTE table in
            ' m_dSetExpediente, so that table must already hold a row. The ids, node type and
            ' visado flag come from the selected node's attributes.
            sCodigoExpediente = m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0)("expediente_codigo")
            iIdExpediente = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdExpediente)
            iIdDocumento = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdDocumento)
            iIdTipoNodo = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.TipoNodo)
            ' bEsVisado decides whether the differential prompt, the deleted-files list, revision
            ' marking and logging take place; all of them are skipped for a visado node.
            bEsVisado = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.Visado)
            Application.DoEvents()

            ' BuscarUltimaEntrega fills args, a two-slot array. Slot 0 is read through a
            ' late-bound value member, so it must hold an object exposing one rather than a bare
            ' number, and slot 1 holds the entrega name.
            ocEstructura.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, args)
            iNumeroUltimoVisado = args(0).value
            sNombreUltimoVisado = args(1)

            ' The cache path nests code, document id and entrega name, then repeats the name as
            ' the file name. For example, DirectoryCache "C:\Cache", code "E12", document 34 and
            ' entrega "V3" give C:\Cache\E12\34\V3\V3 followed by EXTENSION_FICHERO_PDF.
            Dim sRutaCompendio As String = ConfigurationSettings.AppSettings("DirectoryCache") & "\" & _
                                            sCodigoExpediente & "\" & _
                                            iIdDocumento & "\" & _
                                            sNombreUltimoVisado & "\" & _
                                            sNombreUltimoVisado & EXTENSION_FICHERO_PDF


            Me.m_frm.Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Me.m_frm.Refresh()

            ' comprobanmos si existe el compendio completo en disco
            '--------------------------------------------------------------------------------------------------------------------
            If Not IO.File.Exists(sRutaCompendio) Then

                ' The three answers choose the kind of compendium. Yes builds it with annexes, No
                ' builds it without them, and Cancel stops here with nothing generated or opened.
                iopcion = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextSeProcederaAGenerarlo") & " " & vbNewLine & ResourcesPool.GetString("TextEntrega") & " " & sNombreUltimoVisado, MessageBoxButtons.YesNoCancel)
                If iopcion <> DialogResult.Cancel Then

                    ' compendio completo o selectivo
                    '--------------------------------
                    If iopcion = DialogResult.Yes Then
                        bIncluirAnexos = True
                    End If

                    ' diferencial o encadernación completa
                    '---------------------------------------------------------------------
                    If bEsVisado = False Then
                        ' Only a non-visado node is offered a differential compendium; for a
                        ' visado node bDiferencial stays False.
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextSeProcederaAGenerarloDiferencial"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            bDiferencial = True
                        End If
                    End If

                    'error 20090710
                    Me.m_frm.Cursor = Windows.Forms.Cursors.WaitCursor
                    Me.m_frm.Refresh()
                    Application.DoEvents()

                    ' The outcome is judged afterwards by checking whether the PDF now exists at
                    ' sRutaCompendio, not by any return value.
                    CacheEngine.GenerarCompendio(iIdDocumento.ToString, sCodigoExpediente, sNombreUltimoVisado, bDiferencial, True, bIncluirAnexos)
                    Application.DoEvents()


                    ' si se ha generado el compendio, se habilita la opción de abrirlo
                    '--------------------------------------------------------------------------------------------------------
                    If IO.File.Exists(sRutaCompendio) Then

                        ' Enables the menu option for opening the compendium now that the file is
                        ' known to be on disk.
                        Me.m_frm.m_MenuAbrirCompendio.PictureVisible = True

                        'error 20090710
                        ' mostramos los ficheros eliminados en la entrega
                        '---------------------------------------------------------------
                        If Not bEsVisado Then
                            ' Reuses the entrega number and name read before generation, so the
                            ' deleted-files list belongs to the same entrega as the PDF.
                            MostrarArchivosEliminadosEnEntrega(args(0).value, args(1))
                        End If

                        IOUtils.StartFile(sRutaCompendio)

                        ' Only for a non-visado node: it may set En_Revision through
                        ' MarcarSiProcedeEnRevision, which checks the state and may prompt, then
                        ' writes one tab-separated line to the visado control log.
                        If Not bEsVisado Then
                            ' probamos si hay que ponerlo en revisión
                            ' comprobando que el último workflow tiene el resultado igual a la identidad del usuario
                            '-------------------------------------------------------------------------------------------------------------------
                            MarcarSiProcedeEnRevision(iIdExpediente, iIdDocumento)

                            ' guardamos en log de descargas de entregas la generación del compendio sin el fichero eliminado
                            '---------------------------------------------------------------------------------------------------
                            Dim cadenaLOG As String = Me.m_frm.textBoxExpediente.Text & "," & iIdDocumento.ToString _
                            & vbTab & iIdExpediente.ToString _
                            & vbTab & iIdDocumento.ToString _
                            & vbTab & Now _
                            & vbTab & EstadoDeUsuario.UsuarioConectado

                            ' The log line is the expediente box text, a comma and the document
                            ' id, then tab-separated expediente id, document id, the current time
                            ' and the connected user. For example, "E12,34", tab, 7, tab, 34, tab,
                            ' the time, tab, the user.
                            ocEstructura.SaveLogControlVisado(cadenaLOG)

                        End If

                    End If

                End If

            Else

                ' en caso de que exista el compendio completo
                '---------------------------------------------------------------------
                ' comprobamos si se quiere utilizar
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextExisteDocumentoCompleto") & " " & vbNewLine & ResourcesPool.GetString("TextEntrega") & " " & sNombreUltimoVisado, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' This is reached only when the user chose Yes on the existing-file prompt; No
                    ' ends the method with nothing done. The same Yes/No/Cancel choice follows,
                    ' but Cancel only skips regeneration, and the existing file is still opened
                    ' below.
                    iopcion = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextSeProcederaAGenerarlo") & " " & vbNewLine & ResourcesPool.GetString("TextEntrega") & " " & sNombreUltimoVisado, MessageBoxButtons.YesNoCancel)
                    If iopcion <> DialogResult.Cancel Then

                        ' compendio completo o selectivo
                        '--------------------------------
                        If iopcion = DialogResult.Yes Then
                            bIncluirAnexos = True
                        End If

                        ' diferencial o encadernación completa
                        '---------------------------------------------------------------------
                        If bEsVisado = False Then
                            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextSeProcederaAGenerarloDiferencial"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                bDiferencial = True
                            End If
                        End If

                        'error 20090710
                        Me.m_frm.Cursor = Windows.Forms.Cursors.WaitCursor
                        Me.m_frm.Refresh()
                        Application.DoEvents()

                        ' Regenerates with the same arguments as the missing-file branch, with the
                        ' annex and differential choices just made.
                        CacheEngine.GenerarCompendio(iIdDocumento.ToString, sCodigoExpediente, sNombreUltimoVisado, bDiferencial, True, bIncluirAnexos)
                        Application.DoEvents()


                    End If

                    ' si se ha generado el compendio, se habilita la opción de abrirlo
                    '--------------------------------------------------------------------------------------------------------
                    If IO.File.Exists(sRutaCompendio) Then

                        Me.m_frm.m_MenuAbrirCompendio.PictureVisible = True

                        'error 20090710
                        ' mostramos los ficheros eliminados en la entrega
                        '---------------------------------------------------------------
                        Dim oDoc As New EstructuraDocumental
                        If Not bEsVisado Then
                            ' Looks up the latest entrega again with a new EstructuraDocumental,
                            ' overwriting args before the deleted files are listed.
                            oDoc.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, args)
                            MostrarArchivosEliminadosEnEntrega(args(0).value, args(1))
                        End If

                        IOUtils.StartFile(sRutaCompendio)

                        If Not bEsVisado Then

                            ' probamos si hay que ponerlo en revisión
                            ' comprobando que el último workflow tiene el resultado igual a la identidad del usuario
                            '-------------------------------------------------------------------------------------------------------------------
                            Dim oDocumento = New Documento
                            ' In this branch En_Revision is set only when the workflow owner is
                            ' the connected user. There is no signed-state check and no prompt,
                            ' and the menu picture and node attribute are left as they were.
                            If oDocumento.GetWorkflowTitularidadVisadorObjeto(iIdExpediente, iIdDocumento) = EstadoDeUsuario.IdEntidadUsuario Then
                                oDocumento.UpdateValorCampoEnDocumento(iIdExpediente, iIdDocumento, "En_Revision", CStr(1), EstadoDeUsuario.UsuarioConectado)
                            End If

                            ' guardamos en log de descargas de entregas la generación del compendio sin el fichero eliminado
                            '----------------------------------------------------------------------------------------------------------
                            Dim cadenaLOG As String = Me.m_frm.textBoxExpediente.Text & "," & iIdDocumento.ToString _
                            & vbTab & iIdExpediente.ToString _
                            & vbTab & iIdDocumento.ToString _
                            & vbTab & Now _
                            & vbTab & EstadoDeUsuario.UsuarioConectado

                            oDoc = New EstructuraDocumental
                            ' Writes the same log line format as the missing-file branch, through
                            ' a fresh EstructuraDocumental.
                            oDoc.SaveLogControlVisado(cadenaLOG)

                        End If

                    End If

                End If

            End If

            Me.m_frm.Cursor = Cursors.Default

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The cursor is reset here as well, so an exception still leaves the form with the
            ' default cursor.
            Me.m_frm.Cursor = Cursors.Default
            ocEstructura = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Menu handler that builds the TorneRa compendium of the selected document and opens the
    ''' result.
    ''' </summary>
    Friend Sub MenuGenerarCompendioTorneRa_Click(sender As Object, e As EventArgs)

        Try
            GenerarCompendioTorneRa(True)

        Catch ex As System.IO.PathTooLongException
            ' A path that is too long is passed up as it is, not logged, so callers can tell it
            ' apart from logged failures.
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default
        End Try


    End Sub


    ''' <summary>
    ''' Builds the TorneRa compendium of the selected document in the configured compression folder
    ''' and returns the path produced, opening it first when bMostrarArchivo is True.
    ''' </summary>
    Friend Function GenerarCompendioTorneRa(bMostrarArchivo As Boolean) As String

        Dim nodo As TreeNode
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Dim args As Object = {0, ""}

        Try

            Dim sRutaCarpeta As String
            Dim sRutaDestino As String


            Me.m_frm.Cursor = Cursors.WaitCursor

            nodo = New TreeNode
            nodo = Me.m_frm.treeEstructura.SelectedNode
            iIdExpediente = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdExpediente)

            ' The target folder comes from the CompressionPath setting, resolved from a relative
            ' path in the configuration to an absolute directory.
            sRutaCarpeta = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")

            Me.m_frm.Refresh()

            ' Number 0 and an empty name mean no entrega is known yet, leaving the lookup of the
            ' latest entrega to the export routine.
            args(0) = 0
            args(1) = ""
            iIdDocumento = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdDocumento)

            ' Delegates to ExportarADiscoDocGenerandoCompendioTorneRa_Click with the shared args
            ' array, False as the fourth argument, the compression folder and the display flag.
            sRutaDestino = ExportarADiscoDocGenerandoCompendioTorneRa_Click(iIdExpediente, iIdDocumento, args, False, sRutaCarpeta, bMostrarArchivo)
            ' And evaluates all three operands. File.Exists returns False for an empty path rather
            ' than throwing, so an empty result simply skips opening.
            If sRutaDestino <> "" And IO.File.Exists(sRutaDestino) And bMostrarArchivo Then

                ' mostramos el fichero
                '--------------------------------
                Try
                    ' A failure to open the file is swallowed, so the path is still returned to
                    ' the caller.
                    IOUtils.StartFile(sRutaDestino)
                Catch ex As Exception

                End Try


            End If

            Me.m_frm.Refresh()
            Me.m_frm.Cursor = Cursors.Default

            ' The returned path may be empty; callers receive whatever the export routine
            ' produced.
            Return sRutaDestino

        Catch ex As System.IO.PathTooLongException
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default
        End Try


    End Function


    ''' <summary>
    ''' Exports compendiums into a folder the user picks. An expediente node exports every document
    ''' of the expediente, and a document node exports just that document. bEsCompendioPorCarpetas
    ''' is passed through to choose between a per-folder and a combined compendium.
    ''' </summary>
    Friend Sub m_MenuExportarADiscoGenerandoCompendio_Click(ByVal bEsCompendioPorCarpetas As Boolean)

        Dim nodo As TreeNode
        Dim ocEstructura As EstructuraDocumental

        Dim iIdTipoNodo As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Dim oExpediente As Expediente
        Dim ds As DataSet
        Dim oDr As DataRow
        Dim dtDocsExpediente As DataTable
        ' este fbd se usará en el caso de que se exporten todos los compendios de un expediente
        ' en el caso de que se esté exportando un compendio de un visado, podría controlarse sólo la última entrega .....
        Dim fbd As FolderBrowserDialog
        '--------------------

        Dim args As Object = {0, ""}

        Dim sRutaDestino As String
        Dim sNombreDirectorioEstudio As String

        Try
            ' The folder dialog supplies the base directory for every export in this call.
            fbd = New FolderBrowserDialog

            Me.m_frm.Cursor = Cursors.WaitCursor

            dtDocsExpediente = New DataTable
            ds = New DataSet
            ocEstructura = New EstructuraDocumental
            oExpediente = New Expediente
            nodo = New TreeNode

            nodo = Me.m_frm.treeEstructura.SelectedNode

            iIdExpediente = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdExpediente)
            ' The node type selects the branch below; any other type does nothing after the folder
            ' is chosen.
            Dim iTipoNodo As Integer = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.TipoNodo)

            With fbd
                .Description = ResourcesPool.GetString("TextSeleccioneUbicacionDestino")

                ' Cancelling the dialog skips all exporting and leaves only the cursor reset.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then

                    Me.m_frm.Refresh()

                    args(0) = 0
                    args(1) = ""

                    Select Case iTipoNodo

                        Case TiposEstructura.Expediente

                            dtDocsExpediente = oExpediente.GetDocumentosDeExpediente(iIdExpediente)

                            For Each oDr In dtDocsExpediente.Rows

                                Application.DoEvents()
                                ' The array is passed by value, but an array is a reference, so
                                ' the callee's entrega lookup writes into it. Resetting it to 0
                                ' and "" before each document forces a fresh lookup; otherwise the
                                ' next document would reuse the previous document's entrega.
                                args(0) = 0
                                args(1) = ""
                                ' Each row supplies the document id; all documents share the same
                                ' base folder, and each gets its own subfolder.
                                ExportarADiscoDocGenerandoCompendio_Click(iIdExpediente, oDr.Item("Id_Documento"), args, bEsCompendioPorCarpetas, fbd.SelectedPath)

                            Next

                            ' Reports completion once after the whole loop, naming the chosen base
                            ' folder rather than a document subfolder.
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextExportacionFinalizada") & " en " & fbd.SelectedPath)
                            Try
                                Utilities.ExecuteCommandLineApp("explorer root = " & fbd.SelectedPath, True, False)
                            Catch ex As Exception
                                ' Si no funciona se ignora ya que sólo muestra la carpeta
                            End Try

                        Case TiposEstructura.Documento

                            iIdDocumento = ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdDocumento)

                            ' The return value is the document's own export folder, which is then
                            ' shown to the user and opened.
                            sNombreDirectorioEstudio = ExportarADiscoDocGenerandoCompendio_Click(iIdExpediente, iIdDocumento, args, bEsCompendioPorCarpetas, fbd.SelectedPath)

                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextExportacionFinalizada") & " en " & sNombreDirectorioEstudio)
                            Try
                                Utilities.ExecuteCommandLineApp("explorer root = " & sNombreDirectorioEstudio, True, False)
                            Catch ex As Exception
                                ' Si no funciona se ignora ya que sólo muestra la carpeta
                            End Try

                    End Select

                    Me.m_frm.Refresh()

                End If

            End With

            Me.m_frm.Cursor = Cursors.Default

        Catch ex As IO.PathTooLongException
            ' Path-length errors from deep Exp_ and title folders reach the caller unchanged.
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ocEstructura = Nothing
            Me.m_frm.Cursor = Cursors.Default
        End Try

    End Sub


    ' bEsCompendioPorCarpetas indica si es compendio por carpetas o combinado
    Friend Function ExportarADiscoDocGenerandoCompendio_Click(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oIdentificadorCarpetaNombreCarpeta() As Object, ByVal bEsCompendioPorCarpetas As Boolean, ByVal sRutaDestino As String) As String

        ' Creates Exp_<code>\<id>_<title> under sRutaDestino, has GetCompendioTorneRa write the
        ' compendium there and returns that folder. The caller's array gives the entrega number
        ' and name, and a number of 0 triggers a lookup.
        Dim nodo As TreeNode
        Dim ocEstructura As EstructuraDocumental

        Dim sCodigoExpediente As String
        Dim sCodigoEstudioExpediente As String
        Dim sTituloExpediente As String
        Dim iNumeroUltimoVisado As Integer
        Dim sNombreUltimoVisado As String
        Dim iIdTipoNodo As Integer

        Dim iopcion As Byte
        Dim sRutaFichero As String
        Dim ocDocumento As Documento
        Dim sNombreDirectorio As String
        Dim sNombreDirectorioEstudio As String
        Dim sTitulodocumento As String
        Dim sNombreDirectorioExpediente As String
        Dim sNombreDirectorioDocumento As String

        Dim oExpediente As Expediente
        Dim ds As DataSet

        Try
            ocEstructura = New EstructuraDocumental
            ds = New DataSet
            oExpediente = New Expediente
            ocDocumento = New Documento

            ' Code, study code and title are fetched from the server by expediente id, not taken
            ' from the form.
            sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)
            sCodigoEstudioExpediente = oExpediente.DameExpedienteCodigoEstudio(iIdExpediente)
            sTituloExpediente = oExpediente.DameExpedienteTitulo(iIdExpediente)
            ' Slot 0 is read directly here when the caller already supplies a number.
            iNumeroUltimoVisado = oIdentificadorCarpetaNombreCarpeta(0)
            sNombreUltimoVisado = oIdentificadorCarpetaNombreCarpeta(1)

            ' With no entrega supplied, BuscarUltimaEntrega fills the caller's array, whose slot 0
            ' is then read through its late-bound value member.
            If iNumeroUltimoVisado = 0 Then
                ocEstructura.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, oIdentificadorCarpetaNombreCarpeta)
                iNumeroUltimoVisado = oIdentificadorCarpetaNombreCarpeta(0).value
                sNombreUltimoVisado = oIdentificadorCarpetaNombreCarpeta(1)
            End If


            'error 20090710
            Dim sFichero As String = sCodigoExpediente & "," & iIdDocumento.ToString

            ' el compendio plano va bien para el diferencial y las 2 últimas razones filtran por si existe Expediente y Documento
            If sCodigoExpediente <> "" And sCodigoEstudioExpediente <> "" Then

                ' Folder names are built only when both codes are non-empty. Otherwise both names
                ' and the title stay Nothing, which concatenation treats as empty text. D:\Out
                ' then becomes D:\Out\\ and, after the collapse below, D:\Out\, so files land
                ' directly in the chosen folder.
                sTitulodocumento = ocDocumento.DameTituloDeDocumento(iIdExpediente, iIdDocumento)

                sNombreDirectorioExpediente = "Exp_"

                ' metemos el expediente
                sNombreDirectorioExpediente = sNombreDirectorioExpediente & sCodigoExpediente
                ' Removes characters that cannot appear in a Windows folder name, plus ¿. For
                ' example, code "E/12" gives "Exp_E12".
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("/", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("\", "")

                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace(":", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("*", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("|", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace(">", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("<", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("?", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("¿", "")
                sNombreDirectorioExpediente = sNombreDirectorioExpediente.Replace("""", "")

                ' metemos el documento o estudio
                sNombreDirectorioDocumento = iIdDocumento.ToString & "_" & sTitulodocumento
                ' The document folder is the id, an underscore and the title, with the same
                ' characters removed. For example, id 34 and title "Plan: fase?" give "34_Plan
                ' fase".
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("/", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("\", "")

                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace(":", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("*", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("|", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace(">", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("<", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("?", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("¿", "")
                sNombreDirectorioDocumento = sNombreDirectorioDocumento.Replace("""", "")

            End If

            ' Creates the expediente folder and then the document folder inside it when they are
            ' missing, so both exist before writing.
            If Not IO.Directory.Exists(sRutaDestino & "\" & sNombreDirectorioExpediente) Then
                IO.Directory.CreateDirectory(sRutaDestino & "\" & sNombreDirectorioExpediente)
            End If
            If Not IO.Directory.Exists(sRutaDestino & "\" & sNombreDirectorioExpediente & "\" & sNombreDirectorioDocumento) Then
                IO.Directory.CreateDirectory(sRutaDestino & "\" & sNombreDirectorioExpediente & "\" & sNombreDirectorioDocumento)
            End If

            ' From here sRutaDestino names the document folder, which is the value returned.
            sRutaDestino = sRutaDestino & "\" & sNombreDirectorioExpediente & "\" & sNombreDirectorioDocumento

            ' Collapses doubled separators after the first two characters, so a network path keeps
            ' its leading pair. For example, if the chosen folder is a drive root such
            ' as "D:\", the path "D:\\Exp_E12\34_Plan" becomes "D:\Exp_E12\34_Plan".
            sRutaDestino = sRutaDestino.Substring(0, 2) & sRutaDestino.Substring(2).Replace("\\", "\")

            Me.m_frm.Refresh()
            Me.m_frm.Cursor = Cursors.WaitCursor

            ' Passes the entrega, sFichero ("code,id") as a name and sFichero plus a space and the
            ' title as a second text. It also passes the target folder and the per-folder or
            ' combined flag.
            ocEstructura.GetCompendioTorneRa(iIdExpediente, iIdDocumento, iNumeroUltimoVisado, sNombreUltimoVisado, sFichero, sFichero & " " & sTitulodocumento, sRutaDestino, bEsCompendioPorCarpetas)
            Application.DoEvents()

            Me.m_frm.Refresh()
            ' Returns the folder, not a file path; the caller uses it for the completion message
            ' and Explorer.
            Return sRutaDestino

        Catch ex As System.IO.PathTooLongException
            ' Like its callers, this passes PathTooLongException through unlogged and logs
            ' everything else once.
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default


            ocEstructura = Nothing
        End Try

    End Function



End Class
