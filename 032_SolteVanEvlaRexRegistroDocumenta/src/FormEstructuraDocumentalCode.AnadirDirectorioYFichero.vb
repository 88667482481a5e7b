' Handles three jobs for the document-structure form: adding optional folders to the tree,
' checking whether a file may be added to a folder node, and listing files removed from a
' delivery. MenuAnadirDirectorioCarpetas copies the documentation-types table from
' m_frm.m_dSetTipos and prunes it against the tree. When tracing is active, it narrows the list
' further with the server's optional-folder structure. It then shows a selection dialog and passes
' each chosen row to AniadirDirectorioCarpeta, adding a missing parent folder before its child.
' bCompruebaEsPosibleAnhadirFichero builds the remote path, runs every check, collects the
' failures, shows one message per failure and returns a single verdict. Each method logs
' unexpected exceptions remotely and rethrows them as Log.LogSavedException.
Imports Generic
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms

Partial Public Class FormEstructuraDocumentalCode

#Region " Constantes "
    'Constantes

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Tratamiento del menú contextual "Añadir Carpetas opcionales"
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub MenuAnadirDirectorioCarpetas(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Declared outside the Try so the Finally block can dispose the dialog however the method
        ' exits.
        Dim oForm As FormSeleccionElementos
        Dim iCont As Integer
        Dim dtCarpetasSeleccionadas As DataTable
        Dim dtOpcionales As DataTable
        Try

            ' With nothing selected the method returns inside the Try, so Finally still runs and
            ' resets the cursor.
            If m_frm.treeEstructura.SelectedNodes.Count = 0 Then
                Return
            End If

            ' The wait cursor stays until Finally restores Cursors.Default.
            m_frm.Cursor = Cursors.WaitCursor

            ' NodoPadre is walked up to the enclosing Documento node. The loop assumes the
            ' selected node sits somewhere under one.
            Dim NodoPadre As Windows.Forms.TreeNode = m_frm.treeEstructura.SelectedNode

            While ObtenerValorAtributoEnNodo(NodoPadre, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                NodoPadre = NodoPadre.Parent
            End While

            ' oIdGrupoDocumental stays Nothing when the selected node is neither a Directorio nor
            ' a Documento, and that skips the server-side narrowing further down.
            Dim oIdGrupoDocumental As Number
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                ' For a folder node, the group id comes from the node itself.
                oIdGrupoDocumental = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                                 TipoAtributos.EstructuraIdGrupoDocumental)
            ElseIf ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                  TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                ' For a document node, the group id is derived from the folder nodes under that
                ' document.
                oIdGrupoDocumental = DameoIdGrupoDocumentalDeNodosCarpetaEnNodoDocumento(NodoPadre)
            End If

            'Obtenemos en un datatable todos los tipos de documento
            Dim IdTipoDocumento As Integer = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                                         TipoAtributos.IdTipoTituloDocumento)

            'Para ayudar a su identificación, añadimos una nueva columna al datatable que se usará 
            'para almacenar el grupo documental. Y otra para la documentacion padre,
            'renombramos algunos campos
            'Eliminamos TODOS los tipos de documento que puedan ser agrupados y NO sean anhadibles,
            'Dejando SOLO los que son anhadibles
            dtCarpetasSeleccionadas = m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Copy()
            ' Copy leaves the shared types table untouched. Columns.Add with only a name creates
            ' String columns to hold the group id, the parent id and the parent's name.
            dtCarpetasSeleccionadas.Columns.Add("Id_Grupo_Documental")
            dtCarpetasSeleccionadas.Columns.Add("Id_Documentacion_Padre")
            dtCarpetasSeleccionadas.Columns.Add("NombreDoc_Padre")

            ' The renamed columns are the names used by the Select filter below and by the
            ' visible-column list of the dialog.
            dtCarpetasSeleccionadas.Columns("Nombre").ColumnName = "NombreDoc"
            dtCarpetasSeleccionadas.Columns("Tipos_Documentacion.Id_Documentacion").ColumnName = "Id_Documentacion"
            ' Accepting changes first puts every copied row in the Unchanged state. A later Delete
            ' then only marks a row instead of removing it, so row indexes in the copy keep
            ' matching the source table during the loop.
            dtCarpetasSeleccionadas.AcceptChanges()

            ' The loop walks the source table by index and deletes the row at the same index in
            ' the copy. This works because deletions are only marked until AcceptChanges after the
            ' loop.
            For iCont = 0 To m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Rows.Count - 1
                'ESTE CONTROL ES NECESARIO PARA VP-0015
                If BuscarNodoPorAtributo(m_frm.treeEstructura.SelectedNode, _
                    TipoAtributos.EstructuraIdDocumentacion, _
                    m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Rows(iCont).Item("TIPOS_Documentacion.Id_documentacion"), False) IsNot Nothing Then
                    ' A documentation type that already has a node under the selected node is
                    ' removed from the candidates.
                    dtCarpetasSeleccionadas.Rows(iCont).Delete()
                End If

                'Eliminar los elementos no anhadibles
                If CBool(m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Rows(iCont).Item("Anhadible") Is DBNull.Value OrElse _
                                m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Rows(iCont).Item("Anhadible") = 0) Then
                    ' A row already marked by the existence check is not deleted a second time.
                    If (dtCarpetasSeleccionadas.Rows(iCont).RowState <> DataRowState.Deleted) Then
                        dtCarpetasSeleccionadas.Rows(iCont).Delete()
                    End If
                End If
            Next
            ' Rows marked as deleted are now physically removed. What remains are addable types
            ' not yet present under the selection.
            dtCarpetasSeleccionadas.AcceptChanges()

            ' With tracing off, the group id is discarded. The server filtering is skipped,
            ' dtOpcionales stays Nothing, and chosen rows are later passed straight to
            ' AniadirDirectorioCarpeta.
            If Not m_bActivarTraza Then
                oIdGrupoDocumental = Nothing
            End If

            If (oIdGrupoDocumental IsNot Nothing) Then
                Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()
                ' Asks the server for the optional folders of this document type and group in the
                ' current language, and keeps the table "CarpetasOpcionales".
                dtOpcionales = oEstructuraDocumental.DameEstructuraOpcional(IdTipoDocumento, oIdGrupoDocumental.Value, ResourcesPool.ActualLanguage).Tables("CarpetasOpcionales")
                'Tenemos un datatablente resultado donde mostrar solo los tipos que se pueden añadir
                '(eliminamos los que no son añadibles o añadibles múltiples que ya existan)
                'Para conserva la jerarquíta tenemos en cuenta el id de grupo documental
                'Esta selección debe hacerse en la entidad del servidor


                'Seleccion en la interfaz los elementos 

                Dim dr As DataRow
                ' Delete inside this For Each only marks rows, so the Rows collection is not
                ' altered while it is enumerated.
                For Each dr In dtCarpetasSeleccionadas.Rows
                    Dim Rows() As DataRow

                    ' The filter is built by concatenation. For example, an id of 15 gives
                    ' "id_documentacion=15", and only the first match is used.
                    Rows = dtOpcionales.Select("id_documentacion=" & dr("Id_Documentacion"))

                    ' A matching row copies its parent id, the parent's name and the group id into
                    ' the candidate.
                    If Rows.GetLength(0) > 0 Then
                        dr("Id_Documentacion_Padre") = Rows(0)("Id_Documentacion_Padre")
                        If Not (dr("Id_Documentacion_Padre") Is DBNull.Value) Then
                            ' The parent's name is looked up in the types table by its qualified
                            ' id column. This assumes the parent id exists there.
                            dr("NombreDoc_Padre") = m_frm.m_dSetTipos.Tables("TIPOS_Documentacion").Select("TIPOS_Documentacion.Id_Documentacion=" & dr("Id_Documentacion_Padre"))(0).Item("Nombre")
                        End If
                        dr("Id_grupo_documental") = oIdGrupoDocumental.Value
                    End If

                    'Si tenemos el nodo directorio o el documento entonces lo tenemos cojo
                    If Not ((Rows.GetLength(0) > 0 And ((ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                        TipoAtributos.TipoNodo) = TipoNodo.Documento) OrElse _
                            (dr("Id_Documentacion_Padre") IsNot DBNull.Value AndAlso dr("id_documentacion_padre") = _
                            ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion))))) Then
                        dr.Delete()
                    End If
                Next

            End If
            ' Removes the rows marked in the narrowing loop. When that block was skipped, this
            ' changes nothing.
            dtCarpetasSeleccionadas.AcceptChanges()

            If dtCarpetasSeleccionadas.Rows.Count > 0 Then
                ' The dialog receives the pruned table, a localized prompt and the column name
                ' "Activo".
                oForm = New FormSeleccionElementos(dtCarpetasSeleccionadas, _
                                        False, ResourcesPool.GetString("TextMessageSeleccioneCarpetasOpcionales"), New String() {"Activo"})
                ' Only the folder name and its parent's name are shown to the user.
                oForm.ColumnasVisibles = New String() {"NombreDoc", "NombreDoc_Padre"}
                oForm.FormWidth = 550
                oForm.FormHeight = 550

                'Con esto nos confluira las carpetas padre
                oForm.GridElementos.Font = New Font("Tahoma", 8)
                oForm.FormBorderStyle = FormBorderStyle.FixedSingle

                ' Clears any earlier selection before the dialog opens.
                oForm.ItemsSeleccionados = Nothing
                oForm.ChangeLanguage(ResourcesPool.Manager)
                Dim dtCarpetasSeleccionadasPorUsuario As New DataTable
                ' Folders are added only when the user confirms with OK and selects at least one
                ' row.
                If oForm.ShowDialog = DialogResult.OK Then
                    If oForm.dTableSeleccion.Rows.Count > 0 Then
                        'Añadimos las carpetas padre y por último añadimos las carpetas elegidas
                        dtCarpetasSeleccionadasPorUsuario = oForm.dTableSeleccion
                        oForm.Dispose()
                        ' Each selected row is added in turn. A row's parent is handled before the
                        ' row itself, so the child has a folder to go into.
                        For Each drSeleccionadas As DataRow In dtCarpetasSeleccionadasPorUsuario.Rows
                            Dim rows As DataRow()
                            ' dtOpcionales exists only when the server narrowing ran. Only then
                            ' are rows re-read from it by id and group.
                            If Not dtOpcionales Is Nothing Then
                                'Añadir al directorio el padre primero
                                If Not drSeleccionadas("id_documentacion_padre") Is DBNull.Value AndAlso Not BuscarNodoPorAtributo(NodoPadre, _
                                            TipoAtributos.EstructuraIdDocumentacion, drSeleccionadas("id_documentacion_padre"), False) IsNot Nothing Then
                                    Dim rowsPadre As DataRow()
                                    ' The parent row is selected by its id and the chosen row's
                                    ' group id. The code assumes at least one such row exists.
                                    rowsPadre = dtOpcionales.Select("id_documentacion=" & drSeleccionadas("id_documentacion_padre") & " And Id_Grupo_Documental=" & drSeleccionadas("id_grupo_documental"))

                                    AniadirDirectorioCarpeta(rowsPadre(0))
                                End If
                                rows = dtOpcionales.Select("id_documentacion=" & drSeleccionadas("id_documentacion") & " And Id_Grupo_Documental=" & drSeleccionadas("id_grupo_documental"))

                                ' The full server row for the chosen folder, matched by id and
                                ' group, is what gets added.
                                AniadirDirectorioCarpeta(rows(0))
                            Else
                                ' Without server data, the dialog's own row is passed as is.
                                AniadirDirectorioCarpeta(drSeleccionadas)
                            End If

                        Next
                    End If
                End If
            Else
                ' When no candidates remain, the user is told, and the selected node's text is
                ' shown in upper case.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNohayCarpetasOpcionales") & " " & m_frm.treeEstructura.SelectedNode.Text.ToUpper)
            End If
            ' Repaints the form so added nodes and closed dialogs are redrawn.
            m_frm.Refresh()
        Catch oEx As Log.LogSavedException
            ' An exception that is already logged passes through unchanged, so it is not logged
            ' twice.
            Throw oEx
        Catch oEx As Exception
            ' Any other exception is logged remotely once and replaced by LogSavedException, so
            ' callers deal with one exception type.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Log.LogSavedException
        Finally
            ' Also runs after the early return and after errors, so the dialog is always released.
            If Not oForm Is Nothing Then
                oForm.Dispose()
                oForm = Nothing
            End If
            ' Restores the cursor set at the start, on every exit path.
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Comprueba si es posible añadir los archivos al nodo
    '''   Se comprueba:
    '''   * Nombre de fichero
    '''   * Extensión
    '''   * Tamaño
    '''   * Ya existencia del archivo previamente en el directorio
    '''
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function bCompruebaEsPosibleAnhadirFichero(ByVal oNodoSeleccionado As System.Windows.Forms.TreeNode, ByVal NombreFileAnhadir As String, ByVal NombreFileEnDisco As String, Optional ByVal bObviarComprobacionExistenciaFicheroConMismoNombre As Boolean = False, Optional ByVal NombreFileAEliminar As String = "") As Boolean
        'Inicializamos la variable acumuladora de errores
        Dim sbArchivosConNombreDemasiadoGrande As New System.Text.StringBuilder
        ' Each builder collects file names for one kind of failure. A non-empty builder means one
        ' error message is shown after the checks.
        Dim sbArchivosConRutaDemasiadoGrande As New System.Text.StringBuilder


        Dim sbArchivosNoPermitidosPorExtension As New System.Text.StringBuilder
        ' The stream is opened only to read the file size, and Finally closes it.
        Dim fi As System.IO.FileStream
        Dim sbArchivosTamanhoDemasiadoGrande As New System.Text.StringBuilder
        Dim sbArchivosProtegidos As New System.Text.StringBuilder
        Dim sbArchivosOrigenFirma As New System.Text.StringBuilder
        Dim iTamanhoMaximoEnMegas, iDocumento As Integer
        ' Despite its name, this flag becomes True when the file exceeds the size limit.
        Dim bArchivoDelTamanhoPermitido As Boolean
        Dim bControlMaximoNumeroArchivosPermitidos As Boolean
        Dim bCertificadoConFirmaCorrupta As Boolean
        Dim bArchivoProtegidoContraEscritura As Boolean
        ' bCorrecto becomes True only on the PDF path with no failures, and the blocking flags
        ' checked at the end can set it back to False.
        Dim bCorrecto As Boolean
        Dim sDirectorioBaseRemoto As String
        Dim bRutaSuperaLongitudMaxima As Boolean
        Dim bDocNuevoModelo As Boolean
        Dim dTFunciones As DataTable

        Try
            ' The configured limit is parsed as an integer. A missing or non-numeric value ends in
            ' the generic handler and a LogSavedException.
            iTamanhoMaximoEnMegas = Integer.Parse(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_FICHERO_TAMAÑO_MAXIMO))

            bDocNuevoModelo = CBool(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoNuevoModelo))

            ' The path is built from several parts in order. It starts with the startup folder and
            ' the configured base folder. Then come the root node text, the document id and
            ' "ENTREGA", then the parent folder text when the parent is a Directorio, then the
            ' node text and finally the file name.
            sDirectorioBaseRemoto = System.IO.Path.Combine(Application.StartupPath, System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO))
            sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, m_frm.treeEstructura.Nodes(0).Text)

            sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, _
                ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento).ToString())
            sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, "ENTREGA")

            If ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, _
                          TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, oNodoSeleccionado.Parent.Text)
            End If

            sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, oNodoSeleccionado.Text)
            sDirectorioBaseRemoto = System.IO.Path.Combine(sDirectorioBaseRemoto, IOUtils.GetFileNameFromPath(NombreFileAnhadir))

            ' The length of that full path decides whether a PDF is reported for its path rather
            ' than for its name. For example, a 260-character path sets the flag.
            If sDirectorioBaseRemoto.Length > 255 Then bRutaSuperaLongitudMaxima = True

            'Verificar la existencia del fichero en el nodo
            '(o comprobar que no se quiere añadir de para editar)
            If bObviarComprobacionExistenciaFicheroConMismoNombre OrElse Not ComprobarExistenciaFicheroEnDocumento(oNodoSeleccionado, NombreFileAnhadir) Or NombreFileAEliminar.ToLower() = IOUtils.GetFileNameFromPath(NombreFileAnhadir).ToLower() Then
                'Comprobar tipo de documentación del padre:
                ' Si es "Certificado Final de Obra" o "Certificado de Final de Obra Estructuras" y es una
                ' carpeta no estándar y no estamos en el proceso de edición de Libres de REL
                ' el número máximo de archivos en directorio no puede ser excedido.

                'Buscamos primero el padre anterior al nodo "RAIZ":
                Dim oNodoPadre As TreeNode = oNodoSeleccionado
                ' Walks up to the Documento node, whose title type decides the certificate rule.
                While ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                    oNodoPadre = oNodoPadre.Parent
                End While

                ' In the old model, a certificate-type document whose folder has an id other than
                ' -1 and already holds at least one node is blocked. A second file there triggers
                ' the maximum-files error.
                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra( _
                                        ObtenerValorAtributoEnNodo(oNodoPadre, TipoAtributos.IdTipoTituloDocumento)) And _
                                        ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> -1 And _
                                        oNodoSeleccionado.Nodes.Count > 0 And _
                                        Not bDocNuevoModelo Then
                    bControlMaximoNumeroArchivosPermitidos = True
                End If

                ' Reads attributes of the file on disk, not the name it will have in the tree.
                Dim fInfo As New System.IO.FileInfo(NombreFileEnDisco)

                ' Si el archivo en disco tiene el atributo de solo lectura habilitado, se lo deshabilitamos
                ' para poder modificarlo

                If fInfo.IsReadOnly Then
                    Try
                        ' Setting Normal clears read-only along with any other attributes. If that
                        ' fails, the file is reported as write-protected and refused.
                        SetAttr(NombreFileEnDisco, FileAttribute.Normal)
                    Catch ex As Exception
                        bArchivoProtegidoContraEscritura = True
                    End Try
                End If

                'Miramos el certificado para ver si tiene las firmas válidas y si viene del mismo usuario 
                'que generó la carpeta del proyecto.
                Dim oCertTORTAFEN As New SolteVan.EvlaRex.Seguridad.CertificadoTORTAFEN

                ' Failures while loading the folder's functions are ignored and leave dTFunciones
                ' as Nothing. That case still requires the signature check.
                Try
                    'Comprobar si el archivo a insertar se puede vincular a una función     
                    iDocumento = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion)
                    dTFunciones = GetFuncionesCarpeta(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdGrupoDocumental).value, iDocumento, False)
                    ' Según nos piden, si puede estarnos vivculado a NINGUNA FUNCION (es decir NO TIENE asicoada una FUNCION ), en estos casos no se exigirá integridad
                Catch ex As Exception

                End Try

                'Verificar validez del certificado si es uno
                If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> -1 AndAlso _
                        (dTFunciones Is Nothing OrElse dTFunciones.Rows.Count > 0 OrElse iDocumento = 220) Then
                    If Not oCertTORTAFEN.VerificarIntegridadFirmas(NombreFileEnDisco) Then
                        bCertificadoConFirmaCorrupta = True
                    End If
                End If

                'Que la altura máxima en directorio sea la permitida.
                Try
                    ' In the new model, a positive per-folder maximum that the current child count
                    ' has reached blocks the file. For example, a maximum of 3 with 3 children
                    ' sets the flag.
                    If bDocNuevoModelo Then
                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos) > 0 AndAlso ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos) <= oNodoSeleccionado.Nodes.Count Then
                            bControlMaximoNumeroArchivosPermitidos = True
                        End If
                    End If
                Catch ex As Exception
                    ' If reading the attribute fails, no limit is enforced. The old-model flag
                    ' cannot be lost here, because this branch runs only for the new model.
                    bControlMaximoNumeroArchivosPermitidos = False
                End Try


                If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentoNuevoModelo) Then
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        ' In the new model with TORNERA, the limit is scaled by the
                        ' folder's proportion. For example, 5000 with a proportion of 3 gives
                        ' 15000.
                        iTamanhoMaximoEnMegas *= ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioProporcionTamanhoArchivos)
                    Else
                        iTamanhoMaximoEnMegas *= 1
                    End If
                End If

                ' Only files whose lower-cased extension equals EXTENSION_FICHERO_PDF go on to the
                ' size and protection checks. Any other file is reported under the extension
                ' error.
                If IOUtils.GetFileExtension(NombreFileAnhadir).ToLower() = EXTENSION_FICHERO_PDF Then
                    ' A path that is too long takes priority, so such a file is reported only as a
                    ' long path, even if its name is also too long.
                    If bRutaSuperaLongitudMaxima Or IOUtils.GetFileNameFromPath(NombreFileAnhadir).Length > MAX_LONGITUD_NOMBRE_FICHERO Then
                        If Not bRutaSuperaLongitudMaxima Then
                            'Archivo con un nombre de longitud demasiado larga
                            If sbArchivosConNombreDemasiadoGrande.ToString() = String.Empty Then
                                sbArchivosConNombreDemasiadoGrande.Append(IOUtils.GetFileNameFromPath(NombreFileAnhadir))
                            Else
                                sbArchivosConNombreDemasiadoGrande.Append(", ").Append(vbCrLf).Append(IOUtils.GetFileNameFromPath(NombreFileAnhadir))
                            End If
                        Else
                            If sbArchivosConRutaDemasiadoGrande.ToString() = String.Empty Then
                                'Archivo que supera la longitud de ruta 
                                sbArchivosConRutaDemasiadoGrande.Append(IOUtils.GetFileNameFromPath(NombreFileAnhadir))
                            Else
                                sbArchivosConRutaDemasiadoGrande.Append(", ").Append(vbCrLf).Append(IOUtils.GetFileNameFromPath(NombreFileAnhadir))
                            End If
                        End If
                    Else
                        ' The file size is compared against the limit times 1000. For example, a
                        ' limit of 5000 gives 5,000,000 bytes.
                        fi = System.IO.File.OpenRead(NombreFileEnDisco)
                        bArchivoDelTamanhoPermitido = False
                        Try
                            ' For this folder the threshold is tripled. A limit of 5000 then
                            ' allows up to 15,000,000 bytes, and the protection check is not made.
                            If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) = 8 Then
                                'Para la documentación GIS-SIG permitiremos un tamaño de archivo
                                'multiplicado por tres
                                If (fi.Length > (iTamanhoMaximoEnMegas * 3 * 1000)) Then
                                    bArchivoDelTamanhoPermitido = True
                                End If
                            Else
                                If (fi.Length > (iTamanhoMaximoEnMegas) * 1000) Then
                                    bArchivoDelTamanhoPermitido = True
                                Else
                                    Dim oPdfManager As New ComponentesDeServidor.RegistroDocumental.PdfManager
                                    ' Protection is checked only for files within the size limit,
                                    ' and only when the node does not allow protected files
                                    ' (attribute "1").
                                    If Not (ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioPermiteArchivosProtegidos) = "1") AndAlso oPdfManager.ArchivoProtegido(NombreFileEnDisco) Then
                                        If sbArchivosProtegidos.ToString = String.Empty Then
                                            sbArchivosProtegidos.Append(NombreFileEnDisco)
                                        Else
                                            sbArchivosProtegidos.Append(", ").Append(vbCrLf).Append(NombreFileEnDisco)
                                        End If

                                    Else

                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' If the protection check throws, only the size test is repeated, and
                            ' the file is not reported as protected.
                            If (fi.Length > (iTamanhoMaximoEnMegas) * 1000) Then
                                bArchivoDelTamanhoPermitido = True
                            End If
                        End Try

                        If bArchivoDelTamanhoPermitido Then
                            'Tamaño mayor que el máximo Permitido
                            If sbArchivosTamanhoDemasiadoGrande.ToString() = String.Empty Then
                                sbArchivosTamanhoDemasiadoGrande.Append(NombreFileEnDisco)
                            Else
                                sbArchivosTamanhoDemasiadoGrande.Append(", ").Append(vbCrLf).Append(NombreFileEnDisco)
                            End If
                        Else
                            ' The file is accepted only when no protection or signature-origin
                            ' failure was recorded.
                            If sbArchivosProtegidos.ToString = String.Empty Then
                                If sbArchivosOrigenFirma.ToString = String.Empty Then
                                    'Se mete el archivo y sin problemas
                                    bCorrecto = True
                                End If
                            End If
                        End If
                    End If
                Else
                    'La extensión no es .PDF
                    If sbArchivosNoPermitidosPorExtension.ToString() = String.Empty Then
                        sbArchivosNoPermitidosPorExtension.Append(NombreFileEnDisco)
                    Else
                        sbArchivosNoPermitidosPorExtension.Append(", ").Append(vbCrLf).Append(NombreFileEnDisco)
                    End If
                End If

            Else
                ' The duplicate message names the document. That is the parent when the parent is
                ' a Documento, otherwise the grandparent.
                If ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                    WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(NombreFileAnhadir) & vbCrLf & vbCrLf & ResourcesPool.GetString(KEY_TEXTO_ERROR_FICHERO_EXISTENTE) & oNodoSeleccionado.Parent.Text)
                Else
                    WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(NombreFileAnhadir) & vbCrLf & vbCrLf & ResourcesPool.GetString(KEY_TEXTO_ERROR_FICHERO_EXISTENTE) & oNodoSeleccionado.Parent.Parent.Text)
                End If
            End If

            'Limpiar la entrada de mensajes e imágenes
            Application.DoEvents()

            'Error
            If sbArchivosConNombreDemasiadoGrande.ToString() <> String.Empty Then
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_MAX_LONGITUD_NOMBRE_FICHERO) & ": " & sbArchivosConNombreDemasiadoGrande.ToString())
                m_frm.Refresh()
            End If

            'Error
            If sbArchivosConRutaDemasiadoGrande.ToString() <> String.Empty Then
                WinMsgForm.ShowError("Ruta de Windows demasiado larga para: " & sbArchivosConRutaDemasiadoGrande.ToString)
                m_frm.Refresh()
            End If

            'Error
            If sbArchivosTamanhoDemasiadoGrande.ToString() <> String.Empty Then
                ' The message shows the limit actually applied: the scaled value, tripled for
                ' folder id 8.
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_FICHERO_DEMASIADO_GRANDE) & ": " & If(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) = 8, iTamanhoMaximoEnMegas * 3, iTamanhoMaximoEnMegas).ToString & " Kb. ")
                m_frm.Refresh()
            End If

            'Error
            If sbArchivosNoPermitidosPorExtension.ToString() <> String.Empty Then
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_EXTENSION_DE_FICHERO_INCORRECTA) & ": " & sbArchivosNoPermitidosPorExtension.ToString)
                m_frm.Refresh()
            End If

            'Error
            If sbArchivosProtegidos.ToString <> String.Empty Then
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_ARCHIVO_PROTEGIDO) & ": " & sbArchivosProtegidos.ToString)
                m_frm.Refresh()
            End If

            'Error
            If sbArchivosOrigenFirma.ToString <> String.Empty Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageAchivoFirmadoColegiadoFuncionIncorrecta") & ": " & sbArchivosOrigenFirma.ToString)
                m_frm.Refresh()
            End If

            'Error
            If bControlMaximoNumeroArchivosPermitidos Then
                WinMsgForm.ShowError("Número máximo de .pdfs permitidos en carpeta excedido")
                ' These three failures force a False result even if the PDF checks had set
                ' bCorrecto.
                bCorrecto = False
                m_frm.Refresh()
            End If

            'Error
            If bArchivoProtegidoContraEscritura Then
                WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(NombreFileAnhadir) & " figura con atributos de 'solo lectura' ")
                bCorrecto = False
                m_frm.Refresh()
            End If

            'Error
            If bCertificadoConFirmaCorrupta Then
                WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(NombreFileAnhadir) & " " & ResourcesPool.GetString("TextNoCumpleIntegridad"))
                bCorrecto = False
                m_frm.Refresh()
            End If

            ' True only for a PDF within limits, not protected, and clear of the count, read-only
            ' and signature failures.
            Return bCorrecto

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Closes the stream opened for the size check, including when a check threw.
            If Not (fi Is Nothing) Then
                fi.Close()
                fi.Dispose()
            End If
        End Try


    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Avisa si existen archivos en la última entrega que hayan sido eliminados de dicha entrega
    ''' </summary>
    ''' <param name="iIdEntrega"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub MostrarArchivosEliminadosEnEntrega(ByVal iIdEntrega As Integer, ByVal sEntrega As String)
        ' Asks the server which files of the given delivery were removed and, if there are any,
        ' lists them in a read-only-style selection dialog.
        Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            Dim dSet As DataSet = oEstructuraDocumental.DameEstructuraDocumentalArchivosEliminadosEnEntrega(iIdEntrega)

            ' DataSet table lookup ignores case when only one table matches, so "archivos" and
            ' "Archivos" reach the same table.
            If dSet.Tables("archivos").Rows.Count > 0 Then
                Dim sTitulo As String = ResourcesPool.GetString("TextArchivosEliminadosUltimaEntrega")
                Dim fSeleccion As New FormSeleccionElementos(dSet.Tables("Archivos"), True, sTitulo, Nothing)

                fSeleccion.ChangeLanguage(ResourcesPool.Manager)
                ' Internal id, status and title columns are hidden so that only the descriptive
                ' columns are shown.
                fSeleccion.ColumnasOcultas = {"Id_Archivo", "Id_Documentacion", "Id_Estatus_Verificado", "Id_Estructura_Padre", "Id_Estructura", "id_elemento_firmado", "Titulo"}
                fSeleccion.ShowDialog()
                fSeleccion.Dispose()
            End If


        Catch ex As Generic.ServiceComponents.BusinessException
            ' Business exceptions and already-logged exceptions pass through unchanged. Anything
            ' else is logged and wrapped.
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Sub
End Class
