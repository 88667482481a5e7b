' Exports a case file's document structure to a folder the user picks, either by copying the files
' of each document's latest delivery or by asking EstructuraDocumental to build a compiled PDF for
' a folder. m_MenuSeleccionarTipoExportacionaDisco asks which kind of export is wanted, then
' passes a level 2, 1 or 0 to m_MenuExportarADisco_Click, or a by-folder flag to the compendium
' handler. m_MenuExportarADisco_Click reads the selected tree node and calls
' ExportarEstructuraDocADisco once per document, which copies files from the server base folder at
' the chosen depth. The file also opens the refusal form for the selected document and builds the
' basic folder nodes under a document node. Unexpected errors are logged remotely and replaced by
' LogSavedException, while path-length and access errors mostly reach the caller unchanged.
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

Partial Public Class FormEstructuraDocumentalCode


    'ficheros PDF

#Region "Métodos Exportar a Disco"
    Friend Function ExportarADiscoDocGenerandoCompendioTorneRa_Click(ByVal iIdExpediente As Integer,
                                                                              ByVal iIdDocumento As Integer,
                                                                         ByVal oIdentificadorCarpetaNombreCarpeta() As Object,
                                                                         ByVal bEsCompendioPorCarpetas As Boolean,
                                                                         ByVal sRutaDestino As String,
                                                                         ByVal bMostrarArchivo As String) As String
        Dim oEstru As EstructuraDocumental
        Dim sTitulo As String
        Dim oDoc As Documento

        Dim sDescripcionDocumento As String
        Dim sCodigoExpediente As String
        Dim sCodigoEstudio As String
        Dim iIdCarpeta As Integer
        Dim sNombreCarpeta As String
        Dim oDsByEntrega As DataSet

        Dim oExp As Expediente
        Dim bArchivoAbierto As Boolean

        Try
            oEstru = New EstructuraDocumental

            oDsByEntrega = New DataSet

            oExp = New Expediente
            oDoc = New Documento

            sCodigoExpediente = oExp.DameExpedienteCodigo(iIdExpediente)
            sCodigoEstudio = oExp.DameExpedienteCodigoEstudio(iIdExpediente)
            ' Element 0 of the array holds the folder id and element 1 its name, so the array
            ' needs at least two elements.
            iIdCarpeta = oIdentificadorCarpetaNombreCarpeta(0)
            sNombreCarpeta = oIdentificadorCarpetaNombreCarpeta(1)

            If iIdCarpeta = 0 Then
                ' With no folder id given, the same array is handed to BuscarUltimaEntrega and
                ' read back afterwards; element 0 is then read through a late-bound value member,
                ' unlike the direct read above.
                oEstru.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, oIdentificadorCarpetaNombreCarpeta)
                iIdCarpeta = oIdentificadorCarpetaNombreCarpeta(0).value
                sNombreCarpeta = oIdentificadorCarpetaNombreCarpeta(1)
            End If

            ' The description joins the case code and document id with a comma, e.g. code "E-12"
            ' and document 7 give "E-12,7".
            sDescripcionDocumento = sCodigoExpediente & "," & iIdDocumento.ToString
            sTitulo = oDoc.DameTituloDeDocumento(iIdExpediente, iIdDocumento)
            'Creamos la carpeta del expediente
            If Not System.IO.Directory.Exists(sRutaDestino & "\" & sCodigoExpediente) Then
                System.IO.Directory.CreateDirectory(sRutaDestino & "\" & sCodigoExpediente)
            End If
            If Not System.IO.Directory.Exists(sRutaDestino & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString) Then
                System.IO.Directory.CreateDirectory(sRutaDestino & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString)
            End If

            If Not System.IO.Directory.Exists(sRutaDestino & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString & "\" & sNombreCarpeta) Then
                System.IO.Directory.CreateDirectory(sRutaDestino & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString & "\" & sNombreCarpeta)
            End If

            sRutaDestino = sRutaDestino & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString & "\" & sNombreCarpeta
            ' Collapses the doubled backslash left when the base path ends in one, e.g. "D:\" plus
            ' "\E-12" gives "D:\\E-12", which becomes "D:\E-12". Replace also halves a UNC prefix,
            ' so "\\srv\share" would become "\srv\share"; the leading "\" added back restores
            ' "\\srv\share".
            sRutaDestino = If(sRutaDestino.StartsWith("\\"), "\", "") & sRutaDestino.Replace("\\", "\")
            m_frm.Refresh()
            m_frm.Cursor = Cursors.WaitCursor

            'Comprobamos que el fichero esta cerrado
            Try
                'Intentamos abrir el archivo para escritura, si no puede es que está abierto por otro proceso.
                Dim fs As System.IO.FileStream = System.IO.File.OpenWrite(sRutaDestino & "\" & sNombreCarpeta & EXTENSION_FICHERO_PDF)
                'Si llegamos aquí el archivo no estaba abierto y continuamos.
                fs.Close()
            Catch ex As System.IO.IOException
                bArchivoAbierto = True
            End Try

            ' File.OpenWrite above creates an empty file when none exists, so the PDF path exists
            ' once the probe succeeds; any IOException from it, including a sharing lock, counts
            ' as the file being open.
            If Not bArchivoAbierto Then
                ' Generation is delegated entirely with the resolved folder id, name and path;
                ' bEsCompendioPorCarpetas passes straight through.
                oEstru.GetCompendioTorneRa(iIdExpediente, iIdDocumento, iIdCarpeta, sNombreCarpeta, sDescripcionDocumento, sTitulo, sRutaDestino, bEsCompendioPorCarpetas)
                Application.DoEvents()
                m_frm.Refresh()
            Else
                ' A locked file skips generation silently unless the caller asked for the file to
                ' be shown.
                If bMostrarArchivo Then
                    Call Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageTraballoCompletoAbierto"))
                End If
            End If

            m_frm.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex1 As System.IO.PathTooLongException
            ' Path-length errors go to the caller unlogged, an already logged LogSavedException is
            ' passed on, and anything else is logged once and replaced.
            Throw ex1

        Catch ex2 As LogSavedException
            Throw ex2

        Catch exc As Exception
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally

            ' The Finally resets the cursor on every exit path, including errors that skip the
            ' reset above.
            m_frm.Cursor = Cursors.Default
            oEstru = Nothing
        End Try

        ' Reached only without an exception; the expected PDF path is returned even when the file
        ' was locked and nothing was generated.
        Return sRutaDestino & "\" & sNombreCarpeta & EXTENSION_FICHERO_PDF

    End Function

    ''' <summary>
    ''' iNivel picks the copy layout used by ExportarEstructuraDocADisco. A case node exports every
    ''' document of the case into the chosen folder and a document node exports just that document;
    ''' other node types do nothing after the dialog closes.
    ''' </summary>
    Friend Sub m_MenuExportarADisco_Click(ByVal iNivel As Byte)
        Dim oNodoPadre As TreeNode
        Dim iIdExpediente As Integer
        Dim iTipoNodo As Integer
        Dim iIdDocumento As Integer
        Dim sCarpeta As String
        Dim oExp As Expediente
        Dim oDt As DataTable
        Dim oDs As DataSet
        Dim oDr As DataRow
        Dim oEstru As EstructuraDocumental
        Dim oFb As FolderBrowserDialog
        Dim sPathCompendiado As String
        Try


            oFb = New FolderBrowserDialog()

            m_frm.Cursor = Cursors.WaitCursor

            oDt = New DataTable
            oDs = New DataSet
            oEstru = New EstructuraDocumental
            oExp = New Expediente
            oNodoPadre = New TreeNode
            ' The selected node replaces the one created just above; its attributes supply the
            ' case id and node type.
            oNodoPadre = m_frm.treeEstructura.SelectedNode


            iIdExpediente = ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdExpediente)
            iTipoNodo = ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.TipoNodo)

            oFb.Description = Resources.ResourcesPool.GetString("TextSeleccioneUbicacionDestino")

            ' A cancelled folder dialog exports nothing.
            If oFb.ShowDialog() = DialogResult.OK Then
                m_frm.Refresh()
                Select Case iTipoNodo
                    Case TipoNodo.Expediente
                        oDt = oExp.GetDocumentosDeExpediente(iIdExpediente)
                        For Each oDr In oDt.Rows
                            System.Windows.Forms.Application.DoEvents()
                            ' All documents share the same base folder;
                            ' ExportarEstructuraDocADisco adds the per-document subfolder, and its
                            ' returned path is not used here.
                            ExportarEstructuraDocADisco(iIdExpediente, oDr.Item("Id_Documento"), oFb.SelectedPath, iNivel)
                        Next

                        Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextExportacionFinalizada") + " en " + oFb.SelectedPath)
                        Try
                            ' Failures starting Explorer are swallowed so an export that has
                            ' finished is not reported as an error.
                            Call Utilities.ExecuteCommandLineApp("explorer root = " + oFb.SelectedPath, True, False)
                        Catch ex As Exception
                        End Try

                    Case TipoNodo.Documento
                        iIdDocumento = ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdDocumento)
                        sCarpeta = ExportarEstructuraDocADisco(iIdExpediente, iIdDocumento, oFb.SelectedPath, iNivel)
                        ' The folder is created even when no file was copied, so the message and
                        ' Explorer point at an existing path.
                        If Not System.IO.Directory.Exists(sCarpeta) Then
                            System.IO.Directory.CreateDirectory(sCarpeta)
                        End If
                        Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextExportacionFinalizada") + " en " + sCarpeta)
                        Try
                            Call Utilities.ExecuteCommandLineApp("explorer root = " + sCarpeta, True, False)
                        Catch ex As Exception
                        End Try
                End Select

                m_frm.Refresh()
            End If
            m_frm.Cursor = Cursors.Default

        Catch ex As System.IO.PathTooLongException
            ' Path-length and access errors reach the caller unchanged and unlogged.
            Throw ex
        Catch ex1 As UnauthorizedAccessException

            Throw ex1

        Catch ex2 As LogSavedException
            m_frm.Cursor = Cursors.Default

            Throw ex2

        Catch exc As Exception
            m_frm.Cursor = Cursors.Default
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            oEstru = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Titles the selection form with the export text, the case text box and, when the node has a
    ''' document id above 0, the node text, e.g. "E-12,Memoria". The chosen type maps Ficheros to
    ''' level 2, FicherosNivelSubCarpeta to 1, FicherosNivelDocumento to 0, and the two compendium
    ''' types to the by-folder flag False or True.
    ''' </summary>
    Friend Sub m_MenuSeleccionarTipoExportacionaDisco(sender As Object, e As EventArgs)
        Dim formCompendio As New FormEstructuraDocumentalSeleccionCompendio
        Dim nodoSeleccionado As TreeNode

        Try
            nodoSeleccionado = New TreeNode
            nodoSeleccionado = m_frm.treeEstructura.SelectedNode
            Dim iIdDocumento As Integer = CInt(ObtenerValorAtributoEnNodo(nodoSeleccionado, TipoAtributos.IdDocumento))

            Dim Mensaje As String = m_frm.textBoxExpediente.Text
            If iIdDocumento > 0 Then
                Mensaje = String.Concat(Mensaje, ",", nodoSeleccionado.Text)
            End If
            formCompendio.Text = String.Concat(Resources.ResourcesPool.GetString("TextExportarADisco"), " ", Mensaje)
            formCompendio.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            If (formCompendio.ShowDialog() = DialogResult.OK) Then

                m_frm.Cursor = Cursors.WaitCursor
                m_frm.Refresh()
                formCompendio.Visible = False

                'Seleccionamos si es un compedio de ficheros o da igual
                Select Case formCompendio.IdTipoCompendio
                    ' Level 2 keeps each file's full stored subfolder path below the document
                    ' folder.
                    Case FormEstructuraDocumentalSeleccionCompendio.TiposCompendio.Ficheros
                        m_MenuExportarADisco_Click(2)


                    Case FormEstructuraDocumentalSeleccionCompendio.TiposCompendio.FicherosNivelSubCarpeta
                        m_MenuExportarADisco_Click(1)


                    Case FormEstructuraDocumentalSeleccionCompendio.TiposCompendio.FicherosNivelDocumento
                        m_MenuExportarADisco_Click(0)


                    Case FormEstructuraDocumentalSeleccionCompendio.TiposCompendio.CompendioDocumento
                        m_MenuExportarADiscoGenerandoCompendio_Click(False)


                    Case FormEstructuraDocumentalSeleccionCompendio.TiposCompendio.CompendioCarpetas
                        m_MenuExportarADiscoGenerandoCompendio_Click(True)


                End Select

            End If

        Catch ex1 As System.IO.PathTooLongException
            Throw ex1
        Catch ex2 As System.UnauthorizedAccessException
            Throw ex2
        Catch ex3 As BusinessException
            Throw ex3
        Catch ex4 As LogSavedException
            Throw ex4
        Catch exc As Exception
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
            ' The selection form is disposed whether or not the user confirmed.
            formCompendio.Dispose()
            formCompendio = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Exporta la estructura documental del documento a disco
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns>Ruta donde ha sido exportada la estructura documental</returns>
    Private Function ExportarEstructuraDocADisco(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sRutaBaseExportacion As String, ByVal iNivel As Byte) As String
        Dim oEstru As EstructuraDocumental
        Dim oExp As Expediente
        Dim sRutaDestino As String
        Dim sRutaOrigen As String
        Dim sCodigoExpediente As String
        Dim sCodigoEstudio As String
        Dim sUltimaEntrega As String
        Dim sTituloDocumento As String
        Dim sRutaCarpeta As String
        Dim sRuta As String
        Dim sRutaSubCarpeta As String
        Dim sTexto As String
        Dim oFila As DataRow
        Dim oDs As DataSet
        Dim sCarpeta As String
        Dim oDoc As Documento
        Dim drArchivos() As DataRow
        Dim iCont As Integer

        Try
            oEstru = New EstructuraDocumental
            oExp = New Expediente
            oDoc = New Documento
            oDs = New DataSet

            'Buscamos las carpetas y los archivos pertenecientes al documento
            drArchivos = oDoc.DameArchivosDeUltEntDocumento(iIdExpediente, iIdDocumento)

            'Recogemos la ruta base que indica donde está la estructura documental 
            sRutaOrigen = oEstru.DameRutaBaseEstructuraDocumental

            'Inicializamos la barra de progreso
            InicializaLaBarra(drArchivos.GetLength(0), "Copiando Doc. " & iIdDocumento, True)

            'Sacamos el nombre de la carpeta donde se almacena el documento y su código
            sCodigoExpediente = oExp.DameExpedienteCodigo(iIdExpediente)
            sCodigoEstudio = oExp.DameExpedienteCodigoEstudio(iIdExpediente)
            Dim sTituloExpediente As String = oExp.DameExpedienteTitulo(iIdExpediente)

            ' The target folder values are set only when both the case code and the study code are
            ' non-empty; otherwise they stay unset.
            If (sCodigoExpediente <> "") And (sCodigoEstudio <> "") Then
                'Asignamos los valores que contiene la nueva carpeta 
                'Código expediente
                sCarpeta = sCodigoExpediente
                'Obtenemos la carpeta de la última entrega del documento
                sUltimaEntrega = oEstru.DameUltimaEntrega(iIdExpediente, iIdDocumento)
                sTituloDocumento = oDoc.DameTituloDeDocumento(iIdExpediente, iIdDocumento)
                'Ahora, si tienen que ser carpetas los documentos dentro de la carpeta del expediente 
                sRutaCarpeta = "Exp_"
                sRutaCarpeta = sRutaCarpeta & sCodigoExpediente
                'Si la ruta tiene caracteres indeseables estos se eliminan
                sRutaCarpeta = sRutaCarpeta.Replace("/", "")
                sRutaCarpeta = sRutaCarpeta.Replace("\", "")
                sRutaCarpeta = sRutaCarpeta.Replace(":", "")
                sRutaCarpeta = sRutaCarpeta.Replace("*", "")
                sRutaCarpeta = sRutaCarpeta.Replace("|", "")
                sRutaCarpeta = sRutaCarpeta.Replace(">", "")
                sRutaCarpeta = sRutaCarpeta.Replace("<", "")
                sRutaCarpeta = sRutaCarpeta.Replace("?", "")
                sRutaCarpeta = sRutaCarpeta.Replace("¿", "")
                sRutaCarpeta = sRutaCarpeta.Replace("""", "")
                ' Integer.ToString yields only digits and a possible minus sign, so these
                ' replacements leave it unchanged.
                Dim sNumDoc As String = iIdDocumento.ToString
                sNumDoc = sNumDoc.Replace("/", "")
                sNumDoc = sNumDoc.Replace("\", "")
                sNumDoc = sNumDoc.Replace(":", "")
                sNumDoc = sNumDoc.Replace("*", "")
                sNumDoc = sNumDoc.Replace("|", "")
                sNumDoc = sNumDoc.Replace(">", "")
                sNumDoc = sNumDoc.Replace("<", "")
                sNumDoc = sNumDoc.Replace("?", "")
                sNumDoc = sNumDoc.Replace("¿", "")
                sNumDoc = sNumDoc.Replace("""", "")
                ' Gives the relative document folder, e.g. "Exp_E-12\7".
                sRutaCarpeta = sRutaCarpeta & "\" & sNumDoc

            End If
            iCont = 0
            For Each oFila In drArchivos

                ' The destination is reset for each row because every level branch appends to it.
                sRutaDestino = sRutaBaseExportacion
                iCont = iCont + 1
                System.Windows.Forms.Application.DoEvents()
                ActualizaBarraProgreso(drArchivos.GetLength(0), iCont, False)
                'Buscamos el archivo en el servidor para ver si existe
                sRuta = sRutaOrigen + "\" + oFila.Item("Ruta")
                If iNivel = 2 Then
                    sRutaDestino = sRutaDestino & "\" & oFila.Item("Ruta")
                    sRutaDestino = sRutaDestino.Replace(sCarpeta & "\" & iIdDocumento & "\" & sUltimaEntrega, sRutaCarpeta)
                ElseIf iNivel = 1 Then
                    ' Level 1 keeps only the first subfolder below the delivery folder, found by
                    ' the first occurrence of the delivery name anywhere in the full destination
                    ' path.
                    sRutaDestino = sRutaDestino & "\" & oFila.Item("Ruta")
                    'Tenemos que extraer la ruta desde la carpeta del documento hasta el nombre de la última subcarpeta
                    sTexto = sRutaDestino.Substring(sRutaDestino.IndexOf(sUltimaEntrega) + sUltimaEntrega.Length + 1)
                    ' From "Planos\Detalle\a.pdf" after the delivery name this keeps "Planos\", so
                    ' the file lands in <base>\Exp_E-12\7\Planos\a.pdf; a file directly in the
                    ' delivery folder has no backslash left and goes to the document folder.
                    sRutaSubCarpeta = If(sTexto.Contains("\"), sTexto.Substring(0, sTexto.IndexOf("\")) & "\", "")
                    sRutaDestino = sRutaBaseExportacion & "\" & sRutaCarpeta & "\" & sRutaSubCarpeta & IOUtils.GetFileNameFromPath(oFila.Item("Ruta"))
                ElseIf iNivel = 0 Then
                    ' Level 0 puts every file straight into the document folder, so equal file
                    ' names from different subfolders overwrite each other.
                    sRutaDestino = sRutaDestino & "\" & sRutaCarpeta & "\" & IOUtils.GetFileNameFromPath(oFila.Item("Ruta"))
                End If

                ' Only files present on the server are copied; missing ones are skipped with no
                ' message.
                If System.IO.File.Exists(sRuta) Then
                    'Si la ruta completa no existe la creamos
                    If Not System.IO.Directory.Exists(sRutaDestino.Substring(0, sRutaDestino.LastIndexOf("\"))) Then
                        ' Creates the target file's parent folder with any missing intermediate
                        ' levels.
                        System.IO.Directory.CreateDirectory(sRutaDestino.Substring(0, sRutaDestino.LastIndexOf("\")))
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    ' Overwrite is on, so exporting again replaces earlier copies.
                    System.IO.File.Copy(sRuta, sRutaDestino, True)
                End If
            Next

            ' Applies the same backslash normalisation as the compendium export, e.g. base "D:\"
            ' gives "D:\Exp_E-12\7".
            Return If(sRutaBaseExportacion.StartsWith("\\"), "\", "") & (sRutaBaseExportacion + "\" + sRutaCarpeta).Replace("\\", "\")

        Catch ex As System.IO.PathTooLongException
            ' Here a path-length error is logged and then rethrown as itself, so the caller still
            ' sees the original type.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw ex

        Catch ex1 As UnauthorizedAccessException

            Throw ex1

        Catch ex2 As LogSavedException

            Throw ex2

        Catch exc As Exception
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            If oExp IsNot Nothing Then
                oExp = Nothing
            End If
            If oEstru IsNot Nothing Then
                oEstru = Nothing
            End If
            If oDoc IsNot Nothing Then
                oDoc = Nothing
            End If
            If oDs IsNot Nothing Then
                oDs.Dispose()
                oDs = Nothing
            End If


            ' The working panel is hidden on every exit path, including errors.
            m_frm.WinPanelWorking.Visible = False

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Opens FormVisado for the selected node's case and document ids with False as its third
    ''' argument; nothing happens when no node is selected.
    ''' </summary>
    Friend Sub m_MenuDenegarVisado_Click()
        Dim oFrmDenegacion As FormVisado
        Dim oNodoPadre As TreeNode
        Try
            oNodoPadre = m_frm.treeEstructura.SelectedNode
            If Not oNodoPadre Is Nothing Then
                oFrmDenegacion = New FormVisado(ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdDocumento), False)
                oFrmDenegacion.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                m_frm.OnFormShow(oFrmDenegacion, True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Only acts on a document node: fetches its basic folders in the current UI language and adds
    ''' them as tree nodes in three passes by nivel_documentacion, so level 2 and level 3 rows find
    ''' their parents already added. The node is then marked as having its structure created,
    ''' expanded, and the list view refreshed.
    ''' </summary>
    Friend Sub m_MenuCrearEstructuraBasica_Click()
        Dim oNodoPadre As TreeNode
        Dim onodoCarpetaBasica As TreeNode
        Dim oNodoDocumento As TreeNode
        Dim dsCarpetasBasicas As DataSet
        Dim oEstruc As EstructuraDocumental
        Dim iIdDocumento As Integer
        Dim oDr As DataRow

        Try

            oEstruc = New EstructuraDocumental

            oNodoPadre = m_frm.treeEstructura.SelectedNode

            If ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.TipoNodo) = TipoNodo.Documento Then

                iIdDocumento = CInt(ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdDocumento))
                dsCarpetasBasicas = oEstruc.DameEstructuraBasica(m_frm.m_iIdExpediente, iIdDocumento, CInt(Generic.Resources.ResourcesPool.ActualLanguage))

                If Not dsCarpetasBasicas Is Nothing Then
                    If dsCarpetasBasicas.Tables("CarpetasBasicas").Rows.Count > 0 Then
                        For Each oDr In dsCarpetasBasicas.Tables("CarpetasBasicas").Rows
                            ' A null level is treated as level 1 and attached directly to the
                            ' document node.
                            If (oDr.Item("nivel_documentacion") Is System.DBNull.Value) OrElse (oDr.Item("nivel_documentacion") = 1) Then
                                onodoCarpetaBasica = AnhadirNodoDirectorioBasicoADocumento(oNodoPadre, oDr)
                                PonIconoSegunNodo(onodoCarpetaBasica)

                                ' carpeta_contraida is optional; only a value of 1 marks the node
                                ' contracted, and only level 1 folders are checked.
                                If dsCarpetasBasicas.Tables("CarpetasBasicas").Columns.Contains("carpeta_contraida") Then
                                    'Comprobamos si la propiedad carpeta_contraida viene a uno                             
                                    If Not oDr.Item("carpeta_contraida") Is System.DBNull.Value Then
                                        If oDr.Item("carpeta_contraida") = 1 Then
                                            AsignarAtributoANodo(onodoCarpetaBasica, "CarpetaContraida", TipoAtributos.Contraido, False, GetType(Boolean), True)

                                        End If
                                    End If

                                End If

                            End If
                        Next
                        For Each oDr In dsCarpetasBasicas.Tables("CarpetasBasicas").Rows
                            If (Not oDr.Item("nivel_documentacion") Is System.DBNull.Value) Then

                                If (oDr.Item("nivel_documentacion") = 2) Then
                                    ' The parent is looked up below the document node by
                                    ' id_documentacion_padre, so a level 2 row's parent must come
                                    ' from the first pass.
                                    oNodoDocumento = BuscarNodoPorAtributo(oNodoPadre, TipoAtributos.EstructuraIdDocumentacion, oDr.Item("id_documentacion_padre"), False)
                                    onodoCarpetaBasica = AnhadirNodoDirectorioBasicoADocumento(oNodoDocumento, oDr)
                                    PonIconoSegunNodo(onodoCarpetaBasica)
                                End If

                            End If
                        Next
                        For Each oDr In dsCarpetasBasicas.Tables("CarpetasBasicas").Rows
                            If (Not oDr.Item("nivel_documentacion") Is System.DBNull.Value) Then

                                If (oDr.Item("nivel_documentacion") = 3) Then
                                    ' Level 3 rows search for their parent among the nodes added
                                    ' by the two earlier passes.
                                    oNodoDocumento = BuscarNodoPorAtributo(oNodoPadre, TipoAtributos.EstructuraIdDocumentacion, oDr.Item("id_documentacion_padre"), False)
                                    onodoCarpetaBasica = AnhadirNodoDirectorioBasicoADocumento(oNodoDocumento, oDr)
                                    PonIconoSegunNodo(onodoCarpetaBasica)
                                End If

                            End If
                        Next
                    Else
                        ' With no rows only the form is repainted, yet the node is still marked as
                        ' created below.
                        m_frm.Refresh()
                    End If
                Else
                    m_frm.Refresh()

                End If

                ' The flag is set even when the dataset was Nothing or empty, marking the
                ' document's basic structure as created.
                AsignarAtributoANodo(oNodoPadre, "EstructuraCreada", TipoAtributos.EstructuraCreada, False, GetType(Boolean), True)

                ExpandirNodos(oNodoPadre)
                ActualizarListView()

            End If

        Catch ex2 As LogSavedException
            Throw ex2
        Catch exc As Exception
            Call LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub


End Class
