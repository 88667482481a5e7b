' Stamps files in the document-structure tree, sets which file menu items are enabled, and walks
' the tree to find nodes or gather signing data. Each step reads node attributes through
' ObtenerValorAtributoEnNodo. Stamping runs MenuSellar, then SellarEstructura, which recurses down
' to SellarArchivo for each file node. SellarArchivo marks the node as verified and sets
' m_frm.m_bCambiosEstructuraDocumental, and MenuSellar then saves through buttonGuardar_Click.
' Every method passes a LogSavedException through unchanged. Any other exception is written to the
' remote log and replaced by a new LogSavedException, so each error is logged once.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log.Client.LogClient

Imports WinControls.ListView
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion
Imports System.Web.Services
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.Databases
Imports WinControls.ListView.ListView_BaseDatos
Imports Generic.Utils.DataCoding
Imports System.Text
Imports VIBlend.WinForms.Controls
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Syncfusion.Grid
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Returns 0, 1 or 2 for the node. It returns 0 before the configured cutoff date. It returns 1
    ''' when the node has no workflow object (id below 0) and a base calculation exists. It returns
    ''' 2 when the node's title type is missing from the title-type table and the entry date is on
    ''' or after the cutoff or there is no workflow object.
    ''' </summary>
    Private Function iCompruebaDocumentoODatosTecnicosObsoletosAlCerrarEnvio(tNode As TreeNode) As Integer
        Dim bTrabajoBR As Boolean
        Dim iResultado As Byte = 0
        Dim cacheBD As New CacheBDCliente
        Dim oDtsrDocumentacion As New DataSet
        Dim oDatosTecnicos As New DatosTecnicos
        Dim dtEntradaNuevoCalculoComplejidad As DateTime

        Try
            Try
                ' If reading or converting the "FechaEntradaNuevoCalculoComplejidad" setting
                ' throws, the fixed date string below is used, converted by VB's implicit
                ' String-to-Date rules.
                dtEntradaNuevoCalculoComplejidad = System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")
            Catch ex As Exception
                dtEntradaNuevoCalculoComplejidad = "01/10/2016"
            End Try
            ' Before the cutoff no check applies, so the table and calculation lookups below are
            ' skipped.
            If Now < dtEntradaNuevoCalculoComplejidad Then
                Return 0
            End If

            ' VB's non-short-circuit And means bExisteCalculoBase is queried even when the
            ' workflow id is 0 or positive.
            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow) < 0 _
                And oDatosTecnicos.bExisteCalculoBase(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento)) Then
                iResultado = 1
            End If

            cacheBD.DameTablaEnIdioma(oDtsrDocumentacion, "Tipos_Documentos_Titulos", "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage)
            ' bTrabajoBR is True only when no row in Tipos_Documentos_Titulos has the node's
            ' title-type id.
            bTrabajoBR = (oDtsrDocumentacion.Tables("Tipos_Documentos_Titulos").Select("Tipos_Documentos_titulos.Id_Tipo_Documento_Titulo=" & ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdTipoTituloDocumento)).GetLength(0) = 0)

            ' Later assignments override earlier ones. For example, workflow id -3, an existing
            ' base calculation and an unknown title type set 1 and then 2, so the result is 2. A
            ' known title type leaves the result at 1.
            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.FechaEntrada) >= dtEntradaNuevoCalculoComplejidad AndAlso bTrabajoBR Then
                iResultado = 2
            End If

            If bTrabajoBR And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow) < 0 Then
                iResultado = 2
            End If

            Return iResultado

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
            cacheBD = Nothing
            oDtsrDocumentacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Handles the stamp menu command on the selected tree node, asking whether stamping should run
    ''' in background mode.
    ''' </summary>
    Friend Sub MenuSellar()
        Try
            Dim tnOrigen As TreeNode
            Dim iIdTipoNodo, iIdExpediente, iIdDocumento As Integer
            Dim bBR As Boolean

            iIdTipoNodo = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo)
            iIdExpediente = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdExpediente)
            iIdDocumento = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)

            Select Case iIdTipoNodo
                ' Case and container-document nodes are left untouched, and nothing is saved for
                ' them.
                Case TipoNodo.Expediente, TipoNodo.DocumentoContenedor
                    Exit Sub

                Case Else
                    ' Yes and No choose the background flag passed down to every file. Cancel
                    ' leaves without stamping or saving.
                    Dim result As DialogResult = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextSellarMarcaAgua"), MessageBoxButtons.YesNoCancel)

                    If result = DialogResult.Yes Then
                        bBR = True
                    ElseIf result = DialogResult.No Then
                        bBR = False
                    Else
                        Exit Sub
                    End If

                    m_frm.Cursor = Cursors.WaitCursor
                    m_frm.Refresh()

                    tnOrigen = m_frm.treeEstructura.SelectedNode
                    If Not tnOrigen Is Nothing Then
                        SellarEstructura(tnOrigen, bBR)
                    End If

                    ' Saving runs after the whole subtree is stamped, even when the selected node
                    ' was Nothing.
                    buttonGuardar_Click()

                    m_frm.Cursor = Cursors.Default
                    m_frm.Refresh()
            End Select


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every exit, including the early Exit Sub paths, so the wait cursor is always
            ' cleared.
            m_frm.Cursor = Cursors.Default
            m_frm.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first and stamps every file node it reaches. Any other node type
    ''' only recurses into its children, so a non-file leaf does nothing.
    ''' </summary>
    Friend Sub SellarEstructura(ByVal oNodoSeleccionado As TreeNode, ByVal bBackground As Boolean)
        Try
            Dim tnSubOrigen As TreeNode
            Dim iIdTipoNodo As Integer

            iIdTipoNodo = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo)

            If iIdTipoNodo = TipoNodo.Fichero Then
                SellarArchivo(oNodoSeleccionado, bBackground)
            Else
                tnSubOrigen = oNodoSeleccionado.FirstNode
                While Not tnSubOrigen Is Nothing
                    SellarEstructura(tnSubOrigen, bBackground)
                    tnSubOrigen = tnSubOrigen.NextNode
                End While
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Asks EstructuraDocumental to stamp the file by its ArchivoIdArchivo id, then records the
    ''' result on the tree node.
    ''' </summary>
    Private Sub SellarArchivo(ByVal oNodoFichero As TreeNode, ByVal bBackground As Boolean)
        Try
            Dim iIdArchivoSellar As Integer
            Dim oArchivoMarcado As EstructuraDocumental

            iIdArchivoSellar = ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoIdArchivo)

            oArchivoMarcado = New EstructuraDocumental()
            oArchivoMarcado.SellarArchivo(iIdArchivoSellar, bBackground)
            If Not oNodoFichero Is Nothing Then
                ' The attribute is inheritable and set to Verificado, and the list view is
                ' refreshed so the new state shows at once.
                Dim oAtributo As New AtributoEstructuraDocumental
                oAtributo.TipoDeAtributo = TipoAtributos.ArchivoEstatusVerificado
                oAtributo.TipoValor = GetType(TiposEstadoVerificado)
                oAtributo.Valor = TiposEstadoVerificado.Verificado
                oAtributo.Nombre = "Verificado"
                oAtributo.Heredable = True
                AsignarAtributoANodo(oAtributo, oNodoFichero)

                ActualizarListView()
            End If
            ' Marks the structure as changed, which the save triggered by MenuSellar depends on.
            m_frm.m_bCambiosEstructuraDocumental = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the enabled state of the restore, restore-excluded, replace and delete menu items for
    ''' the selected node. Most restore and replace changes apply only when m_bActivarTraza and
    ''' m_bHayTrabajoProfesional are set, some also requiring TORNERA.
    ''' </summary>
    Private Sub InicializaMenusFicheros(ByVal oNodoSeleccionado As TreeNode)

        Try
            If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                ' With a complete send or in historical mode, files can't be deleted, and under
                ' the flags they can't be restored or replaced either.
                If m_frm.m_MenuEnvioCompleto.Checked Or m_frm.bModoHistorico Then
                    If m_bActivarTraza And TORNERA And m_bHayTrabajoProfesional Then
                        m_frm.m_MenurestaurarFichero.Enabled = False
                        m_frm.m_MenurestaurarFicherosExcluidos.Enabled = False
                        m_frm.m_MenuSustituirFichero.Enabled = False
                    End If
                    m_frm.m_MenuBorrarFichero.Enabled = False
                Else
                    If m_bActivarTraza And TORNERA And m_bHayTrabajoProfesional Then
                        m_frm.m_MenurestaurarFicherosExcluidos.Enabled = True
                        m_frm.m_MenurestaurarFichero.Enabled = False
                        m_frm.m_MenuSustituirFichero.Enabled = False
                    End If

                    ' A non-zero original structure id marks a file taken from another structure.
                    ' Files from the import origin (value 1) may be replaced, and other taken
                    ' files may be restored.
                    If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginal) <> 0 Then
                        If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                            If m_bActivarTraza And (m_bHayTrabajoProfesional) Then
                                m_frm.m_MenuSustituirFichero.Enabled = True
                            End If
                            m_frm.m_MenuBorrarFichero.Enabled = False
                        Else
                            If m_bActivarTraza Then
                                m_frm.m_MenurestaurarFichero.Enabled = True
                            End If
                            m_frm.m_MenuBorrarFichero.Enabled = False
                        End If
                    End If

                    ' This decision overrides the delete setting made just above. For example,
                    ' original id 12 with import origin 1 first disables delete and then enables
                    ' it here, so delete ends enabled.
                    If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructuraOriginal) <> 0 _
                        And m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ImportadaVersionProcedencia) <> 1 Then
                        m_frm.m_MenuBorrarFichero.Enabled = False
                    Else
                        m_frm.m_MenuBorrarFichero.Enabled = True
                    End If

                End If
            Else
                ' For non-file nodes, delete is always disabled, and the other three items are
                ' disabled under the flags.
                If m_bActivarTraza And (m_bHayTrabajoProfesional) Then
                    m_frm.m_MenurestaurarFichero.Enabled = False
                    m_frm.m_MenurestaurarFicherosExcluidos.Enabled = False
                    m_frm.m_MenuSustituirFichero.Enabled = False
                End If
                m_frm.m_MenuBorrarFichero.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the array in place by exchange: each position i is swapped with any later smaller
    ''' element. The same array is returned, and an empty array comes back unchanged. For example,
    ''' {"c","a","b"} becomes {"a","c","b"} at i=0 and {"a","b","c"} at i=1.
    ''' </summary>
    Public Function OrdenAscendente(ByVal oArray As Array) As Array
        Try
            Dim i As Integer
            Dim j As Integer
            Dim vtmp As String

            For i = 0 To oArray.Length - 1
                For j = i + 1 To oArray.Length - 1

                    ' The comparison is late-bound, so its meaning depends on the runtime types of
                    ' the elements.
                    If oArray(j) < oArray(i) Then
                        vtmp = oArray(i)
                        oArray(i) = oArray(j)
                        oArray(j) = vtmp
                    End If
                Next j
            Next i
            Return oArray
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Searches the subtree for a directory whose EstructuraIdDocumentacion equals
    ''' ID_ESTRUCTURA_DOCUMENTACION_PARCIAL and writes it to oNodoDocParcial. Callers read the match
    ''' from that argument, which stays unchanged when nothing matches.
    ''' </summary>
    Friend Function GetNodoDocumentacionParcial(ByVal oNodoSeleccionado As TreeNode, ByRef oNodoDocParcial As TreeNode) As TreeNode
        Try
            Dim iIdTipoNodo As Integer
            Dim tnSubNodo As TreeNode
            Const ID_ESTRUCTURA_DOCUMENTACION_PARCIAL As Integer = 39

            iIdTipoNodo = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo)
            If iIdTipoNodo = TipoNodo.Directorio AndAlso _
                ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) = ID_ESTRUCTURA_DOCUMENTACION_PARCIAL Then
                ' A matching directory's own descendants are not searched.
                oNodoDocParcial = oNodoSeleccionado
            Else
                ' The search doesn't stop at the first match, so among several matches the last
                ' one in depth-first order is kept.
                tnSubNodo = oNodoSeleccionado.FirstNode
                While Not tnSubNodo Is Nothing
                    GetNodoDocumentacionParcial(tnSubNodo, oNodoDocParcial)
                    tnSubNodo = tnSubNodo.NextNode
                End While
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Gathers signing functions into dtFunciones and sets the two ByRef flags for every directory
    ''' that allows attachments. It stops descending at each such directory, and the loop below
    ''' reaches the subfolders inside it. Results come back through the ByRef arguments.
    ''' </summary>
    Friend Function GetFuncionesCarpetasAFirmar(ByVal oNodoSeleccionado As TreeNode, ByVal dSetAgentesDocumento As DataSet, ByRef dtFunciones As DataTable, ByRef bNecesitaCumplirPoliticaFirma As Boolean, ByRef bExistePuedefirmar As Boolean) As TreeNode
        Try
            Dim iIdTipoNodo As Integer
            Dim tnSubNodo, tnNodo As TreeNode
            Dim k As Integer

            iIdTipoNodo = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo)

            If iIdTipoNodo = TipoNodo.Directorio AndAlso _
            ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Then
                ' ********** Proceso la carpeta Seleccionada
                GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(oNodoSeleccionado, dSetAgentesDocumento, dtFunciones, bNecesitaCumplirPoliticaFirma, bExistePuedefirmar)

                ' Exceptions are added to the same dtFunciones after the main function list for
                ' the folder is built.
                GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(oNodoSeleccionado, dSetAgentesDocumento, dtFunciones)
            Else
                tnSubNodo = oNodoSeleccionado.FirstNode
                While Not tnSubNodo Is Nothing
                    GetFuncionesCarpetasAFirmar(tnSubNodo, dSetAgentesDocumento, dtFunciones, bNecesitaCumplirPoliticaFirma, bExistePuedefirmar)

                    ' ********** Miro carpetas al mismo nivel
                    If ObtenerValorAtributoEnNodo(tnSubNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio AndAlso _
                    ObtenerValorAtributoEnNodo(tnSubNodo, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Then
                        For k = 0 To tnSubNodo.Nodes.Count - 1
                            tnNodo = tnSubNodo.Nodes.Item(k)
                            If ObtenerValorAtributoEnNodo(tnNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                                GetFuncionesCarpetasAFirmar(tnNodo, dSetAgentesDocumento, dtFunciones, bNecesitaCumplirPoliticaFirma, bExistePuedefirmar)
                            End If
                        Next
                    End If

                    tnSubNodo = tnSubNodo.NextNode
                End While
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


End Class
