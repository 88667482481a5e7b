' Handles several features of the document-structure form. It checks the selected tree for
' document folders that allow attachments but have no files, and asks the user to confirm before a
' complete submission. It shows help text for the action buttons. It adds certificate-validity
' date columns to a signatures table when they are missing. It also drives a "files mode" list
' view: leerDir fills it with PDFs from a chosen folder and stores each full path in sub-item 3,
' which the double-click handler later opens. The sort fields m_vColumnaOrdenaListViewArchivos and
' m_vOrdenListViewArchivos are shared between leerDir and listViewModoArchivos_ColumnClick.
Option Strict Off

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental.ServicioRDL
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.ServiceComponents
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Generic.Security
Imports Generic.Databases
Imports Generic.DataManager
Imports System.IO
Imports System.Web.Services.Protocols
Imports Gui.Forms
Imports Gui.Forms.WinForm
Imports Gui.FormsC
Imports Gui
Imports Gui.TreeView
Imports Gui.UserControls
Imports SolteVan.ComponentesDeServidor.Box
Imports SolteVan.EvlaRex.Box
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Infocert
Imports SolteVan.EvlaRex.RegistroDocumental.Firmas.ServicioGestionFirmas
Imports SolteVan.EvlaRex.RegistroDocumental.DocGed.ServicioActualizacionArquitecto
Imports System.Drawing

Partial Public Class FormEstructuraDocumentalCode


    ''' <summary>
    ''' Returns True when there is nothing to confirm or the user accepts the dialog, and False only
    ''' when the user presses Cancel. The result is preset to True, so every path that does not
    ''' cancel proceeds. Like the other members here, it rethrows LogSavedException unchanged and
    ''' logs any other exception before wrapping it, so each error is logged once.
    ''' </summary>
    Private Function MostrarMensajeCarpetaSinFicheros(ByVal oNode As TreeNode) As Boolean
        MostrarMensajeCarpetaSinFicheros = True
        Dim sMensaje As String = ""
        Dim oCarpetasVacias As New ArrayList
        Dim oItems As String, i As Integer
        Dim sFolderSeleccionada As String
        Dim bExisteFicheroInexistente As Boolean
        Try
            ' Fills oCarpetasVacias with document folders that allow attachments but have no
            ' files; the rest of the method only formats this list.
            ComprobarFicherosInexistentesEnCarpetasDeDocumento(oNode, oCarpetasVacias)
            sFolderSeleccionada = ""
            ' A single empty folder whose parent is a plain directory switches the whole message
            ' to the grouped layout below, where folders are listed under their parent's text.
            For i = 0 To oCarpetasVacias.Count - 1
                If ObtenerValorAtributoEnNodo(oCarpetasVacias(i).parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                    bExisteFicheroInexistente = True
                    Exit For
                End If
            Next

            If bExisteFicheroInexistente Then
                For i = 0 To oCarpetasVacias.Count - 1
                    ' No se comprueba si está marcado el check de DirectorioPermiteAnexarArchivos al ser un caso no contemplado en el protocolo de envio
                    ' ya que no puede haber subcarpetas en carpetas tras un envio completo sin documentos
                    If Not (ObtenerValorAtributoEnNodo(oCarpetasVacias(i), TipoAtributos.EstructuraIdDocumentacion) = -1) _
                        And Not (ObtenerValorAtributoEnNodo(oCarpetasVacias(i), TipoAtributos.EstructuraIdDocumentacion) = 298) Then

                        ' In grouped mode the parent's text is the group key. An entry whose
                        ' parent text is empty gets no heading and resets the key to empty.
                        oItems = oCarpetasVacias(i).parent.text

                        If oItems <> "" Then
                            ' Groups merge only adjacent entries with the same parent text, so the
                            ' traversal order decides the grouping. For example, x and y under A,
                            ' then z under B, give "<ul><li>A<ul><li>  x</li><li>
                            ' y</li></ul></li><li>B<ul><li>  z</li>".
                            If oItems <> sFolderSeleccionada Then
                                If sMensaje = "" Then
                                    sMensaje = sMensaje & "<ul>"
                                Else
                                    sMensaje = sMensaje & "</ul></li>"
                                End If
                                sMensaje = sMensaje & "<li>" & oCarpetasVacias(i).parent.text & "<ul>"
                            End If
                        End If
                        sMensaje = sMensaje & "<li>  " & oCarpetasVacias(i).text & "</li>"
                        sFolderSeleccionada = oItems
                    End If
                Next
            Else
                For i = 0 To oCarpetasVacias.Count - 1
                    ' No se comprueba si está marcado el check de DirectorioPermiteAnexarArchivos al ser un caso no contemplado en el protocolo de envio
                    ' ya que no puede haber subcarpetas en carpetas tras un envio completo sin documentos
                    If Not (ObtenerValorAtributoEnNodo(oCarpetasVacias(i), TipoAtributos.EstructuraIdDocumentacion) = -1) _
                        And Not (ObtenerValorAtributoEnNodo(oCarpetasVacias(i), TipoAtributos.EstructuraIdDocumentacion) = 298) Then
                        ' In flat mode each folder becomes a bare list item with no parent
                        ' heading, using the same two excluded EstructuraIdDocumentacion values as
                        ' grouped mode.
                        sMensaje = sMensaje & "<li>" & oCarpetasVacias(i).text & "</li>"
                    End If
                Next
            End If
            If sMensaje <> "" Then
                Dim frmMensaje As FormInformacion
                ' No dialog appears when every collected folder was excluded by the
                ' EstructuraIdDocumentacion filter, because the message then stays empty.
                sMensaje = ResourcesPool.GetString("TextMessageConfirmacionEnviocompleoCarpetasVacias") & "<br></br> " & sMensaje

                frmMensaje = New FormInformacion("Confirmación carpetas vacías", sMensaje)
                frmMensaje.ShowCancel = True
                frmMensaje.ShowCheck = False
                frmMensaje.ShowScrollBar = True
                frmMensaje.LinkTextFileInformation = ResourcesPool.GetString("TextMenuVisualizarCompendioEnvioCompleto")
                ' The summary is generated before the dialog opens, so its cost is paid even if
                ' the user never follows the link.
                frmMensaje.PathFileInformacion = GenerarCompendioTorneRa(False)
                ' The height is 400 by default and grows to 500 only when the full message, header
                ' included, exceeds 500 characters.
                frmMensaje.Height = 400
                frmMensaje.ColorLabel = Color.Black
                If sMensaje <> "" Then
                    If sMensaje.Length > 500 Then
                        frmMensaje.Height = 500
                    End If
                End If
                frmMensaje.ChangeColor()
                frmMensaje.ChangeLanguage(ResourcesPool.Manager)
                ' Only Cancel returns False; any other dialog result falls through to the preset
                ' True.
                If frmMensaje.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Walks the tree depth-first, adding to oCarpetas every document folder that permits
    ''' attachments and has no files. A matching node ends its own call, so its own subtree is not
    ''' explored from there.
    ''' </summary>
    Private Sub ComprobarFicherosInexistentesEnCarpetasDeDocumento(ByVal tNodeSeleccionado As TreeNode, ByRef oCarpetas As ArrayList)
        Try
            Dim iTipoNodo As Integer = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo)
            ' The attachment flag is tested for Nothing before it is used as a Boolean, because
            ' nodes that lack the attribute would otherwise fail the late-bound conversion allowed
            ' by Option Strict Off.
            If iTipoNodo = TipoNodo.DirectorioDocumentacion AndAlso ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) IsNot Nothing AndAlso ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) Then
                If Not bDocumentoConArchivos(tNodeSeleccionado) Then
                    ' The Contains check is required: grandchildren are visited both by the
                    ' recursive call on their parent and by the inner loop below, so without it
                    ' they would be added twice.
                    If Not oCarpetas.Contains(tNodeSeleccionado) Then
                        oCarpetas.Add(tNodeSeleccionado)
                    End If
                End If
            Else
                Dim tNode As TreeNode
                Dim tNode2 As TreeNode
                ' For a non-matching node, each child is checked recursively and each grandchild
                ' is checked once more directly. This means the direct children of a matching
                ' document folder are still examined.
                tNode = tNodeSeleccionado.FirstNode
                Dim j As Integer
                While Not tNode Is Nothing
                    ComprobarFicherosInexistentesEnCarpetasDeDocumento(tNode, oCarpetas)
                    For j = 0 To tNode.Nodes.Count - 1
                        tNode2 = tNode.Nodes(j)
                        ComprobarFicherosInexistentesEnCarpetasDeDocumento(tNode2, oCarpetas)
                    Next
                    tNode = tNode.NextNode()
                End While
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Maps an action-button name to its localized help text and writes it into one of three
    ''' labels: document, file or directory. A name that matches no constant leaves all labels
    ''' unchanged.
    ''' </summary>
    Friend Sub MostrarMensajeInfoPanelAcciones(ByVal sButton As String)
        Try
            Const sCTEMENSAJE_INFO_ENVIO_COMPLETO As String = "buttonInfoDocPrepararParaEnviar"
            Const sCTEMENSAJE_INFO_FIRMAR As String = "buttonInfoDocfirmar"
            Const sCTEMENSAJE_INFO_COMUNICACIONES_VISADO As String = "buttonInfoDocComunicacionesVisado"
            Const sCTEMENSAJE_INFO_AUTORRETENCION As String = "buttonInfoDocAutoRetencion"
            Const sCTEMENSAJE_INFO_VISADO_URGENTE As String = "buttonInfoDocvisadourgente"
            Const sCTEMENSAJE_INFO_AÑADIR_ARCHIVOS_TRABAJO As String = "buttonInfoAnadirArchivosTraballo"
            Const sCTEMENSAJE_INFO_ARCHIVO_EXCLUIR As String = "buttonInfoFicheroExcluir"
            Const sCTEMENSAJE_INFO_ARCHIVO_SUSTITUIR As String = "buttonInfoFicheroSustituir"
            Const sCTEMENSAJE_INFO_ARCHIVO_FIRMAR As String = "buttonInfoFicherofirmar"
            Const sCTEMENSAJE_INFO_DIRECTORIO_BORRAR_ARCHIVO As String = "buttonInfoDirectorioBorrarArchivos"
            Const sCTEMENSAJE_INFO_DIRECTORIO_FIRMAR As String = "buttonInfoDirectoriofirmar"
            Const sCTEMENSAJE_INFO_DIRECTORIO_AÑADIR_ARCHIVO As String = "buttonInfoDirectorioAnadirfichero"

            ' Both sides are lower-cased, so the button name matches regardless of letter case.
            Select Case sButton.ToLower
                Case sCTEMENSAJE_INFO_ENVIO_COMPLETO.ToLower()
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("MensajeInfoDocumentoEnvioCompleto")
                Case sCTEMENSAJE_INFO_FIRMAR.ToLower()
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("MensajeInfoDocumentoFirmar")
                Case sCTEMENSAJE_INFO_COMUNICACIONES_VISADO.ToLower()
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("MensajeInfoDocumentoComunicacionesVisado")
                Case sCTEMENSAJE_INFO_AUTORRETENCION.ToLower()
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("MensajeInfoDocumentoAutoRetencion")
                Case sCTEMENSAJE_INFO_VISADO_URGENTE.ToLower()
                    ' The asterisks in this resource text are removed before it is shown in the
                    ' label.
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("TextMessageInfoModeracionVisadoUrgente").Replace("*", "")
                Case sCTEMENSAJE_INFO_AÑADIR_ARCHIVOS_TRABAJO.ToLower()
                    m_frm.labelMensajeInfoDocumento.Text = ResourcesPool.GetString("MensajeInfoModoAñadirArchivosTrabajo")
                Case sCTEMENSAJE_INFO_ARCHIVO_EXCLUIR.ToLower()
                    m_frm.LabelMessageInfoArchivo.Text = ResourcesPool.GetString("MensajeInfoArchivoEliminar")
                Case sCTEMENSAJE_INFO_ARCHIVO_SUSTITUIR.ToLower()
                    m_frm.LabelMessageInfoArchivo.Text = ResourcesPool.GetString("MensajeInfoArchivoSustituir")
                Case sCTEMENSAJE_INFO_ARCHIVO_FIRMAR.ToLower()
                    m_frm.LabelMessageInfoArchivo.Text = ResourcesPool.GetString("MensajeInfoArchivoFirmar")
                Case sCTEMENSAJE_INFO_DIRECTORIO_BORRAR_ARCHIVO.ToLower()
                    ' This reuses the file-delete text but writes it to the directory label
                    ' instead of the file label.
                    m_frm.LabelMensajeInfoDirectorio.Text = ResourcesPool.GetString("MensajeInfoArchivoEliminar")
                Case sCTEMENSAJE_INFO_DIRECTORIO_FIRMAR.ToLower()
                    m_frm.LabelMensajeInfoDirectorio.Text = ResourcesPool.GetString("MensajeInfoDirectorioFirmar")
                Case sCTEMENSAJE_INFO_DIRECTORIO_AÑADIR_ARCHIVO.ToLower()
                    m_frm.LabelMensajeInfoDirectorio.Text = ResourcesPool.GetString("MensajeInfoDirectorioEngadirArchivos")
            End Select

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Adds Fecha_Inicio_Validez_Certificado and Fecha_Fin_Validez_Certificado to
    ''' Instancias_Nuevas_Firmas on DBCentral when they are absent, so calling it again on an
    ''' up-to-date table does nothing.
    ''' </summary>
    Private Sub InsertarColumnasFechasVigenciaCertificado()
        Dim sql As String
        Dim cmd As IDbCommand
        Dim oDSAux As New DataSet
        Try
            ' The query is used only to read the table's column set; the filtered rows themselves
            ' are not used.
            sql = "Select * from  Instancias_Nuevas_Firmas where id_elemento_firmado=0 "
            cmd = Database.Item("DBCentral").NewCommand(sql)

            Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDSAux, "Instancias_Nuevas_Firmas")

            ' Each column is checked and added on its own, so a table that already has one of the
            ' two columns only gets the other.
            If Not oDSAux.Tables("Instancias_Nuevas_Firmas").Columns.Contains("Fecha_Inicio_Validez_Certificado") Then
                sql = "ALTER TABLE Instancias_Nuevas_Firmas ADD Fecha_Inicio_Validez_Certificado datetime "
                cmd = Database.Item("DBCentral").NewCommand()
                cmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(cmd)

            End If

            If Not oDSAux.Tables("Instancias_Nuevas_Firmas").Columns.Contains("Fecha_Fin_Validez_Certificado") Then
                sql = "ALTER TABLE Instancias_Nuevas_Firmas ADD Fecha_Fin_Validez_Certificado datetime "
                cmd = Database.Item("DBCentral").NewCommand()
                cmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(cmd)
            End If

        Catch ex As Exception
            ' Errors are logged but not rethrown, so the caller carries on even if the columns
            ' could not be added.
            LogClient.SaveErrorInRemoteLogFile(ex)

        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Sub

    Private Sub MostrarModoAñadirArchivosCarpeta()
        Dim sql As String
        Dim cmd As IDbCommand
        Dim oDSTemp As New DataSet

        Try

        Catch ex As Exception


        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the files-mode list with every PDF under a user-chosen folder and its subfolders. When
    ''' bAgregar is True, new entries are appended to the current list. The function returns True
    ''' only if at least one new PDF was added, and False when the dialog is cancelled, the folder
    ''' is rejected, the user declines the large-folder warning, or every PDF was already listed.
    ''' </summary>
    Friend Function leerDir(ByVal bAgregar As Boolean) As Boolean

        Try
            If bAgregar = False Then
                m_frm.ListViewModoArchivos.Items.Clear()
            End If
            m_frm.ListViewModoArchivos.View = View.Details

            Dim Fileinf As IO.FileInfo
            Dim ItemX As ListViewItem
            Dim SubItem As ListViewItem.ListViewSubItem
            Dim bAlgunPDF As Boolean
            Dim oFolderBrowserDialog As New FolderBrowserDialog
            oFolderBrowserDialog.ShowNewFolderButton = False
            m_frm.Cursor = Cursors.WaitCursor

            oFolderBrowserDialog.Description = ResourcesPool.GetString("TextInfoSeleccionCarpetaModoAñadirArchivosTrabajo")
            ' The dialog opens at the last accepted folder, which is remembered across calls in
            ' m_sRutaSeleccionada.
            If m_sRutaSeleccionada <> "" Then
                oFolderBrowserDialog.SelectedPath = m_sRutaSeleccionada
            End If
            If oFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' Rejects the system folders and the drive root of the Windows folder. Only the
                ' root comparison upper-cases the selected path; the other comparisons need an
                ' exact match.
                If oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) Or _
                oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) Or _
                oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.System) Or _
                oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyComputer) Or _
                oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.SystemX86) Or _
                oFolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Windows) Or _
                oFolderBrowserDialog.SelectedPath.ToUpper = System.IO.Directory.GetDirectoryRoot(System.Environment.GetFolderPath(Environment.SpecialFolder.Windows)) Then

                    WinMsgForm.ShowError("Carpeta de windows no permitida")
                    Return False
                End If

                m_sRutaSeleccionada = oFolderBrowserDialog.SelectedPath
                Dim oDirectoryinfo As New IO.DirectoryInfo(oFolderBrowserDialog.SelectedPath)
                ' The recursive PDF count is done once for this warning and again for the loop
                ' below. Above 1000 files the user must answer Yes to continue.
                If oDirectoryinfo.GetFiles("*.pdf", SearchOption.AllDirectories).Length > 1000 Then
                    If WinMsgForm.ShowQuestion(oFolderBrowserDialog.SelectedPath & vbNewLine & "Número de .pdfs. localizados > 1000 ¿Estás seguro de continuar?", Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        Return False
                    End If
                End If

                ' An empty list resets the sort state so that the default sort on column 3 is
                ' applied further down.
                If m_frm.ListViewModoArchivos.Items.Count = 0 Then
                    m_vColumnaOrdenaListViewArchivos = Nothing
                    m_vOrdenListViewArchivos = SortOrder.None
                End If


                m_frm.ListViewModoArchivos.BeginUpdate()

                m_frm.ListViewModoArchivos.Font = m_FontNormal
                m_frm.Cursor = Cursors.WaitCursor
                For Each Fileinf In oDirectoryinfo.GetFiles("*.pdf", SearchOption.AllDirectories)

                    ' Items.Find searches item keys, and each item's key is its full path, so a
                    ' file that is already listed is skipped when appending.
                    If m_frm.ListViewModoArchivos.Items.Find(Fileinf.FullName, True).Length = 0 Then
                        ItemX = m_frm.ListViewModoArchivos.Items.Add(IOUtils.GetFileNameFromPath(Fileinf.FullName))
                        ItemX.Name = Fileinf.FullName
                        SubItem = New ListViewItem.ListViewSubItem
                        ItemX.SubItems.Add(SubItem)
                        SubItem.Text = Fileinf.LastWriteTime.ToString
                        'Se inserta la ruta relativa
                        SubItem = New ListViewItem.ListViewSubItem
                        ItemX.SubItems.Add(SubItem)
                        ' Builds the relative folder: the selected path and the file name are
                        ' removed from the full path, and the rest is appended to GetLastFolder's
                        ' result. For example, with D:\Obra selected, D:\Obra\Planos\a.pdf leaves
                        ' "\Planos\".
                        SubItem.Text = IOUtils.GetLastFolder(oFolderBrowserDialog.SelectedPath) & Fileinf.FullName.Replace(oFolderBrowserDialog.SelectedPath, "").Replace(IOUtils.GetFileNameFromPath(Fileinf.FullName), "")
                        SubItem = New ListViewItem.ListViewSubItem
                        ItemX.SubItems.Add(SubItem)

                        ' The double-click handler reads the full path from this sub-item, index
                        ' 3, to open the file.
                        SubItem.Text = Fileinf.FullName
                        SubItem = New ListViewItem.ListViewSubItem
                        ItemX.SubItems.Add(SubItem)
                        SubItem.Text = Fileinf.CreationTime
                        bAlgunPDF = True
                    End If


                Next
                m_frm.ListViewModoArchivos.SmallImageList = m_frm.ImageListIconos

                For Each ItemX In m_frm.ListViewModoArchivos.Items
                    ' Every item, including those added earlier, gets the last image in the list,
                    ' based on the length of oArrayRecursosImagenesTraza.
                    ItemX.ImageIndex = oArrayRecursosImagenesTraza.Length - 1
                Next

                ' When no sort column is set yet, the list is sorted ascending by full path by
                ' simulating a click on column 3. The sender is passed as Nothing because the
                ' handler ignores it.
                If (m_vColumnaOrdenaListViewArchivos Is Nothing) Then
                    Dim oEvento As New System.Windows.Forms.ColumnClickEventArgs(3)
                    m_vOrdenListViewArchivos = SortOrder.Ascending
                    listViewModoArchivos_ColumnClick(Nothing, oEvento)
                End If
                m_frm.ListViewModoArchivos.EndUpdate()

                ' The first column's header shows the total number of listed files, including
                ' those from earlier calls when appending.
                m_frm.ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") & " (" & m_frm.ListViewModoArchivos.Items.Count & ")"


                Return bAlgunPDF

            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            ' The cursor is restored on every exit, including the early returns and a cancelled
            ' dialog.
            m_frm.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Opens the first selected file with its associated program, using the full path stored in
    ''' sub-item 3 by leerDir. If the file has been moved or deleted since it was listed, an error
    ''' is shown instead.
    ''' </summary>
    Friend Sub listViewModoArchivos_DoubleClick()
        Try
            If m_frm.ListViewModoArchivos.SelectedItems.Count > 0 Then
                Dim sRutaAbsoluta As String
                Dim item As ListViewItem = m_frm.ListViewModoArchivos.SelectedItems(0)
                sRutaAbsoluta = item.SubItems(3).Text
                m_frm.Cursor = Cursors.WaitCursor
                If System.IO.File.Exists(sRutaAbsoluta) Then
                    IOUtils.StartFile(sRutaAbsoluta)
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                    m_frm.Refresh()
                End If
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Clicking the same column again toggles between ascending and descending; a different column,
    ''' or the first sort, always starts ascending. The chosen column and order are stored so the
    ''' next click can compare against them.
    ''' </summary>
    Friend Sub listViewModoArchivos_ColumnClick(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.ColumnClickEventArgs)


        ' Determine whether the column is the same as the last column clicked.
        Dim oSortOrder As SortOrder
        ' The header is fetched before the Try block, so an out-of-range column index is thrown
        ' here without being logged.
        Dim clickedCol As ColumnHeader = m_frm.ListViewModoArchivos.Columns(e.Column)

        Try


            ' Set the ListViewItemSorter property to a new ListViewItemComparer
            ' object. Setting this property immediately sorts the 
            ' ListView using the ListViewItemComparer object.
            If m_vColumnaOrdenaListViewArchivos Is Nothing Then
                oSortOrder = SortOrder.Ascending
                m_vOrdenListViewArchivos = SortOrder.Ascending
            Else
                ' ColumnHeader does not override Equals, so this compares object identity and
                ' matches only the very same header object that was stored earlier.
                If clickedCol.Equals(m_vColumnaOrdenaListViewArchivos) Then
                    If m_vOrdenListViewArchivos = SortOrder.Ascending Then
                        oSortOrder = SortOrder.Descending
                        m_vOrdenListViewArchivos = SortOrder.Descending
                    Else
                        oSortOrder = SortOrder.Ascending
                        m_vOrdenListViewArchivos = SortOrder.Ascending
                    End If
                Else
                    ' New column. Sort ascending.
                    oSortOrder = SortOrder.Ascending
                    m_vOrdenListViewArchivos = SortOrder.Ascending
                End If
            End If


            ' Set the column number that is to be sorted; default to ascending.

            ' Perform the sort with these new sort options.

            m_vColumnaOrdenaListViewArchivos = clickedCol
            ' The new comparer gets the column index and order. The explicit Sort call sorts again
            ' even when the sorter object is replaced by an equivalent one.
            m_frm.ListViewModoArchivos.ListViewItemSorter = New COrdenarListview(e.Column, oSortOrder)
            m_frm.ListViewModoArchivos.Sort()
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default


        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file into a byte array and returns Nothing when the path does not exist. An
    ''' empty file gives a zero-length array, because the upper bound Length - 1 is -1.
    ''' </summary>
    Private Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()
        Try
            If System.IO.File.Exists(sRutaArchivo) Then
                Dim Fs As New System.IO.FileStream(sRutaArchivo, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' Fs.Length is a Long that is narrowed implicitly to an array bound under Option
                ' Strict Off, so files larger than the Integer range cannot be read this way.
                Dim oBytes(Fs.Length - 1) As Byte
                Fs.Read(oBytes, 0, Fs.Length)
                Fs.Close()
                Return oBytes
            Else
                Return Nothing
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Compares tree nodes by their Tag values, for use wherever an IComparer of TreeNode objects
    ''' is needed.
    ''' </summary>
    Public Class NodeSorter
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements System.Collections.IComparer.Compare

            Dim tx As TreeNode = CType(x, TreeNode)
            Dim ty As TreeNode = CType(y, TreeNode)

            ' The Tags are subtracted with late binding, so both must hold numbers. A negative
            ' result puts x first. For example, Tags 3 and 7 give -4, so the node with Tag 3 comes
            ' first.
            Return tx.Tag - ty.Tag

        End Function


    End Class

End Class
