' Builds a tree view of one document's documentary structure inside the form passed to the
' constructor, and answers that form's accept, double-click and selection requests. Load calls
' CargarArbol, which fetches the structure DataSet, fills the icon list, adds the document as the
' root node and then recursively adds directory, file and delivery nodes under it, plus phase
' nodes when tracing is on. Every node keeps a Hashtable of attribute objects in its Tag.
' AsignarAtributoANodo writes these attributes and pushes heritable ones down to child nodes, and
' the other methods read them back through ObtenerValorAtributoEnNodo to pick icons, colours and
' file paths. The DataSet stored in m_dSetEstructura is reused later by Aceptar, so Load must run
' before Aceptar.
#Region " Imports "

Imports Generic
Imports SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumentalCode

#End Region

'''<remarks>
''' Codigo asociado a la clase 'FormEstructuraDocumentalSeleccionArbol'
'''</remarks>
Public Class FormEstructuraDocumentalSeleccionArbolCode

#Region "Declaraciones"

    ''' <summary>
    ''' Form whose tree, image list, checkbox and mode fields every method reads or changes; it is
    ''' set once in the constructor.
    ''' </summary>
    Dim m_oFrm As FormEstructuraDocumentalSeleccionArbol

    ''' <summary>
    ''' While False, SeleccionarNodosSegunAtributo does nothing. Aceptar sets it to False around its
    ''' own uncheck of CheckBoxSeleccionarTodos and restores it straight after.
    ''' </summary>
    Dim m_bLanzarEvento As Boolean = True

    ''' <summary>
    ''' Fixed colours for node kinds. The directory, file and document colours are used when nodes
    ''' are inserted.
    ''' </summary>
    Dim m_colorNodoExpediente As Color = Color.Black
    Dim m_colorNodoCarpeta As Color = Color.Black
    Dim m_colorNodoDocumento As Color = Color.Black
    Dim m_colorNodoDirectorio As Color = Color.Black
    Dim m_colorNodoFichero As Color = Color.Black
    Dim m_colorNodoEntrega As Color = Color.Black
    Dim m_colorNodoNoSubir As Color = Color.Black
    ''' <summary>
    ''' Background colour given to basic directory, file, delivery and phase nodes.
    ''' </summary>
    Dim m_colorFondoNodoBasico As Color = Color.White
    ''' <summary>
    ''' These colours are read from configuration in the constructor. They mark fully sent nodes and
    ''' nodes of imported, replacing, excluded or replaced structure.
    ''' </summary>
    Dim m_colorNodoEnvioCompleto As Color
    Dim m_colorNodoEstructuraImportada As Color
    Dim m_colorNodoEstructuraSustituyendoImportada As Color
    Dim m_colorNodoEstructuraExcluida As Color
    Dim m_colorNodoEstructuraQueReemplazoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega As Color
    Dim m_colorNodoEstructuraReemplazada As Color
    Dim m_colorNodoNormal As Color = Color.Black


    ''' <summary>
    ''' Configuration key of the local download cache folder. The double-click download writes files
    ''' there, and AnhadirAtributosNodoFichero looks there to tell whether a file was already
    ''' downloaded.
    ''' </summary>
    Const KEY_CARPETA_DESCARGADOS As String = "CarpetaDocumentosDescargados"
    ''' <summary>
    ''' Configuration key of the shared base folder from which files are opened directly when
    ''' TORNERA is on.
    ''' </summary>
    Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"
    Const KEY_TEXTO_ERROR_ABRIR_FICHERO_FISICO As String = "TextErrorAbrirFicheroFisico"
    ''' <summary>
    ''' Resource key of the message shown when the server returns no bytes for a file.
    ''' </summary>
    Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"

    ' Dataset con los datos de la estructura documental actual
    Dim m_dSetEstructura As DataSet

    ''' <summary>
    ''' Trace mode flag, set in Load from the ActivarTraza setting. It adds phase nodes, ordering,
    ''' the exclusion filter and the import colouring.
    ''' </summary>
    Dim m_bActivarTraza As Boolean

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Positions in ImageListIconos. Each value must equal the index of the matching resource name
    ''' in oArrayRecursosImagenes, because InicializarImageList adds images in array order and
    ''' PonIconoSegunNodo assigns these numbers directly as ImageIndex.
    ''' </summary>
    Const CARPETA_INDEX As Integer = 0
    Const DOCUMENTO_INDEX As Integer = 1
    Const DOCUMENTO_RETENIDO_INDEX As Integer = 2

    Const DOCUMENTO_VISADO_INDEX As Integer = 3

    Const EXPEDIENTE_INDEX As Integer = 4
    Const FICHERO_INDEX As Integer = 5
    Const FICHERO_VERIFICADO_KO_INDEX As Integer = 6
    Const FICHERO_VERIFICADO_OK_INDEX As Integer = 7
    Const MEMORIA_INDEX = 8
    Const MEMORIA_VERIFICADO_KO_INDEX = 9
    Const MEMORIA_VERIFICADO_OK_INDEX = 10
    Const OTRO_DOCUMENTO_INDEX As Integer = 11
    Const PLANO_INDEX = 12
    Const PLANO_VERIFICADO_KO_INDEX = 13
    Const PLANO_VERIFICADO_OK_INDEX = 14
    Const PRESUPUESTO_INDEX = 15
    Const PRESUPUESTO_VERIFICADO_KO_INDEX = 16
    Const PRESUPUESTO_VERIFICADO_OK_INDEX = 17

    ''' <summary>
    ''' Indices 18 and 19 are kept in the image list, but PonIconoSegunNodo never assigns them.
    ''' </summary>
    Const FICHERO_FIRMADO As Integer = 18
    Const FICHERO_FIRMADO_POR_TODOS As Integer = 19

    Const DOCUMENTO_EDITABLE As Integer = 20
    Const DOCUMENTO_NO_EDITABLE As Integer = 21
    Const CARPETA_TORTAFEN As Integer = 22
    Const DOCUMENTO_PREPARADOPARARETIRAR_INDEX As Integer = 23
    Const DOCUMENTO_RETENIDO_ENVIO_CERRADO As Integer = 24
    Const DOCUMENTO_RETIRADO_INDEX As Integer = 25
    Const DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX As Integer = 26
#End Region

    ''' <summary>
    ''' Bitmap resource names loaded in this exact order: 27 entries, index 0 is imgIconoCarpeta and
    ''' index 26 is imgIconoDocumentoCorregidoEnvioCerradoBmp, matching the constants above. A new
    ''' icon must be appended here and given a constant with the next index.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = New String() {"imgIconoCarpeta", "imgIconoDocumento", _
                                                               "imgIconoDocumentoRetenidoEnvioAbiertoBmp", _
                                                               "imgIconoDocumentoVisadoBmp", "imgIconoExpediente", _
                                                               "imgIconoFichero", "imgIconoFicheroVerificadoKO", _
                                                               "imgIconoFicheroVerificadoOK", "imgIconoMemoria", _
                                                               "imgIconoMemoriaVerificadoKO", "imgIconoMemoriaVerificadoOK", _
                                                               "imgIconoOtroDocumento", "imgIconoPlano", "imgIconoPlanoVerificadoKO", _
                                                               "imgIconoPlanoVerificadoOK", "imgIconoPresupuesto", "imgIconoPresupuestoVerificadoKO", _
                                                               "imgIconoPresupuestoVerificadoOK", "imgIconoFicheroFirmado", _
                                                               "imgIconoFicheroFirmadoPorTodos", "imgIconoDocumentoEditable", _
                                                               "imgIconoDocumentoNoEditable", "imgIconoCarpetaTortafen", _
                                                               "imgIconoDocumentoPreparadoParaRetirarBmp", _
                                                               "imgIconoDocumentoRetenidoEnvioCerradoBmp", _
                                                               "imgIconoDocumentoRetiradoBmp", _
                                                               "imgIconoDocumentoCorregidoEnvioCerradoBmp"}

    '''<remarks>
    ''' Constructor de la clase
    '''</remarks>
    Public Sub New(ByRef frm As FormEstructuraDocumentalSeleccionArbol)

        ' Same pattern in every method: a LogSavedException is rethrown unchanged, and any other
        ' exception is written to the remote log once and replaced by a new LogSavedException, so
        ' callers never log it twice.
        Try

            'Guardamos el formulario que hemos pasado al constructor
            m_oFrm = frm

            ' Colour settings are read only here, so a change to the configuration takes effect
            ' only for a new instance.
            m_colorNodoEnvioCompleto = Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_ENVIO_COMPLETO"))
            m_colorNodoEstructuraImportada = Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA"))
            m_colorNodoEstructuraSustituyendoImportada = Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_SUSTITUYE_IMPORTADA"))
            m_colorNodoEstructuraExcluida = Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_EXCLUIDA"))
            m_colorNodoEstructuraReemplazada = Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings.Get("COLOR_ESTRUCTURA_IMPORTADA_SUSTITUIDA"))

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#Region "Load"

    '''<remarks>
    ''' Realizamos la carga de datos de la pantalla
    '''</remarks>
    Friend Sub Load()

        Try

            ' Tracing is switched on only by the exact value "1", and nothing here resets it to
            ' False, so a second Load on the same instance keeps it on.
            If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = "1" Then
                m_bActivarTraza = True
            End If

            ' Repainting is suspended while the whole tree is rebuilt; BeginUpdate is paired with
            ' the EndUpdate below.
            m_oFrm.treeEstructura.NodeImages = Nothing
            m_oFrm.treeEstructura.BeginUpdate()

            m_oFrm.treeEstructura.SuspendLayout()

            'Cargando el arbol
            CargarArbol()

            m_oFrm.treeEstructura.ResumeLayout()
            m_oFrm.treeEstructura.Refresh()
            ' ExpandAll runs after CargarArbol's ExpandirNodosRecursivamente, so the document node
            ' that method collapsed ends up expanded as well.
            m_oFrm.treeEstructura.ExpandAll()

            m_oFrm.treeEstructura.EndUpdate()

            ' In Normal mode the select-all checkbox and the title label are hidden, and the form
            ' caption is taken from a resource.
            If m_oFrm.m_bModoPantalla = FormEstructuraDocumentalSeleccionArbol.TiposModoPantalla.Normal Then
                m_oFrm.CheckBoxSeleccionarTodos.Visible = False

                m_oFrm.Labeltitulo.Visible = False
                m_oFrm.Text = Resources.ResourcesPool.GetString("TextSeleccionArchivos")
            End If

            ' Scrolls the root document node into view when the tree is not empty.
            If m_oFrm.treeEstructura.Nodes.Count > 0 Then
                m_oFrm.treeEstructura.Nodes(0).EnsureVisible()
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#End Region

    '''<remarks>
    ''' Devuelve si se puede aceptar o no la pantalla
    '''</remarks>
    Friend Function Aceptar() As Boolean

        ' Decides whether the form may close. Only Excluidos mode does any work: it refuses to
        ' restore excluded elements whose title clashes with an active sibling, and restores the
        ' rest on the server.
        Dim tNode As TreeNode

        Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim sCadenaAudit As String

        Try
            ' The audit string stays empty unless the database has audit columns; when it does, it
            ' carries the connected user's update values.
            sCadenaAudit = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent() Then

                'Monta la cadena de audit
                sCadenaAudit = Generic.Databases.Audit. _
                    GetSqlUpdateValuesStringForAuditColumns(New Object() {EstadoDeUsuario.UsuarioConectado})

            End If

            Dim bRestauracionOK As Boolean = True
            ' Any other mode accepts at once without touching the server.
            If m_oFrm.m_bModoPantalla = FormEstructuraDocumentalSeleccionArbol.TiposModoPantalla.Excluidos Then

                Dim sMsgError As String = vbCrLf

                ' The walk uses index iNumNodos - iIndice, so it goes from the last selected node
                ' to the first; with 3 selected nodes it visits indexes 2, 1 and 0.
                Dim iNumNodos As Integer = m_oFrm.treeEstructura.SelectedNodes.Count
                If iNumNodos > 0 Then
                    Dim iIndice As Integer = 1
                    Do While iIndice <= iNumNodos
                        tNode = Me.m_oFrm.treeEstructura.SelectedNodes(iNumNodos - iIndice)

                        'Comprobamos si el elemento excluido tiene titulo repetido con los elementos no excluidos,
                        'en cuyo caso no lo puede restaurar
                        Dim aEstr() As DataRow = m_dSetEstructura.Tables("EstructuraDocumental") _
                                        .Select("fecha_final is null and id_estructura_padre=" & _
                                        ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdEstructuraPadre))

                        For Each EstrCursor As DataRow In aEstr
                            If EstrCursor.Item("titulo") = tNode.Text Then
                                bRestauracionOK = False
                                sMsgError &= " - " & tNode.Text & vbCrLf

                                ' The clashing node is unchecked and turned red, so the user can
                                ' see which elements were rejected.
                                Me.m_oFrm.treeEstructura.ToggleNode(tNode, False) 'Desmarcamos el nodo del checkbox
                                tNode.ForeColor = Color.Red 'Marcamos el nodo en rojo para indicar error por titulo repetido

                                Exit For
                            End If
                        Next


                        iIndice += 1
                    Loop

                End If

                'Si no se puede restaurar uno o mas elementos al no ser posible por contener titulos repetidos con los elementos no excluidos, 
                'se advierte al usuario
                If Not bRestauracionOK Then
                    ' The flag stops the checkbox change from re-selecting nodes through
                    ' SeleccionarNodosSegunAtributo.
                    m_bLanzarEvento = False
                    m_oFrm.CheckBoxSeleccionarTodos.Checked = False
                    m_bLanzarEvento = True
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageRestaurarExcluidosTitulosRepetidos") & sMsgError)
                    ' Returning False keeps the form open, and nothing is restored if even one
                    ' title clashes.
                    Aceptar = False 'No cerramos el formulario actual
                Else

                    ' Each selected node is restored by its structure id, with action Excluir and
                    ' the audit string. With no selected nodes the loop never runs and the result
                    ' stays False.
                    For Each tNode In m_oFrm.treeEstructura.SelectedNodes
                        oEstructura.RestaurarEstructura(Nothing, _
                                            ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdEstructura), _
                                            SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Excluir, _
                                            sCadenaAudit)
                        Aceptar = True
                    Next

                End If

            Else
                ' In every mode other than Excluidos the form closes without further checks.
                Aceptar = True
            End If

            Return Aceptar

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' The local reference to the server component is dropped whatever the outcome.
            oEstructura = Nothing
        End Try

    End Function

#Region "Método treeEstructura_DoubleClick"

    '''<remarks>
    ''' Gestiona el doble click en el arbol       
    '''</remarks>
    Friend Sub treeEstructura_DoubleClick()

        ' Opens the file of the selected node. Without TORNERA the file is first downloaded into
        ' the cache; with TORNERA it is opened from the shared folder. With no selected node the
        ' path is Nothing, the string calls throw, and the method ends in the logged-exception
        ' path.
        Dim fichero As String
        Dim sCarpetaRemota As String

        Dim oDocumentoEstructura As New ComponentesDeServidor.RegistroDocumental.Documento

        Try


            ' Without TORNERA, the file is downloaded as bytes into the local
            ' download cache. With it, the file is opened directly from the configured shared
            ' folder.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                ' Download path: the server path is built from the structure base path, and the
                ' local copy goes under the download cache folder.
                Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' The leading backslash of the element path is trimmed off before it is joined to
                ' the base: base "B" with element "\A\x.pdf" gives "B\A\x.pdf".
                Dim sRutaBase As String = oEstructura.DameRutaBaseEstructuraDocumental & "\"
                ' The relative path was stored by AnhadirAtributosNodoFichero; it is an empty
                ' string for a file node that has no active Archivos row.
                fichero = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNode, TipoAtributos.ArchivoRutaServidor)

                'OJO a la construccion del path remoto : hay que prescindir de la barra inicial del path elemento 
                Dim sRutaServidor As String = sRutaBase & fichero.TrimStart("\"c)

                'Remarcar que la carpeta destino no es la configurada directamente para trabajo local
                'sino la carpeta de ficheros descargados a modo de cache
                Dim sRutaCliente As String = _
                        ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & fichero

                ' Comprobar ruta destino
                System.IO.Directory.CreateDirectory(sRutaCliente.Substring(0, sRutaCliente.LastIndexOf("\")))

                ' Recuperar los bytes del fichero
                Dim bytes() As Byte = oDocumentoEstructura.GetBytesFromPdf(sRutaServidor)

                ' A Nothing byte array means the download failed. The cursor is reset and an error
                ' message is shown instead of opening anything.
                If Not bytes Is Nothing Then

                    ' Bytes a archivo
                    Generic.ServiceComponents.IOUtils.CreateFile(bytes, sRutaCliente)

                    ' Records where the local copy now lives, so the node knows the file has been
                    ' downloaded.
                    AsignarAtributoANodo(m_oFrm.treeEstructura.SelectedNode, "RutaCliente", TipoAtributos.ArchivoRutaCliente, False, GetType(String), sRutaCliente)

                    m_oFrm.Cursor = Cursors.Default

                    ' Arrancar
                    ServiceComponents.IOUtils.StartFile(sRutaCliente)

                Else

                    m_oFrm.Cursor = Cursors.Default
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                    m_oFrm.Refresh()
                End If
            Else

                ' TORNERA path: the element path is joined to the configured base without
                ' trimming, so "\A.pdf" under base "B" gives "B\\A.pdf".
                sCarpetaRemota = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
                fichero = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNode, TipoAtributos.ArchivoRutaServidor)
                Dim sRutaArchivoCompleta As String = sCarpetaRemota & "\" & fichero

                ' The file is opened only if it exists in the shared folder; otherwise a "file
                ' does not exist" message is shown.
                If System.IO.File.Exists(sRutaArchivoCompleta) Then

                    ServiceComponents.IOUtils.StartFile(sRutaArchivoCompleta)
                Else

                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextArchivoInexistente"))
                    m_oFrm.Refresh()

                End If
            End If


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#End Region

    '''<remarks>
    ''' Seleccionamos los nodos a partir del atributo recibido
    '''</remarks>
    Friend Function SeleccionarNodosSegunAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As Object

        ' Searches the subtree depth first for a node whose attribute equals oValor. On a match,
        ' that node is toggled on when select-all is checked; otherwise the selection moves back
        ' to the first root node. Without a match it recurses into each child.
        Try

            ' Returns at once while Aceptar is changing the checkbox itself.
            If m_bLanzarEvento Then

                Dim tNode As TreeNode = Nothing
                Dim indice As Integer = 0

                'Si existe el atributo buscado en el nodo raiz
                If ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) IsNot Nothing AndAlso _
                    ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) IsNot DBNull.Value AndAlso _
                    ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor Then

                    'Seleccionamos o deseleccionamos todos los nodos
                    If Me.m_oFrm.CheckBoxSeleccionarTodos.Checked Then
                        ' Checking the matched node is expected to cover the elements below it,
                        ' depending on how the tree control toggles nodes.
                        m_oFrm.treeEstructura.ToggleNode(tNodeRaiz, True)
                    Else
                        m_oFrm.treeEstructura.SelectedNode = Me.m_oFrm.treeEstructura.Nodes(0)
                    End If
                Else
                    ' tNode is never assigned in this method, so the loop goes on through every
                    ' child.
                    Do While tNode Is Nothing AndAlso indice < tNodeRaiz.Nodes.Count

                        'Comprobamos recursivamente para todos los nodos del arbol si alguno tiene el atributo que buscamos
                        SeleccionarNodosSegunAtributo(tNodeRaiz.Nodes(indice), iTipoAtributo, oValor)

                        indice += 1
                    Loop
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

#Region " Carga del Arbol "

    '''<remarks>
    ''' Recoge la estructura documental del expediente pasado al formulario
    '''</remarks>
    Private Sub CargarArbol()

        ' Fetches the structure of the form's expediente and document, then builds the tree. The
        ' root document node must exist before InsertarEstructuraEnNodo reads Nodes(0).
        Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

        Try

            ' Obtener la estructura documental del expediente
            m_dSetEstructura = oEstructura.DameEstructura(m_oFrm.m_IdExpediente, m_oFrm.m_IdDocumento)

            ' Carga y asignación de imágenes
            InicializarImageList()

            ' Sorting stays off so nodes keep the order the DataViews deliver, including the
            ' orden/fecha_inicial sort used in trace mode.
            m_oFrm.treeEstructura.Sorted = False

            '// ICONOS EN EL TREEVIEW
            m_oFrm.treeEstructura.NodeImages = Nothing
            ' Icons can only be used after InicializarImageList has filled this list.
            m_oFrm.treeEstructura.ImageList = m_oFrm.ImageListIconos

            ' Rellenar la lista
            InicializarEstructura()
            ' Nodes(0) is the document node added by InicializarEstructura. If no document row
            ' matched, there is no node here and the call fails into the logged exception.
            InsertarEstructuraEnNodo(m_dSetEstructura, m_oFrm.treeEstructura.Nodes(0))

            ' Expands the whole subtree, but a document node not yet downloaded is collapsed.
            ExpandirNodosRecursivamente(m_oFrm.treeEstructura.Nodes(0))

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    '''<remarks>
    ''' Inicializa la estructua documental
    '''</remarks>
    Private Sub InicializarEstructura()

        Dim oDatosExpediente As DataSet


        Try

            ' Recuperar los datos del expediente (para el primer nivel)
            Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            ' The expediente data is requested in the current UI language; only its Documentos
            ' table is used here.
            oDatosExpediente = oEstructura.DameDatosExpediente(m_oFrm.m_IdExpediente, Resources.ResourcesPool.ActualLanguage)

            'Sólo hay un documento en el expediente de formalización, que es el principal.
            AniadirDocumento(oDatosExpediente.Tables("Documentos"), m_oFrm.m_IdDocumento)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    '''<remarks>
    ''' Inicializa el objeto imagelist con las imágenes necesarias para 
    ''' representar los nodos en el árbol
    '''</remarks>
    Friend Sub InicializarImageList()

        Dim bmp As System.Drawing.Image
        Dim i As Integer

        Try

            ' The list is cleared first so repeated calls rebuild it. Its image size uses the
            ' constant valued 16, giving 16x16 icons.
            With m_oFrm.ImageListIconos

                'LIMPIA EL IMAGE LIST
                .Images.Clear()

                'TAMAÑO DE LAS IMÁGENES EN EL IMAGELIST
                .ImageSize = New Size(PRESUPUESTO_VERIFICADO_KO_INDEX, PRESUPUESTO_VERIFICADO_KO_INDEX)

                'AÑADE LAS IMÁGENES
                For i = 0 To oArrayRecursosImagenes.Length - 1

                    ' Images are added in array order, so image position i is array entry i.
                    bmp = Resources.ResourcesPool.GetBitmap(oArrayRecursosImagenes(i))
                    .Images.Add(bmp)

                Next

            End With

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    '''<remarks>
    ''' Inserta la estructura en el nodo seleccionado
    '''</remarks>
    Private Sub InsertarEstructuraEnNodo(ByVal dSetEstructura As DataSet, _
    ByVal oNodo As TreeNode)

        Dim oViewNormal As DataView
        Dim oViewAccionesEstructuraDocumental As DataView
        Dim oViewFase As DataView

        Dim strSelect As String
        Dim lIdEstructura As Object

        Dim NodoAInsertar As TreeNode = Nothing
        Dim NodoACargarDhijos As TreeNode

        Dim i As Integer

        Dim oTipoNodo As TipoNodo


        Dim iEnvioCompleto As Integer

        Dim iCopia As Integer
        Dim drEstructura As DataRowView

        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento

        Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

        Dim bItemPadre As Boolean

        Try

            ' Finds the rows whose parent is this node's structure id. The root document node has
            ' no EstructuraIdEstructura attribute, so at the root the filter becomes
            ' "id_estructura_padre is null".
            strSelect = "id_estructura_padre"

            lIdEstructura = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)

            If lIdEstructura Is Nothing Then
                strSelect &= " is null"
                bItemPadre = True
            Else
                strSelect &= " = " & CType(lIdEstructura, Integer)
                bItemPadre = False
            End If


            'Si nos están pidiendo la trazabilidad
            If m_bActivarTraza Then
                ' Phase rows use the same parent filter. oViewFase is only created and read when
                ' tracing is on.
                oViewFase = New DataView(dSetEstructura.Tables("TpFases"))
                oViewFase.RowFilter = strSelect
            End If


            ' FILTRAR LA ESTRUCTURA
            ' * El DataSet contiene la estructura del expediente raiz y sus historicos
            ' * El filtro es necesario para mostrar solo los nodos visibles del nivel en curso


            oViewNormal = New DataView(dSetEstructura.Tables("EstructuraDocumental"))
            ' The DataSet holds the root expediente structure and its history; this filter keeps
            ' only the children of the current level.
            oViewNormal.RowFilter = strSelect

            If m_bActivarTraza Then
                If lIdEstructura IsNot Nothing Then
                    ' With tracing on, non-root levels are ordered by orden and then
                    ' fecha_inicial.
                    oViewNormal.Sort = "orden,fecha_inicial"
                End If
            End If

            ' At the root, a top-level row titled ENTREGA is chosen first. LIKE without wildcards
            ' compares the whole title.
            If bItemPadre Then

                'Si es el elemento "padre" cogemos los datos del item a entrega
                oViewNormal.RowFilter = "id_estructura_padre is null AND titulo LIKE 'ENTREGA'  "
                If oViewNormal.Count = 0 Then

                    ' Without an ENTREGA row, the top-level title that compares greatest is kept:
                    ' for "ENTREGA 1" and "ENTREGA 2" the loop keeps "ENTREGA 2".
                    oViewNormal.RowFilter = "id_estructura_padre is null"
                    If oViewNormal.Count > 0 Then

                        Dim sTituloMenor As String = oViewNormal(0)("titulo")

                        For i = 0 To oViewNormal.Count - 1
                            Dim sTituloSiguiente As String = oViewNormal(i)("titulo")
                            If sTituloSiguiente > sTituloMenor Then
                                sTituloMenor = oViewNormal(i)("titulo")
                            End If
                        Next
                        ' Single quotes are doubled for the filter syntax, so O'B becomes 'O''B'.
                        ' This filter tests the title only, without the parent condition.
                        oViewNormal.RowFilter = "titulo LIKE '" & Replace(sTituloMenor, "'", "''") & "'"


                    End If
                End If


            End If

            'Si nos piden la trazabilidad. Solo la expedicion de Tortafen en Estudio la pide
            If m_bActivarTraza Then

                ' Adds one node for each active phase of this level before the structure rows, so
                ' those rows can later be placed under their phase.
                For i = 0 To oViewFase.Count - 1
                    Dim drFase As DataRowView = oViewFase(i)

                    'Si existen crearemos los nodos de las fases temporales con sus ficheros
                    If drFase("fecha_final") Is DBNull.Value Then

                        ' Only phases with no end date, whose parent structure also has no end
                        ' date, and whose parent id equals this node's id get a node.
                        If drFase("fecha_final") Is DBNull.Value And drFase("fecha_final_Id_Estructura_Padre") Is DBNull.Value AndAlso _
                            drFase("id_estructura_padre") = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura) Then

                            ' The node text is the description followed by the ordinal, such as
                            ' "Fase 2".
                            NodoAInsertar = oNodo.Nodes.Add(drFase("descripcion") & " " & drFase("id_ordinal"))
                            oTipoNodo = TipoNodo.DirectorioFaseTemporal
                            NodoAInsertar.ForeColor = m_colorNodoDirectorio
                            NodoAInsertar.BackColor = m_colorFondoNodoBasico

                            AsignarAtributoANodo(NodoAInsertar, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), oTipoNodo)
                            AsignarAtributoANodo(NodoAInsertar, "ForeColor", TipoAtributos.ForeColor, False, GetType(System.Drawing.Color()), NodoAInsertar.ForeColor)

                            AsignarAtributoANodo(NodoAInsertar, "IdFase", TipoAtributos.EstructuraIdFase, True, GetType(Integer), drFase("id_fase"))

                            AsignarAtributoANodo(NodoAInsertar, "IdEstructuraDocumentalPadre", TipoAtributos.EstructuraIdEstructuraPadre, True, GetType(Integer), drFase("id_estructura_padre"))
                            ' The phase node takes its parent's id as its own
                            ' EstructuraIdEstructura, so rows searched under it resolve to the
                            ' same parent level.
                            AsignarAtributoANodo(NodoAInsertar, "IdEstructuraDocumental", TipoAtributos.EstructuraIdEstructura, True, GetType(Integer), drFase("id_estructura_padre"))

                            ' Añadimos la descarga de la documentacion
                            AsignarAtributoANodo(NodoAInsertar, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), drFase("id_documentacion"))

                            ' IdFase, IdDocumentacion and IdDocumento are heritable, so files
                            ' placed under the phase node inherit them.
                            AsignarAtributoANodo(NodoAInsertar, "IdDocumento", TipoAtributos.IdDocumento, True, GetType(Integer), drFase("id_documento"))
                        End If
                    End If

                Next 'Fase temporal

            End If


            ' Each visible row becomes a node, and that node then recurses to fill its own
            ' children.
            For iCopia = 0 To oViewNormal.Count - 1
                drEstructura = oViewNormal(iCopia)

                ' Without tracing every filtered row is included. With tracing, Excluidos mode
                ' narrows the set, and in the other modes the flag simply stays True.
                Dim bIncluirEnArbol As Boolean = True
                If m_bActivarTraza Then

                    'Vemos las acciones realizadas para cada nodo (estructura_documental)
                    'Viendo si se ha incluido o se ha excluido su fichero (si el nodo es de tipo fichero)
                    oViewAccionesEstructuraDocumental = New DataView(dSetEstructura.Tables("AccionesEstructuraDocumental"))
                    ' The actions view gathers the active actions of this row, so
                    ' ComprobarEsFicheroExcluido can check for an exclusion.
                    oViewAccionesEstructuraDocumental.RowFilter = "fecha_final is null and id_estructura = " & drEstructura("id_estructura")


                    'Si el documento esta excluido 
                    If m_oFrm.m_bModoPantalla = FormEstructuraDocumentalSeleccionArbol.TiposModoPantalla.Excluidos Then
                        ' In Excluidos mode a row starts hidden and is shown only when it is an
                        ' active non-file element or an excluded file.
                        bIncluirEnArbol = False

                        'Si no se trata de un fichero y esta activo, lo añadimos al arbol.
                        If Not drEstructura("id_tipo_estructura") = ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Fichero AndAlso _
                            drEstructura("fecha_final") Is DBNull.Value Then
                            ' Active directories and other containers are kept so excluded files
                            ' still have a path to reach from the root.
                            bIncluirEnArbol = True
                        End If

                        'Si el elemento es un fichero y esta excluido lo añadimos al arbol
                        If drEstructura("id_tipo_estructura") = ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Fichero AndAlso _
                           ComprobarEsFicheroExcluido(oViewAccionesEstructuraDocumental) Then
                            ' A file is shown only when one of its active actions is Excluir.
                            bIncluirEnArbol = True
                        End If


                    Else 'En la pantalla de TMP_Docum solo mostramos los documentos que se van a enviar 
                        'Los ficheros tambien se filtraran en función a su estado actual (resumen, memoria, activos, pendientes de excluir, etc )
                        If Not drEstructura("id_tipo_estructura") = ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Fichero AndAlso _
                           Not drEstructura("fecha_final") Is DBNull.Value Then

                            ' This condition only sets the flag to True again, so it leaves the
                            ' result unchanged.
                            bIncluirEnArbol = True

                        End If
                    End If

                End If

                If bIncluirEnArbol Then

                    NodoACargarDhijos = Nothing

                    ' In trace mode a row that has a phase and belongs to this node's document is
                    ' moved under the matching phase node. A row with no phase, or from another
                    ' document, climbs out of a phase node to its parent. oNodo stays reassigned
                    ' for the remaining rows of this call.
                    If m_bActivarTraza Then
                        'Busca la fase asociada al nodo y los nodos de la estructura documental se asocian a lo que corresponden.
                        If Not drEstructura("id_fase") Is DBNull.Value AndAlso drEstructura("id_documento") = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento) Then

                            'cerca nodo di fase
                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                ' From a phase node the search starts at its parent, since sibling
                                ' phase nodes share that parent.
                                NodoACargarDhijos = BuscarNodoPorAtributo(oNodo.Parent, TipoAtributos.EstructuraIdFase, drEstructura("id_fase").ToString)
                            ElseIf ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                                ' The phase id is passed as text; late-bound equality compares it
                                ' numerically with the integer attribute, so "7" finds 7.
                                NodoACargarDhijos = BuscarNodoPorAtributo(oNodo, TipoAtributos.EstructuraIdFase, drEstructura("id_fase").ToString)
                            End If

                            If Not NodoACargarDhijos Is Nothing Then
                                ' Without a matching phase node the row stays under the current
                                ' node.
                                oNodo = NodoACargarDhijos
                            End If

                        Else

                            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
                                ' A row with no phase placed while under a phase node goes to the
                                ' phase's parent instead.
                                oNodo = oNodo.Parent
                            End If


                        End If
                    End If


                    ' The structure type chooses the node kind and colour. Directories of both
                    ' kinds become Directorio, both file kinds become Fichero, and an Entrega
                    ' becomes a Carpeta.
                    Select Case drEstructura("id_tipo_estructura")

                        ' Basic directories get the directory colour without the basic background.
                        Case ComponentesDeServidor.RegistroDocumental.TiposEstructuras.DirectorioBasico
                            'En la incialización iba por titulo de expediente
                            'hay que distinguirlos de los que vamos a cargar de los directorios
                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))
                            oTipoNodo = TipoNodo.Directorio
                            NodoAInsertar.ForeColor = m_colorNodoDirectorio

                        Case ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Directorio
                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))
                            oTipoNodo = TipoNodo.Directorio
                            NodoAInsertar.ForeColor = m_colorNodoDirectorio
                            NodoAInsertar.BackColor = m_colorFondoNodoBasico

                        Case ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Fichero

                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))
                            oTipoNodo = TipoNodo.Fichero
                            NodoAInsertar.ForeColor = m_colorNodoFichero

                        Case ComponentesDeServidor.RegistroDocumental.TiposEstructuras.FicheroBasico

                            '//NODO SE INSERTA Y SE ESTABLECEN LAS PROPIEDADES
                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))
                            oTipoNodo = TipoNodo.Fichero
                            NodoAInsertar.ForeColor = m_colorNodoFichero
                            NodoAInsertar.BackColor = m_colorFondoNodoBasico

                        ' Delivery rows are drawn with the file colour and use the folder icon,
                        ' because their node kind is Carpeta.
                        Case ComponentesDeServidor.RegistroDocumental.TiposEstructuras.Entrega

                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))
                            oTipoNodo = TipoNodo.Carpeta
                            NodoAInsertar.ForeColor = m_colorNodoFichero
                            NodoAInsertar.BackColor = m_colorFondoNodoBasico

                        Case Else


                            '//NODO SE INSERTA Y SE ESTABLECEN LAS PROPIEDADES
                            NodoAInsertar = oNodo.Nodes.Add(drEstructura("titulo"))

                    End Select

                    ' The node kind is written first. The first attribute assigned to a node also
                    ' copies its parent's heritable attributes, which is why Nodes.Add comes
                    ' before it.
                    AsignarAtributoANodo(NodoAInsertar, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), oTipoNodo)


                    ' The phase id is attached only in trace mode, and only when the current
                    ' parent is a phase node or a file node.
                    If m_bActivarTraza And (ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Or ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Then
                        AsignarAtributoANodo(NodoAInsertar, "IdFase", TipoAtributos.EstructuraIdFase, True, GetType(Integer), drEstructura("id_fase"))
                    End If

                    AsignarAtributoANodo(NodoAInsertar, "EstructuraTitulo", TipoAtributos.EstructuraTitulo, False, GetType(String), drEstructura("titulo"))

                    ' envio_completo is converted to Integer, so a DBNull in that column fails
                    ' here and ends in the logged exception.
                    iEnvioCompleto = drEstructura("envio_completo")

                    ' EnvioCompleto is heritable, so a value of 1 here passes down to every
                    ' descendant created later.
                    AsignarAtributoANodo(NodoAInsertar, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), iEnvioCompleto)

                    ' A value of 1 overrides the kind colour with the configured fully-sent
                    ' colour.
                    If iEnvioCompleto = 1 Then
                        NodoAInsertar.ForeColor = m_colorNodoEnvioCompleto
                    End If

                    ' The row's own id becomes this node's EstructuraIdEstructura, and the
                    ' recursive call below filters its children by that id.
                    AsignarAtributoANodo(NodoAInsertar, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), drEstructura("id_estructura"))
                    AsignarAtributoANodo(NodoAInsertar, "IdTipoEstructura", TipoAtributos.EstructuraIdTipoEstructura, False, GetType(ComponentesDeServidor.RegistroDocumental.TiposEstructuras), drEstructura("id_tipo_estructura"))

                    ' The documentation id is heritable and is only set when present, so the node
                    ' otherwise keeps the id inherited from its parent; PonIconoSegunNodo later
                    ' reads it to pick the directory category icon.
                    If Not drEstructura("id_documentacion") Is DBNull.Value Then
                        AsignarAtributoANodo(NodoAInsertar, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), drEstructura("id_documentacion"))
                    End If

                    ' The parent id is what Aceptar uses to look up siblings with the same title.
                    AsignarAtributoANodo(NodoAInsertar, "IdEstructuraDocumentalPadre", TipoAtributos.EstructuraIdEstructuraPadre, True, GetType(Integer), drEstructura("id_estructura_padre"))


                    ' File nodes also get their archive attributes and, with tracing, the imported
                    ' colours.
                    If oTipoNodo = TipoNodo.Fichero Then
                        'Aniadimos los atributos al fichero
                        AnhadirAtributosNodoFichero(NodoAInsertar, _
                                                    dSetEstructura, _
                                                    drEstructura)
                        ' In Excluidos mode the excluded colour replaces whatever colour was set
                        ' before.
                        If m_oFrm.m_bModoPantalla = FormEstructuraDocumentalSeleccionArbol.TiposModoPantalla.Excluidos Then
                            NodoAInsertar.ForeColor = m_colorNodoEstructuraExcluida
                        End If

                    End If

                    ' The final colour is saved as an attribute so RepintaSeleccionados can
                    ' restore it after highlighting.
                    AsignarAtributoANodo(NodoAInsertar, "ForeColor", TipoAtributos.ForeColor, False, GetType(System.Drawing.Color()), NodoAInsertar.ForeColor)

                    '// RECURSIVIDAD
                    InsertarEstructuraEnNodo(dSetEstructura, NodoAInsertar)

                    ' At the root, the chosen delivery node is removed again and its children are
                    ' added directly under the document node, so the delivery level itself does
                    ' not show.
                    If bItemPadre Then
                        oNodo.Nodes.Remove(NodoAInsertar)

                        For i = 0 To NodoAInsertar.Nodes.Count - 1
                            oNodo.Nodes.Add(CType(NodoAInsertar.Nodes(i), TreeNode))

                        Next
                    End If

                End If

                ' The icon is set for the last node created, once all its attributes, including
                ' those of its children, are in place.
                If Not NodoAInsertar Is Nothing Then
                    PonIconoSegunNodo(NodoAInsertar)
                End If

            Next


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' The local reference to the server component is dropped whatever the outcome.
            oEstructura = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the root node text from the document id and title: 42 and "Proyecto" give
    ''' "42-Proyecto".
    ''' </summary>
    Private Function FormatearTituloDocumentoEnArbol(ByVal iIdDocumento As Integer, ByVal sTituloDocumento As String) As String
        Try


            Return iIdDocumento.ToString & "-" & sTituloDocumento

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try

    End Function

    '''<remarks>
    ''' Añade el documento asociado al expediente al formulario
    '''</remarks>
    Private Sub AniadirDocumento(ByVal dTableDocumentos As DataTable, ByVal iIdDocumento As Integer)

        Dim nodoNuevo As TreeNode
        Dim dr As DataRow


        Try

            ' Every row whose id_documento equals the requested id adds a root node, so a
            ' duplicated row would add a second root.
            For Each dr In dTableDocumentos.Rows

                If iIdDocumento = dr.Item("id_documento") Then
                    ' Adding the node to the tree before any attribute gives it a place in the
                    ' hierarchy; as a root it has no parent to inherit from.
                    nodoNuevo = Me.m_oFrm.treeEstructura.Nodes.Add(FormatearTituloDocumentoEnArbol(CInt(dr("id_documento")), CType(dr("titulo"), String)))
                    nodoNuevo.ForeColor = m_colorNodoDocumento

                    AsignarAtributoANodo(nodoNuevo, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)

                    ' These document attributes are heritable, so every node inserted below picks
                    ' them up when it gets its first attribute.
                    AsignarAtributoANodo(nodoNuevo, "IdDocumento", TipoAtributos.IdDocumento, True, GetType(Integer), iIdDocumento)
                    AsignarAtributoANodo(nodoNuevo, "Formato", TipoAtributos.Formato, True, GetType(Integer), dr("id_tratamiento_formato"))
                    AsignarAtributoANodo(nodoNuevo, "IdTipoDocumentoTitulo", TipoAtributos.IdTipoTituloDocumento, True, GetType(Integer), dr("id_tipo_documento_Titulo"))
                    AsignarAtributoANodo(nodoNuevo, "IdDelegacionTramite", TipoAtributos.IdDelegacionTramite, True, GetType(Integer), dr("id_delegacion_tramite"))
                    AsignarAtributoANodo(nodoNuevo, "FechaEntrada", TipoAtributos.FechaEntrada, True, GetType(Integer), dr("fecha_entrada"))
                    AsignarAtributoANodo(nodoNuevo, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), dr("enviocompleto"))
                    AsignarAtributoANodo(nodoNuevo, "Id_Expediente", TipoAtributos.IdObjetoUnicoWorkflow, True, GetType(Boolean), dr("Id_Objeto_Unico_Workflow"))
                    ' Descargado is False and not heritable, which makes
                    ' ExpandirNodosRecursivamente collapse this node.
                    AsignarAtributoANodo(nodoNuevo, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)

                    PonIconoSegunNodo(nodoNuevo)
                End If

            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#End Region

    '''<remarks>
    ''' Se pone un icono según el nodo pasado
    '''</remarks>
    Private Sub PonIconoSegunNodo(ByRef tNode As TreeNode)

        Dim iIcono As Integer
        Dim iVerificado As Integer

        Try

            ' Picks one image index from the node kind and its attributes and uses it for both the
            ' normal and the selected image.
            Select Case CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo), TipoNodo)

                Case TipoNodo.Expediente

                    iIcono = EXPEDIENTE_INDEX

                Case TipoNodo.Carpeta

                    iIcono = CARPETA_INDEX


                Case TipoNodo.Directorio

                    'Obtiene el estado de verificado
                    If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) Is Nothing Then

                        'Es Verificable
                        If CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado)) Then

                            ' The verification state has three values: 1 for verified, 0 for not
                            ' verified, and -1 when the node has no Verificado attribute.
                            iVerificado = 1

                        Else

                            iVerificado = 0

                        End If

                    Else

                        iVerificado = -1

                    End If

                    'Obtiene el icono según el estado de verificado
                    Select Case CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion))


                        ' The documentation type picks the icon family, and the verification state
                        ' picks the plain, KO or OK variant within it.
                        Case TiposDocumentosDirectorio.Memoria

                            Select Case iVerificado

                                Case -1

                                    iIcono = MEMORIA_INDEX

                                Case 0

                                    iIcono = MEMORIA_VERIFICADO_KO_INDEX

                                Case 1

                                    iIcono = MEMORIA_VERIFICADO_OK_INDEX

                            End Select

                        Case TiposDocumentosDirectorio.Plano

                            Select Case iVerificado

                                Case -1

                                    iIcono = PLANO_INDEX

                                Case 0

                                    iIcono = PLANO_VERIFICADO_KO_INDEX

                                Case 1

                                    iIcono = PLANO_VERIFICADO_OK_INDEX

                            End Select

                        Case TiposDocumentosDirectorio.Presupuesto

                            Select Case iVerificado

                                Case -1

                                    iIcono = PRESUPUESTO_INDEX

                                Case 0

                                    iIcono = PRESUPUESTO_VERIFICADO_KO_INDEX

                                Case 1

                                    iIcono = PRESUPUESTO_VERIFICADO_OK_INDEX

                            End Select

                        ' Directories with documentation type Ninguna get the CARPETA_TORTAFEN
                        ' icon; any other unlisted type gets the other-document icon.
                        Case TiposDocumentosDirectorio.Ninguna

                            iIcono = CARPETA_TORTAFEN

                        Case Else

                            iIcono = OTRO_DOCUMENTO_INDEX

                    End Select

                Case TipoNodo.Documento

                    ' A visado document uses the visado icon unless it is retirado or ready to be
                    ' withdrawn; retirado is checked first.
                    If (Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado) Is Nothing AndAlso CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado))) Then

                        iIcono = DOCUMENTO_VISADO_INDEX

                        ' Both branches of the TORNERA test give the same retirado icon.
                        If CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Retirado)) Then
                            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                iIcono = DOCUMENTO_RETIRADO_INDEX
                            Else
                                iIcono = DOCUMENTO_RETIRADO_INDEX
                            End If

                        ElseIf CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PreparadoParaRetirar)) Then
                            iIcono = DOCUMENTO_PREPARADOPARARETIRAR_INDEX

                        End If

                    Else
                        'Si se ha enviado completo, puede tener pendiente modif tecnica (retenido envio cerrado) o corregido pendiente de aprobar por el tecnico (corregido envio cerrado)
                        Dim bEnvioCompleto As Object = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EnvioCompleto)
                        ' A completely sent document is not editable. Pending technical
                        ' changes are checked first, then the TORNERA approval cases.
                        If bEnvioCompleto IsNot Nothing AndAlso CBool(bEnvioCompleto) Then
                            'Es retenido env cerrado xq esta pendiente modif tecnica
                            If CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica)) Then
                                ' On a fully sent document, a pending technical change shows as
                                ' retained with the delivery closed, and this takes precedence
                                ' over the TORNERA cases.
                                iIcono = DOCUMENTO_RETENIDO_ENVIO_CERRADO

                                'Es corregido env cerrado porque esta pendiente aprob tecnico
                            ElseIf SolteVan.ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) Then
                                ' With TORNERA, pending technical approval shows as corrected with
                                ' the delivery closed.
                                iIcono = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                            ElseIf SolteVan.ComponentesDeServidor.Constantes.TORNERA And Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) _
                                And Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) _
                                And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0 Then
                                ' With TORNERA, when nothing is pending but the workflow object id
                                ' is positive, the node also shows as corrected with the delivery
                                ' closed.
                                iIcono = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                            Else
                                ' A fully sent document that matches none of the above cases shows
                                ' as not editable.
                                iIcono = DOCUMENTO_NO_EDITABLE
                            End If

                        Else


                            ' A document not fully sent shows as retained when it has a pending
                            ' technical change, and as editable otherwise.
                            If CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica)) Then
                                iIcono = DOCUMENTO_RETENIDO_INDEX
                            Else
                                iIcono = DOCUMENTO_EDITABLE
                            End If

                        End If

                    End If

                ' A file shows OK when it is verified or was imported from an earlier version, KO
                ' when it is pending, and plain otherwise.
                Case TipoNodo.Fichero

                    'Si Firmado o es importado de una anterior
                    If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) Is Nothing = False Or ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then

                        'Firmado por todos o es importado de anterior: se marca como verificado
                        'Si es no firmado se marca como no verificado; en otro caso queda con el icono de fichero
                        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado.Verificado Or ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then

                            iIcono = FICHERO_VERIFICADO_OK_INDEX

                        ElseIf ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado.Pendiente Then

                            iIcono = FICHERO_VERIFICADO_KO_INDEX

                        Else

                            iIcono = FICHERO_INDEX

                        End If

                    Else

                        iIcono = FICHERO_INDEX

                    End If


            End Select


            ' Node kinds not listed, such as phase nodes, keep iIcono at 0, which is the folder
            ' image.
            tNode.ImageIndex = iIcono
            tNode.SelectedImageIndex = iIcono

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    '''<remarks>
    ''' Añade los atributos necesarios al fichero pasado por parámetro. Esta función solo se puede utilizar sobre 
    ''' elementos de tipo fichero
    '''</remarks>
    Private Sub AnhadirAtributosNodoFichero(ByVal oNodotmp As TreeNode, _
        ByVal dSetEstructura As DataSet, _
        ByVal drowActual As DataRowView)


        Dim oViewNormal As DataView
        Dim strSelect As String

        Dim i As Integer
        Dim oTipoNodo As TipoNodo
        Dim oVerificado As ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado
        Dim drAccionEstructuraDocumental As DataRowView

        Try

            ' Reads the active archive rows of this structure element; with tracing on they are
            ' ordered by orden.
            oViewNormal = New DataView(dSetEstructura.Tables("Archivos"))
            oViewNormal.RowFilter = "id_estructura = " & drowActual("id_estructura") & " AND fecha_final IS NULL"


            'Si nos estan pidiendo trazabilidad
            If m_bActivarTraza Then
                oViewNormal.Sort = "orden"
            End If


            'EN ESTE PUNTO SOLO EXISTE UN FICHERO ACTIVO POR UNIDAD DEL MENOR NIVEL DE UN DOCUMENTO
            If oViewNormal.Count > 0 Then

                ' Only the first row is used, since each element is expected to have one active
                ' file at this point.
                drAccionEstructuraDocumental = oViewNormal(0)

                AsignarAtributoANodo(oNodotmp, "TipoArchivo", TipoAtributos.ArchivoTipo, False, GetType(Integer), drAccionEstructuraDocumental("id_tipo_archivo"))

                AsignarAtributoANodo(oNodotmp, "IdArchivo", TipoAtributos.ArchivoIdArchivo, False, GetType(Integer), drAccionEstructuraDocumental("id_archivo"))

                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusInformatico", TipoAtributos.ArchivoEstatusInformatico, False, GetType(ComponentesDeServidor.RegistroDocumental.TiposEstadosInformaticos), drAccionEstructuraDocumental("id_estado_informatico"))

                ' A null verification status is stored as 0.
                If drAccionEstructuraDocumental("id_estatus_verificado") Is DBNull.Value Then
                    oVerificado = 0
                Else
                    oVerificado = CType(drAccionEstructuraDocumental("id_estatus_verificado"), ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado)
                End If
                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusVerificado", TipoAtributos.ArchivoEstatusVerificado, False, GetType(ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado), oVerificado)

            End If

            ' With no archive row, or with a null ruta, the server path becomes an empty string,
            ' and no client path is set.
            If drAccionEstructuraDocumental Is Nothing OrElse drAccionEstructuraDocumental("ruta") Is DBNull.Value Then
                AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), "")
            Else
                AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), drAccionEstructuraDocumental("ruta"))

                'Comprobamos si existe el fichero para poder obtener su ruta en el atributo ArchivoRutaCliente
                '(para saber si se ha descargado el fichero o no)
                Dim sDocumento As String = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & _
                        drAccionEstructuraDocumental("ruta")

                ' The client path is recorded only if the file already exists in the download
                ' cache; otherwise the attribute stays unset until a double click downloads it.
                If System.IO.File.Exists(sDocumento) Then
                    AsignarAtributoANodo(oNodotmp, "ArchivoRutaCliente", TipoAtributos.ArchivoRutaCliente, False, GetType(String), sDocumento)
                End If

            End If

            'Si nos estan pidiendo la trazabilidad
            If m_bActivarTraza Then

                'Guarda como importado:importada, como dato editable cuando proviene de una version anterior
                AsignarAtributoANodo(oNodotmp, "ImportadaVersionProcedencia", TipoAtributos.ImportadaVersionProcedencia, False, GetType(Byte), IIf(drowActual("Importada_Version_Procedencia") Is DBNull.Value, 0, drowActual("Importada_Version_Procedencia")))

                'Guardamos el id de estructura de la version original de la estructura. Solo se rellena cuando el elemento se importa de la version anterior.
                AsignarAtributoANodo(oNodotmp, "EstructuraIdEstructuraOriginal", TipoAtributos.EstructuraIdEstructuraOriginal, False, GetType(Integer), IIf(drowActual("Id_Estructura_Original") Is DBNull.Value, 0, drowActual("Id_Estructura_Original")))

                'Guardamos el orden de colocacion de cada item del arbol
                AsignarAtributoANodo(oNodotmp, "Orden", TipoAtributos.Orden, False, GetType(Integer), IIf(drowActual("Orden") Is DBNull.Value, -1, drowActual("Orden")))

                ' In trace mode, a file with an original structure id comes from an earlier
                ' version. An import flag of 1 gives the imported colour, and any other value
                ' gives the colour of an element replacing an import. Missing values default to 0,
                ' 0 and -1 for order.
                If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EstructuraIdEstructuraOriginal) <> 0 Then

                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                        'si se ha restaurado el elemento original pondra estilo importada, si no estara la original en estilo reemplazada y la que la sustituye en estilo sustituyendo importada
                        oNodotmp.ForeColor = m_colorNodoEstructuraImportada
                    Else
                        oNodotmp.ForeColor = m_colorNodoEstructuraSustituyendoImportada
                    End If

                End If

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub


    '''<remarks>
    ''' Se encarga de determinar si un fichero está excluido o no dada la tabla con 
    ''' el histórico de las acciones realizadas en ella. Se busca la última acción
    ''' activa realizada sobre dicho fichero
    '''</remarks>
    Private Function ComprobarEsFicheroExcluido(ByVal dViewAccionesEstructuraDocumental As DataView) As Boolean

        Dim indice As Integer


        Try

            ' Returns True if any active action in the view is Excluir, and False when the view is
            ' empty or holds none.
            For indice = 0 To dViewAccionesEstructuraDocumental.Count - 1

                'Obtenemos la última acción activa hecha sobre el fichero 
                'y en el caso de que la acción sea la Exclusión, el fichero se considera
                'Excluido
                If dViewAccionesEstructuraDocumental(indice)("Fecha_Final") Is DBNull.Value Then
                    ' The view is already filtered to fecha_final null, so this check passes for
                    ' every row it holds.
                    If dViewAccionesEstructuraDocumental(indice).Row("id_tipo_accion") = SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Excluir Then
                        ComprobarEsFicheroExcluido = True
                    End If
                End If

            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try

    End Function

    '''<remarks>
    ''' Comprueba la multiseleccion
    '''</remarks>
    Friend Function ComprobarMultiSeleccion() As Byte

        Dim oColorNodo As Object
        Dim indice As Integer

        Dim iNodoPadre As Integer
        Dim iFase As Integer
        Dim oTipoNodo As TipoNodo

        Try

            ' Keeps the selection valid. Several selected nodes are only allowed in multiselect
            ' mode and when they are all files; a single selection must be a file. The result is 1
            ' when some node beyond a single selection broke the rule, and 0 otherwise.
            If Not m_oFrm.treeEstructura.SelectedNodes Is Nothing AndAlso m_oFrm.treeEstructura.SelectedNodes.Count > 0 Then

                'Cogemos las caracteristicas del primer nodo elegido, ya sea por multiseleccion o de uno
                oColorNodo = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(0), TipoAtributos.ForeColor)
                iNodoPadre = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(0), TipoAtributos.EstructuraIdEstructuraPadre)
                iFase = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(0), TipoAtributos.EstructuraIdFase)
                oTipoNodo = ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(0), TipoAtributos.TipoNodo)

                'Si hay mas de un nodo seleccionado, los comparamos uno por uno
                'Si alguno de ellos no es de tipo fichero, 
                ' o no estamos en multiseleccion, se accede a este al seleccionar con el boton izquierdo
                If m_oFrm.treeEstructura.SelectedNodes.Count > 1 Then

                    ' Nodes are checked in selection order, and the first node is never removed
                    ' here.
                    indice = 0
                    Do While indice < m_oFrm.treeEstructura.SelectedNodes.Count

                        ' Outside multiselect mode every node triggers the rule. With three nodes
                        ' selected, the second and then the third are removed, leaving only the
                        ' first, and 1 is returned.
                        If Not m_oFrm.m_bMultiselect OrElse Not ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(indice), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then

                            ComprobarMultiSeleccion = 1

                            'Eliminamos el ultimo nodo introducido si no coincide con el elegido
                            If indice > 0 Then

                                ' Removing the offending node shifts the later ones down one
                                ' place, so the previous node becomes the last chosen.
                                m_oFrm.treeEstructura.RemoveNodeInSelectedNodes(m_oFrm.treeEstructura.SelectedNodes(indice))

                                'Ponemos el elemento anterior como último elegido
                                m_oFrm.treeEstructura.SelectedNodeInSelectedNodes = m_oFrm.treeEstructura.SelectedNodes(indice - 1)
                                ' Stepping the index back one means that after the increment below
                                ' it checks the node that moved into the removed node's place.
                                indice -= 1
                            End If

                        End If

                        indice += 1
                    Loop

                Else

                    ' A single selected node that is not a file is removed from the selection, and
                    ' 0 is still returned.
                    If Not ObtenerValorAtributoEnNodo(m_oFrm.treeEstructura.SelectedNodes(0), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                        m_oFrm.treeEstructura.RemoveNodeInSelectedNodes(m_oFrm.treeEstructura.SelectedNodes(0))
                    End If
                End If

            End If

            Return ComprobarMultiSeleccion

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try

    End Function


    '''<remarks>
    ''' Muestra los nodos expandidos
    '''</remarks>
    Friend Sub ExpandirNodosRecursivamente(ByVal tNodeActual As TreeNode)

        Dim i As Integer

        ' A document node whose Descargado attribute is False stays collapsed, and its children
        ' are not visited; every other node is expanded together with its whole subtree.
        Try
            'Si el nodo esta sin descargar no se expande
            If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.DocumentoDescargado) = False Then
                tNodeActual.Collapse()
            Else
                'Expandimos el nodo actual
                tNodeActual.Expand()
                For i = 0 To tNodeActual.Nodes.Count - 1
                    'Se llama recursivamente para expandir cada uno de los nodos del nodo actual
                    ExpandirNodosRecursivamente(tNodeActual.Nodes(i))
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub


    '''<remarks>
    ''' Se vuelven a pintar los nodos seleccionados y no seleccionados
    '''</remarks>
    Friend Sub RepintaSeleccionados()

        Dim tNode As TreeNode

        ' Nodes that were deselected get back the ForeColor attribute saved when they were
        ' inserted, while selected nodes are painted in the highlight text colour.
        Try
            'Si hay nodos preseleccionados 
            If Not m_oFrm.treeEstructura.DeSelectedNodes Is Nothing AndAlso _
                      m_oFrm.treeEstructura.DeSelectedNodes.Count > 0 Then

                'Se vuelven a poner a su color original
                For Each tNode In m_oFrm.treeEstructura.DeSelectedNodes
                    ' A node that is also still selected is skipped, so it keeps its highlight.
                    If Not m_oFrm.treeEstructura.SelectedNodes.Contains(tNode) Then
                        ' A node with no saved ForeColor, such as the document root, gets the
                        ' default Color value.
                        tNode.ForeColor = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ForeColor)
                    End If
                Next

            End If

            If Not m_oFrm.treeEstructura.SelectedNodes Is Nothing AndAlso _
               m_oFrm.treeEstructura.SelectedNodes.Count > 0 Then

                'En la multiseleccion coloreamos cada nodo 
                For Each tNode In m_oFrm.treeEstructura.SelectedNodes
                    ' The highlight overwrites only the visible colour; the saved attribute is
                    ' left as it was, so the node can be restored later.
                    tNode.ForeColor = SystemColors.HighlightText
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#Region "Metodos de Gestion de Atributos"

    ''' <summary>
    ''' Returns Nothing for a Nothing node, a node without a Tag, or a missing attribute; otherwise
    ''' it returns the stored Valor. The Tag must be a Hashtable of attribute objects keyed by
    ''' TipoAtributos.
    ''' </summary>
    Friend Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object

        Dim oHashAtributos As Hashtable
        Dim oAtributoEstructuraDocumental As AtributoEstructuraDocumental

        Try

            If oNodo Is Nothing Then
                Return Nothing
            End If

            'Obtenemos la tabla de atributos del nodo
            If oNodo.Tag Is Nothing Then
                Return Nothing
            End If

            ' The cast fails for a Tag of any other type, and ends in the logged exception.
            oHashAtributos = CType(oNodo.Tag, Hashtable)

            If oHashAtributos.ContainsKey(iTipoAtributo) Then

                'Obtenemos el valor del atributo pasado por parámetro
                oAtributoEstructuraDocumental = CType(oHashAtributos.Item(iTipoAtributo), AtributoEstructuraDocumental)
                Return oAtributoEstructuraDocumental.Valor

            Else
                Return Nothing
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Packs the name, kind, value type, heritable flag and value into an attribute object and
    ''' hands it to the overload below.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, _
     ByVal iTipoAtributo As TipoAtributos, ByVal bHeredable As Boolean, _
     ByVal oTipoValor As System.Type, ByVal oValor As Object)


        Dim oAtributoEstructuraDocumental As New AtributoEstructuraDocumental

        Try
            With oAtributoEstructuraDocumental
                .Nombre = sNombreAtributo
                .TipoDeAtributo = iTipoAtributo
                .TipoValor = oTipoValor
                .Heredable = bHeredable
                .Valor = oValor
            End With
            AsignarAtributoANodo(oAtributoEstructuraDocumental, oNodo)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Adds or updates one attribute on a node. On a node's first attribute it creates the
    ''' Hashtable and copies every heritable attribute of the parent; a heritable attribute is then
    ''' pushed recursively into all existing children.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oAtributo As AtributoEstructuraDocumental, ByVal oNodo As TreeNode)


        Dim oNodoHijo As TreeNode
        Dim iCopia As Integer
        Dim oNodoPadre As TreeNode

        Dim oAtributosNodoPadre As Hashtable

        Dim atributos As Hashtable

        Dim enum1 As IDictionaryEnumerator

        Dim oAtributoEnHash As AtributoEstructuraDocumental

        Try

            'Obtiene la tabla de atributos
            'Si no existe, significa que no hay ningun atributo
            atributos = CType(oNodo.Tag, Hashtable)

            ' The new table must be stored in Tag before the parent's attributes are copied,
            ' because each copy calls this method again and must find the table already there
            ' rather than create another.
            If atributos Is Nothing Then

                atributos = New Hashtable

                'Asigna la nueva tabla de atributos al nodo
                oNodo.Tag = atributos

                'En el caso de que el nuevo atributo sea heredado, 
                'copiamos todos los atributos heredados del nodo padre
                oNodoPadre = oNodo.Parent
                ' Root nodes have no parent, so they start with only the attribute being set. A
                ' parent must already have a Tag, since its table is enumerated.
                If Not oNodoPadre Is Nothing Then

                    oAtributosNodoPadre = CType(oNodoPadre.Tag, Hashtable)
                    enum1 = oAtributosNodoPadre.GetEnumerator()
                    enum1.Reset()
                    While enum1.MoveNext()

                        oAtributoEnHash = CType(oAtributosNodoPadre(enum1.Key), AtributoEstructuraDocumental)
                        ' Only attributes marked as heritable are copied from the parent.
                        If oAtributoEnHash.Heredable Then

                            'Copia el atributo al nuevo nodo
                            AsignarAtributoANodo(oAtributoEnHash, oNodo)

                        End If
                    End While

                End If

            End If


            'Si el atributo existe, se cambia
            If atributos.ContainsKey(oAtributo.TipoDeAtributo) Then
                ' An existing attribute object is updated in place, so the same key keeps the same
                ' object.
                oAtributoEnHash = CType(atributos(oAtributo.TipoDeAtributo), AtributoEstructuraDocumental)
                With oAtributoEnHash
                    .Nombre = oAtributo.Nombre
                    .TipoDeAtributo = oAtributo.TipoDeAtributo
                    .TipoValor = oAtributo.TipoValor
                    .Heredable = oAtributo.Heredable
                    .Valor = oAtributo.Valor
                End With

            Else

                'Si el atributo no existe en el nodo, lo creamos.
                atributos.Add(oAtributo.TipoDeAtributo, New AtributoEstructuraDocumental(oAtributo))

            End If


            'Si el nuevo atributo es heredable, lo asignamos a los nodos hijos
            If oAtributo.Heredable Then

                ' Pushing a heritable value overwrites the child's own value of that kind, all the
                ' way down the subtree.
                For iCopia = 0 To oNodo.Nodes.Count - 1
                    oNodoHijo = oNodo.Nodes(iCopia)

                    'Se llama recursivamente para los nodos hijos
                    AsignarAtributoANodo(oAtributo, oNodoHijo)

                Next

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search that returns the first node, the root included, whose
    ''' attribute is neither Nothing nor DBNull and equals oValor, or Nothing when no node matches.
    ''' The comparison is late-bound.
    ''' </summary>
    Friend Function BuscarNodoPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As TreeNode

        Dim indice As Integer
        Dim tNodeHijo As TreeNode

        Try

            tNodeHijo = Nothing
            indice = 0

            'Si existe el atributo a buscar en el nodo raiz
            If Not ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is Nothing AndAlso _
                Not ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is DBNull.Value AndAlso _
                ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor Then
                tNodeHijo = tNodeRaiz

            Else

                ' Children are searched in order, and the search stops at the first match.
                Do While tNodeHijo Is Nothing AndAlso indice < tNodeRaiz.Nodes.Count

                    tNodeHijo = BuscarNodoPorAtributo(tNodeRaiz.Nodes(indice), iTipoAtributo, oValor)
                    indice += 1

                Loop


            End If


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

        Return tNodeHijo

    End Function

    ''' <summary>
    ''' Same search as BuscarNodoPorAtributo, but both attributes must match their values. Here
    ''' there is no Nothing or DBNull check before the late-bound comparison.
    ''' </summary>
    Friend Function BuscarNodoPorAtributos(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo1 As TipoAtributos, ByVal iTipoAtributo2 As TipoAtributos, ByVal oValor1 As Object, ByVal oValor2 As Object) As TreeNode

        Dim indice As Integer
        Dim tNodeHijo As TreeNode

        Try

            tNodeHijo = Nothing
            indice = 0

            'Si existe el atributo a buscar en el nodo raiz
            If ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo1) = oValor1 AndAlso _
               ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo2) = oValor2 Then
                tNodeHijo = tNodeRaiz

            Else

                ' Children are searched in order until the first node where both attributes match.
                Do While tNodeHijo Is Nothing AndAlso indice < tNodeRaiz.Nodes.Count

                    tNodeHijo = BuscarNodoPorAtributos(tNodeRaiz.Nodes(indice), iTipoAtributo1, iTipoAtributo2, _
                                                       oValor1, oValor2)
                    indice += 1

                Loop

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

        Return tNodeHijo

    End Function

#End Region


End Class
