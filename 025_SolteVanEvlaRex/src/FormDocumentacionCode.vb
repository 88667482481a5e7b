' Code-behind for a documents form: it lists the files in a server documentation folder, opens one
' on double click, adds files the user picks, and deletes selected ones. FormDocumentacion_Load
' calls CargarDatosDocumentos, which rebuilds the image list and then CargarListDocumentos, which
' replaces the list view control with a new one before binding and sorting the server's table.
' Opening a document reuses the local copy under Application.StartupPath when its size matches the
' server file; otherwise UnSecureReceiveZipFile fetches a zip buffer and unzips it there. The
' form's fields supply every path and the legend text. Unexpected errors are logged remotely and
' turned into LogSavedException; menu and list handlers show a message instead of rethrowing.
Imports System.IO
Imports System.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Databases.Data
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades.Enumerados
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Sincronizacion

''' -----------------------------------------------------------------------------
''' <summary>
''' Codigo oculto del formulario FormDocumentacion.vb. 
''' </summary>
''' -----------------------------------------------------------------------------
Public Class FormDocumentacionCode

#Region "CampoConstante"

    Private Const EXTENSION_FICHERO_PDF As String = ".pdf"
    ''' <summary>
    ''' Resource key of the message shown when the double-click handler gets False back from the
    ''' download call.
    ''' </summary>
    Private Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
    Private Const KEY_RUTA_CERTIFICADO_TORTAFEN As String = "RutaCertificadoTORTAFEN"

#End Region '"CampoConstante"

#Region "CampoPrivado"

    ''' <summary>
    ''' Form whose controls and path fields every method reads, and whose list view control
    ''' IniciarListViewDocumentos replaces; it is set once in the constructor.
    ''' </summary>
    Private m_frm As FormDocumentacion
    'campos necesarios para el listView
    Private oArrayRecursosImagenes() As String = {"imgIconoFichero"}

    ''' <summary>
    ''' Language in effect the last time ChangeLanguage loaded texts; comparing it with
    ''' ResourcesPool.ActualLanguage decides whether another load is needed.
    ''' </summary>
    Private m_iCurrentLanguage As LanguagesClass.Languages
    ''' <summary>
    ''' Stays False until the first ChangeLanguage call, so that call takes the load branch even
    ''' when the language has not changed.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean
    Private m_iIdRegistroEliminar As Integer

#End Region '"CampoPrivado"

#Region "EventosFormularios"
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
#End Region '"EventosFormularios"

#Region "MetodoPublico"

    ''' <summary>
    ''' Constructor 
    ''' </summary>
    ''' <param name="frmFormDocumentacion">formulario asociado</param>
    Public Sub New(ByRef frmFormDocumentacion As FormDocumentacion)
        MyBase.New()

        Try

            m_frm = frmFormDocumentacion
            ' Recording the language here means a later ChangeLanguage call enters its branch only
            ' after the language changes or on its very first call.
            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch exLog As LogSavedException
            ' A LogSavedException means the error was already logged, so it is rethrown as is; any
            ' other exception is logged once and replaced, so callers never log the same error
            ' twice.
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Cargar los elementos multilenguaje
    ''' </summary>
    ''' <param name="oMultiLanguage">Gestor multilenguaje </param>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)


        Try

            ' cargar los datos relativos al multilenguage
            If Not m_iCurrentLanguage = ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                ' Only the two tracking fields are updated here, so repeated calls in the same
                ' language do nothing more.
                m_bLenguajeCargado = True
                m_iCurrentLanguage = ResourcesPool.ActualLanguage


            End If

        Catch exLog As LogSavedException
            ' Unlike the load methods, this handler shows the error itself; the saved exception's
            ' message is passed as the detail text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Carga la lista de documentos correspondiente al departamento 
    ''' actual.
    ''' </summary>
    Friend Sub FormDocumentacion_Load()

        ' Refrescar also runs this, so a refresh re-applies the legend and rebuilds the whole
        ' list, not only the rows.
        Try

            ' establecer el texto
            m_frm.lblDocumentacion.Text = m_frm.m_sLeyenda

            'Cargamos los datos de los documentos
            CargarDatosDocumentos()


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Obtener del servidor
    ''' el documento seleccionado y abrirlo.
    ''' </summary>
    Friend Sub WinListViewDocumentos_ItemDblClick()
        Dim sNombreDocumento As String
        Dim sRutaFichero As String
        Dim sRutaFicheroRelativo As String
        Dim sRutaFicheroLocal As String

        Try

            ' With nothing selected in a non-empty list, the first item is selected so the double
            ' click still opens a document; an empty list leaves nothing to open.
            If m_frm.WinListViewDocumentos.SelectedItems.Count = 0 And m_frm.WinListViewDocumentos.Items.Count > 0 Then
                m_frm.WinListViewDocumentos.Items.Item(0).Selected = True
            End If

            If m_frm.WinListViewDocumentos.SelectedItems.Count > 0 Then

                m_frm.WinListViewDocumentos.Focus()
                m_frm.WinListViewDocumentos.SelectedItems.Item(0).Focused = True

                ' Column 0 holds the file name; it is used both to find the source file and to
                ' name the local copy.
                sNombreDocumento = m_frm.WinListViewDocumentos.SelectedItems(0).Text


                ' Subitem 2 equal to "1" marks a row whose folder is in subitem 3; e.g. folder "D"
                ' and name "a.pdf" give "D\a.pdf". Any other value means the file is in the server
                ' documentation folder.
                If m_frm.WinListViewDocumentos.SelectedItems(0).SubItems(2).Text = "1" Then
                    sRutaFichero = Path.Combine(CStr(m_frm.WinListViewDocumentos.SelectedItems(0).SubItems(3).Text), sNombreDocumento)
                Else
                    sRutaFichero = Path.Combine(m_frm.m_sRutaDocumentacionServidor, sNombreDocumento)
                End If


                'Comprobamos si el directorio físico del cliente existe donde queremos copiar
                'el documento en cuestión.
                If Not Directory.Exists(m_frm.m_sRutaDocumentacionCliente) Then
                    Directory.CreateDirectory(m_frm.m_sRutaDocumentacionCliente)
                End If

                'Sacamos la ruta real del fichero.
                sRutaFicheroRelativo = Path.Combine(m_frm.m_sRutaDocumentacionCliente, sNombreDocumento)
                ' The local path is the startup folder, a backslash, and the client folder joined
                ' with the name; e.g. startup "C:\App", client folder "Docs" and name "a.pdf" give
                ' "C:\App\Docs\a.pdf".
                sRutaFicheroLocal = Application.StartupPath & "\" & sRutaFicheroRelativo

                Dim oEstructuraDocument As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' AndAlso skips the server size query when there is no local copy; a copy whose
                ' size differs from the server file's is downloaded again and overwritten by the
                ' unzip.
                If (File.Exists(sRutaFicheroLocal) AndAlso IOUtils.GetSize(sRutaFicheroLocal) = oEstructuraDocument.GetSizeFile(sRutaFichero)) Then

                    IOUtils.StartFile(sRutaFicheroLocal)

                Else

                    ' The download writes the unzipped document to sRutaFicheroLocal, which is
                    ' then opened the same way as a cached copy.
                    If UnSecureReceiveZipFile(sRutaFicheroLocal, sRutaFichero) Then
                        IOUtils.StartFile(sRutaFicheroLocal)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                    End If

                End If
            End If


        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub WinButtonAceptar_Click()
        Dim sInvalidchar As String


        Try

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Elimina un documento.
    ''' </summary>
    Friend Sub MenuEliminarDocumento()
        Dim sNombreDocumento As String
        Dim sMensaje As String
        Dim oAbonado As Entidad
        Dim sExtensión As String
        Dim sMensajeEnAlmacen As String

        Try

            ' With no selection the method does nothing; one selected item and several selected
            ' items follow different paths below.
            If m_frm.WinListViewDocumentos.SelectedItems.Count > 0 Then
                If m_frm.WinListViewDocumentos.SelectedItems.Count > 1 Then
                    ' With several items, one confirmation covers all of them, and it is asked
                    ' before any item's flag is checked.
                    sMensaje = ResourcesPool.GetString("TextSeguroEliminarPdfs")
                    If WinMsgForm.ShowQuestion(sMensaje, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                        oAbonado = New Entidad
                        Dim liItemSelectedIndex As Integer

                        ' First pass: each item not flagged "1" is deleted on the server and its
                        ' cached copy removed; each flagged item shows its own error and is kept.
                        For liItemSelectedIndex = 0 To m_frm.WinListViewDocumentos.SelectedItems.Count - 1

                            sNombreDocumento = m_frm.WinListViewDocumentos.SelectedItems(liItemSelectedIndex).Text
                            sExtensión = m_frm.WinListViewDocumentos.SelectedItems(liItemSelectedIndex).SubItems(2).Text
                            sMensajeEnAlmacen = sNombreDocumento & " " & "en almacén. Eliminación deshabilitada"

                            If sExtensión <> "1" Then

                                ' Deletion always targets the server documentation folder, never
                                ' the subitem 3 folder, so flagged rows are kept out of this call.
                                oAbonado.EliminarDocumento(m_frm.m_sRutaDocumentacionServidor, sNombreDocumento, EstadoDeUsuario.UsuarioConectado)

                                If File.Exists(Application.StartupPath & "\" & Path.Combine(m_frm.m_sRutaDocumentacionCliente, sNombreDocumento)) Then
                                    File.Delete(Application.StartupPath & "\" & Path.Combine(m_frm.m_sRutaDocumentacionCliente, sNombreDocumento))
                                End If
                            Else
                                WinMsgForm.ShowError(sMensajeEnAlmacen)
                            End If
                        Next
                        ' Removing an item shrinks SelectedItems and shifts the later indexes, so
                        ' this pass walks backwards; e.g. with three selected, removing index 0
                        ' first would move the old index 1 into slot 0 and the loop would skip or
                        ' overrun items.
                        For liItemSelectedIndex = m_frm.WinListViewDocumentos.SelectedItems.Count - 1 To 0 Step -1
                            If m_frm.WinListViewDocumentos.SelectedItems(liItemSelectedIndex).SubItems(2).Text <> "1" Then
                                m_frm.WinListViewDocumentos.SelectedItems.Item(liItemSelectedIndex).Remove()
                            End If
                        Next

                        m_frm.WinListViewDocumentos.Focus()
                    End If

                Else 'seleccionado un solo registro en el list view
                    ' With a single item the flag is checked before asking, so a flagged document
                    ' gets the error message without a confirmation prompt.
                    sNombreDocumento = m_frm.WinListViewDocumentos.SelectedItems(0).Text
                    sExtensión = m_frm.WinListViewDocumentos.SelectedItems(0).SubItems(2).Text

                    sMensaje = ResourcesPool.GetString("TextSeguroEliminarPdf")
                    ' The question is the resource text followed directly by the document name and
                    ' "?".
                    sMensaje = sMensaje & sNombreDocumento & "?"
                    sMensajeEnAlmacen = sNombreDocumento & " " & "en almacén. Eliminación deshabilitada"

                    If sExtensión <> "1" Then

                        If WinMsgForm.ShowQuestion(sMensaje, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                            oAbonado = New Entidad

                            oAbonado.EliminarDocumento(m_frm.m_sRutaDocumentacionServidor, sNombreDocumento, EstadoDeUsuario.UsuarioConectado)

                            If File.Exists(Application.StartupPath & "\" & Path.Combine(m_frm.m_sRutaDocumentacionCliente, sNombreDocumento)) Then
                                File.Delete(Application.StartupPath & "\" & Path.Combine(m_frm.m_sRutaDocumentacionCliente, sNombreDocumento))
                            End If

                            ' The list item is removed only after EliminarDocumento returns; if it
                            ' throws, the catch shows the error and the row stays in the list.
                            m_frm.WinListViewDocumentos.SelectedItems.Item(0).Remove()
                            m_frm.WinListViewDocumentos.Focus()
                        End If
                    Else
                        WinMsgForm.ShowError(sMensajeEnAlmacen)
                    End If
                End If
            End If


        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Runs on every path, including the ones that never created an Entidad.
            oAbonado = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds the files the user picks to the documentation folder on the server (the folder the
    ''' list shows) and reloads the list. A file whose name is already listed is not added.
    ''' </summary>
    Friend Sub MenuNuevoDocumento()
        Dim oDialog As New OpenFileDialog
        Try
            ' Several files can be picked; each is checked and copied on its own.
            oDialog.Multiselect = True
            oDialog.RestoreDirectory = True
            If oDialog.ShowDialog() = DialogResult.OK Then
                ' The server folder is created first so the copies below have a destination even
                ' when no document existed yet.
                If Not Directory.Exists(m_frm.m_sRutaDocumentacionServidor) Then
                    Directory.CreateDirectory(m_frm.m_sRutaDocumentacionServidor)
                End If
                For Each sFichero As String In oDialog.FileNames
                    ' The name check goes through ExisteDocumentoEnListview; a duplicate shows its
                    ' own error and the loop goes on with the next file.
                    If ExisteDocumentoEnListview(sFichero) Then
                        WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(sFichero) & ": " & ResourcesPool.GetString("TextFicheroYaExiste"))
                    Else
                        ' The destination is built by plain concatenation, so
                        ' m_sRutaDocumentacionServidor must end with a separator, e.g. "S:\docs\"
                        ' plus "a.pdf". File.Copy without overwrite throws when that name already
                        ' exists in the folder but is not listed, which ends the loop through the
                        ' catch.
                        File.Copy(sFichero, m_frm.m_sRutaDocumentacionServidor & IOUtils.GetFileNameFromPath(sFichero))
                    End If
                Next
                ' Reloading once after the loop picks up every file copied in this call.
                Refrescar()
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The dialog is disposed on every path, including cancel and errors.
            oDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Refresca la lista de documentos.
    ''' </summary>
    Friend Sub Refrescar()

        Try

            FormDocumentacion_Load()


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region '"MetodoPublico"

#Region "MetodoPrivado"

    ''' <summary>
    ''' Comprueba si el documento existe en el list view
    ''' </summary>
    ''' <param name="sFile">Fichero</param>
    Private Function ExisteDocumentoEnListview(ByVal sFile As String) As Boolean
        Dim iCont As Integer

        Try
            For iCont = 0 To m_frm.WinListViewDocumentos.Items.Count - 1
                ' Compares the file-name part of the picked path with column 0, both trimmed and
                ' lowercased; e.g. a picked "A.PDF" matches a row " a.pdf". With no match, or an
                ' empty list, the loop ends and the function returns False.
                If IOUtils.GetFileNameFromPath(sFile).Trim.ToLower = m_frm.WinListViewDocumentos.Items(iCont).SubItems(0).Text.Trim.ToLower Then
                    Return True
                End If
            Next

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Inicializa los elemetos grraficos necesarios
    ''' para el listview
    ''' </summary>
    Private Sub InicializarImageList()
        Dim oImage As Image
        Dim iContador As Integer = 0

        Try
            With m_frm.ImageListIconos
                ' The list is emptied and refilled in the order of oArrayRecursosImagenes, so
                ' index 0 is its first resource name, the index CargarListDocumentos gives to
                ' every row.
                .Images.Clear()
                .ImageSize = New Size(16, 16)

                For iContador = 0 To oArrayRecursosImagenes.Length - 1
                    oImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iContador))
                    .Images.Add(oImage)
                Next
                ' IniciarListViewDocumentos sets this again because it replaces the control this
                ' assignment targets.
                m_frm.WinListViewDocumentos.SmallImageList = m_frm.ImageListIconos
            End With

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Carga la lista donde se visualizan los documentos
    ''' </summary>
    Private Sub CargarListDocumentos()
        Dim iListViewItemSelectedIndex As Integer
        Dim oEntidad As Entidad
        Dim oColumnSorter As ListViewColumnSorter

        Try
            oEntidad = New Entidad

            'Cargamos los datos de los documentos
            Dim dtDocumentos As DataTable = oEntidad.CargarListDocumentos(m_frm.m_sRutaDocumentacionServidor)
            ' The control is replaced after the table is fetched; a Nothing or empty table leaves
            ' the new list empty with no columns.
            IniciarListViewDocumentos()
            If Not dtDocumentos Is Nothing AndAlso dtDocumentos.Rows.Count > 0 Then
                With m_frm.WinListViewDocumentos
                    ' Binding must produce at least four columns, because the widths below and the
                    ' double-click and delete code read columns 0 to 3.
                    .Bind(dtDocumentos)
                    .Columns.Item(0).Width = "400"
                    .Columns.Item(1).Width = "200"
                    ' Columns 2 and 3 get width 0, hiding the flag and folder values that the
                    ' double-click and delete code still read.
                    .Columns.Item(2).Width = "0"
                    .Columns.Item(3).Width = "0"


                    'modificamos el lenguage del objeto .
                    .ChangeLanguage(ResourcesPool.Manager)


                    'Establecemos el tipo de icono que tendra la fila
                    'en este caso será el icono de fichero, ya que no tiene hijos
                    For iListViewItemSelectedIndex = 0 To dtDocumentos.Rows.Count - 1
                        ' Every row gets image index 0, the file icon; the loop assumes binding
                        ' creates exactly one item per table row.
                        .Items(iListViewItemSelectedIndex).ImageIndex = 0
                    Next

                    ' Rows are sorted on column 1 compared as dates; both values are parsed with
                    ' Date.Parse, and if either fails a case-insensitive text comparison is used
                    ' instead.
                    oColumnSorter = New ListViewColumnSorter(1)
                    ' Direction comes from the sorter's own Sorting field; with Descending, an
                    ' earlier x returns 1, so later dates come first.
                    oColumnSorter.Sorting = SortOrder.Descending
                    oColumnSorter.CompararPor = ListViewColumnSorter.TipoCompare.Fecha
                    .Sorting = SortOrder.Descending
                    .ListViewItemSorter = oColumnSorter
                    .Sort()

                End With
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Cleared on every path, including when the table query throws.
            oEntidad = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Carga los datos de los documentos.
    ''' </summary>
    Private Sub CargarDatosDocumentos()
        ' Order matters: the image list must be filled before CargarListDocumentos assigns it and
        ' sets each row's ImageIndex.
        Try
            'Eliminamos el contenido.
            m_frm.WinListViewDocumentos.Clear()

            'Inicializar el ImageList del listview de los documentos
            InicializarImageList()

            'cargar la lista de documentos
            CargarListDocumentos()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Inicializa el listview 
    ''' </summary>
    Private Sub IniciarListViewDocumentos()

        Try
            'Eliminamos el contenido del control
            m_frm.Controls.Remove(m_frm.WinListViewDocumentos)
            m_frm.WinListViewDocumentos.Dispose()

            'Creamos uno nuevo
            m_frm.WinListViewDocumentos = New WinListView()
            'Modificamos todas las propiedades
            With m_frm.WinListViewDocumentos
                .AllowColumnReorder = True
                .AutoArrange = False
                .Cursor = System.Windows.Forms.Cursors.Default
                .FullRowSelect = True
                .Location = New System.Drawing.Point(16, 40)
                .Name = "WinListViewDocumentos"
                .ResourceKeyForToolTip = Nothing
                .ShowHandCursor = False
                .Size = New System.Drawing.Size(696, 432)
                .TabIndex = 27
                .View = System.Windows.Forms.View.Details

            End With
            'Lo añadimos.
            m_frm.Controls.Add(m_frm.WinListViewDocumentos)
            ' Child index 0 brings the new control to the front of the z-order, so it draws above
            ' sibling controls that overlap its bounds.
            m_frm.Controls.SetChildIndex(m_frm.WinListViewDocumentos, 0)

            'Inicializar el ImageList del listview de documentos
            m_frm.WinListViewDocumentos.SmallImageList = m_frm.ImageListIconos

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' guardar log y mostrar mensaje de error empaquetado
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the server file as a zip buffer, writes it to a uniquely named file in the
    ''' configured "CompressionPath" folder, and unzips it to sFullPathToWrite; it returns True when
    ''' all steps finish and reports errors as exceptions.
    ''' </summary>
    Public Function UnSecureReceiveZipFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        Dim sPathToWrite As String
        Dim sPathToZipFile As String
        Dim fs As FileStream

        Try

            'Construimos la ruta donde se copiará el documento.
            sPathToWrite = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))

            If Not Directory.Exists(sPathToWrite) Then
                Directory.CreateDirectory(sPathToWrite)
            End If

            Dim zipComp As New SolteVan.ComponentesDeServidor.Seguridad.ServidorFicherosSeguro
            ' The whole compressed file is held in memory as one byte array before anything is
            ' written.
            Dim arr() As Byte = zipComp.GetBufferZipFromFile(sFullPathToRead)

            ' The same variable is reused here for the compression folder, so the target folder
            ' above is only used for the existence check.
            sPathToWrite = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")

            If Not Directory.Exists(sPathToWrite) Then
                Directory.CreateDirectory(sPathToWrite)
            End If

            ' A unique name keeps earlier responses from colliding; FileMode.CreateNew would throw
            ' if the file already existed.
            sPathToZipFile = IOUtils.getUniqueFileName(sPathToWrite, "Response.zip")
            fs = New FileStream(sPathToZipFile, FileMode.CreateNew, FileAccess.Write)
            fs.Write(arr, 0, arr.Length)
            ' The stream is closed before unzipping so the bytes are flushed and the file is not
            ' held open during extraction.
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If

            SolteVan.ComponentesDeServidor.Utilidades.UnzipResponse(sPathToZipFile, sFullPathToWrite)

            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch exLog As BusinessException
            ' BusinessException passes through unchanged and is not logged here, unlike other
            ' unexpected exceptions.
            Throw exLog
        Catch Ex As Exception
            ' The original exception is sent to the remote log and then replaced here.
            LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New LogSavedException
        Finally
            ' Closes the stream when an error happens after it was opened but before the close
            ' above.
            If Not fs Is Nothing Then fs.Close() : fs = Nothing
        End Try

    End Function


#End Region '"MetodoPrivado"


End Class
