Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports Gui.Forms
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class FormEstructuraDocumentalCode


#Region " Variables privadas "

    ' Tag data set

    ' Tags


#End Region

#Region " Constantes "

    ' Para leer del web.config
    ' Para leer del web.config
    ' Para leer del gestor de recursos
    ' Extensión del fichero de PDF
#End Region

#Region " Métodos generales "


#Region " Métodos de Gestión"
    'Para Cachear
    ' Función que te devuelve la ruta del compendio
    ' Mantis 11912 Añadir menu informes para generar un compendio de documentación a pdf
    Private Function DameRutaCompendio() As String
        Dim tNode As TreeNode
        Dim estructuraDoc As EstructuraDocumental
        Dim iTipoNodo As Integer
        Dim iIdExpediente As Integer


        Dim sCodigoExpediente As String
        Dim oExpediente As Expediente

        Dim rutaFicheroDescargado As String
        Dim clienteFicheros As EvlaRex.Seguridad.ClienteFicherosSeguro

        Dim rutaArchivoOriginal As String
        Dim iIdDocumento As Integer
        Dim sRutaBaseCacheEstructuras As String

        Try
            estructuraDoc = New EstructuraDocumental
            oExpediente = New Expediente

            tNode = New TreeNode

            tNode = m_frm.treeEstructura.SelectedNode
            'obtengo la ruta base del cache
            sRutaBaseCacheEstructuras = estructuraDoc.DameRutaBaseCacheadoEstructuras()
            sCodigoExpediente = m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0)("expediente_codigo")

            iIdExpediente = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente)
            iIdDocumento = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento)
            iTipoNodo = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo)


            If iTipoNodo = 2 Then ' Entrega
                rutaArchivoOriginal = estructuraDoc.DameUltimaEntrega(iIdExpediente, iIdDocumento)

                rutaFicheroDescargado = System.Configuration.ConfigurationSettings.AppSettings("DirectoryCache") & "\" & _
                                              sCodigoExpediente & "\" & iIdDocumento & "\" & rutaArchivoOriginal & "\" & rutaArchivoOriginal + EXTENSION_FICHERO_PDF
            ElseIf iTipoNodo = 0 Then 'Documento
                rutaArchivoOriginal = tNode.Text
                rutaFicheroDescargado = System.Configuration.ConfigurationSettings.AppSettings("DirectoryCache") & "\" & _
                                              sCodigoExpediente & "\" & iIdDocumento & "\" & rutaArchivoOriginal & "\" & rutaArchivoOriginal + EXTENSION_FICHERO_PDF
            End If

            Return rutaFicheroDescargado
            'Mantis 11129
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            estructuraDoc = Nothing
        End Try
    End Function

    ' Función que verifica la estampación de los ficheros
    ' de los documentos que se van a enviar a firmas electrónicas, de
    ' este modo verificamos que se haya ejecutado la estampación
    ' !!! CAMBIO CON RESPECTO A APV5 !!! //
    ' Al estampar en DORLAVEX, solo se estampan los documentos
    ' incluidos en la carpeta SALIDAS, por lo que la única
    ' comprobación que se realiza es si se puede o no
    ' añadir la firma al documento
    ' Mantis 4307: Pasar a nivel de documento la comprobación que se 
    ' está haciendo por tipo de documentación.
    Private Function bComprobacionEstampacionFicherosSellables(ByVal tNode As TreeNode) As Boolean
        Dim estructuraDoc As EstructuraDocumental
        Dim rutaArchivoAStamparAuxiliar As String
        Dim rutaArchivoAStampar As String
        Dim bOk As Boolean
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Dim iIdEstructura As Integer
        Dim tNodoHijo As TreeNode
        Dim rutaArchivo As String
        'Mantis 4307
        Dim TiposDocumentacionNoVisable() As String
        Dim sTipoDocumentacionNoVisable As String

        Try
            'Borramos los ficheros *.pdf del directorio CompressPath para a partir de allí calcular el total de mb a comprimir
            Try
                Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(System.Configuration.ConfigurationSettings.AppSettings("CompressionPath"), "*.pdf", False)
            Catch ex As Exception
            End Try

            'Mantis 4307: Implementamos esta funcionalidad, eliminando
            'esta comprobación a nivel de directorio.
            sTipoDocumentacionNoVisable = System.Configuration.ConfigurationSettings.AppSettings.Get("TiposDocumentacionNoVisable")
            If sTipoDocumentacionNoVisable <> "" Then
                TiposDocumentacionNoVisable = sTipoDocumentacionNoVisable.Split(",")
            Else
                TiposDocumentacionNoVisable = New String() {""}
            End If

            bOk = True
            estructuraDoc = New EstructuraDocumental

            'Obtenemos los datos del nodo en concreto
            iIdDocumento = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento)
            iIdExpediente = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente)
            iIdEstructura = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdEstructura)
            rutaArchivo = estructuraDoc.DameRutaDeArchivo(iIdExpediente, iIdDocumento, iIdEstructura)

            If CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo)) = TipoNodo.Fichero Then

                'Terminamos de montar la ruta del archivo a estampar en función de si estamos en DORLAVEX o en Tornera
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then 'DORLAVEX
                    rutaArchivoAStampar = System.IO.Path.Combine(estructuraDoc.DameRutaBaseEstructuraDocumental, rutaArchivo)
                Else 'Tornera, ya disponemos del directorio "compartido" donde están depositados los archivos originales, por lo que sellamos estos
                    rutaArchivoAStampar = System.IO.Path.Combine(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO), rutaArchivo)
                End If

                If System.IO.File.Exists(rutaArchivoAStampar) Then
                    'Mantis 4307: Nueva Comprobacion (archivos no visibles)
                    ' Solamente se comprueba el archivo en caso de que el archivo sea estampable (no esté protegido)
                    If sTipoDocumentacionNoVisable IsNot Nothing AndAlso Array.IndexOf(TiposDocumentacionNoVisable, ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion).ToString) = -1 _
                        AndAlso Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DirectorioPermiteArchivosProtegidos) = "1" Then

                        If Not estructuraDoc.CompruebaStampFile(rutaArchivoAStampar) Then
                            bOk = False
                            '25/02/2014 52459. Refresco los nodos del arbol en la estructura 
                            Me.m_frm.treeEstructura.SuspendLayout()
                            Me.m_frm.treeEstructura.ResumeLayout(True)
                            'FIN: 52459. Refresco los nodos del arbol en la estructura .
                            WinMsgForm.ShowError(rutaArchivo + ":  " + ResourcesPool.GetString("TextMessagePdfSTampError"))
                        Else
                            bOk = True
                        End If

                    End If
                Else
                    bOk = False
                    '25/02/2014 52459. Refresco los nodos del arbol en la estructura 
                    Me.m_frm.treeEstructura.SuspendLayout()
                    tNode.ForeColor = Drawing.Color.Red
                    'Añadimos este atributo para tenerlo en cuenta en la validación
                    AsignarAtributoANodo(tNode, "RutaInvalida", TipoAtributos.ArchivoNoSellable, False, GetType(Boolean), False)
                    Me.m_frm.treeEstructura.ResumeLayout(True)
                    'FIN: 52459. Refresco los nodos del arbol en la estructura .
                    WinMsgForm.ShowError(rutaArchivo + ": " + ResourcesPool.GetString("TextArchivoInexistente"))
                End If

            Else
                'si el nodo seleccionado no es un nodo documento, comprobamos lo mismo para todos los nodos hijos (sólo documentos)
                '29/08/2012 Mantis 6939 y 9520. Incluyo los documentos de entrega
                tNodoHijo = tNode.FirstNode
                While bOk AndAlso Not tNodoHijo Is Nothing
                    bOk = bComprobacionEstampacionFicherosSellables(tNodoHijo)
                    tNodoHijo = tNodoHijo.NextNode
                End While
            End If

            'Borramos los ficheros *.pdf del directorio CompressPath
            Try
                Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(System.Configuration.ConfigurationSettings.AppSettings("CompressionPath"), "*.pdf", False)
            Catch ex As Exception
            End Try


            Return bOk
            'Mantis 11129
        Catch exLog As LogSavedException
            AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), False)
            Throw exLog
        Catch ex As Exception
            AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), False)
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            estructuraDoc = Nothing
        End Try
    End Function

    ' Comprueba si los documentos que no aparecen en el arbol, existen en el dataset
    'y los incorpora al arbol (si procede)
    Private Sub ComprobarExistenciaEnNodosDeDocumentoDb()
        Dim iDocumento As Integer
        Dim iCarpeta As Integer

        Dim sNomCarpeta As String

        Dim rDatosDocExpediente() As DataRow
        Dim rDatosEstados() As DataRow
        Dim rDatosEstado As DataRow
        Dim rDatosCarpeta() As DataRow
        '08/02/2012 20874. Colegiado de entidad situada en el arbol de estructuras
        Dim dParaAfectadoPorColegiadoDocOb As DataTable
        Dim dEstadosAfectadoPorColegiadoDocOb As DataTable
        Dim dParaAfectadoPorColegiadoIncidenciasOb As DataTable
        Dim dParaAfectadoPorColegiadoDocFisicaOb As DataTable
        Dim i As Integer
        Dim tnDocumento As TreeNode
        Dim tnPadre As TreeNode

        Try

            '--- Comprobamos cada documento en el dataset del expediente
            For i = 0 To m_dSetExpediente.Tables("Documentos").Rows.Count - 1
                iDocumento = m_dSetExpediente.Tables("Documentos").Rows(i)("id_documento")
                '--- Comprobamos la existencia del nodo del expediente
                tnDocumento = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.IdDocumento, iDocumento, False)
                If tnDocumento Is Nothing Then
                    ' Rellenamos los dataset
                    rDatosDocExpediente = m_dSetExpediente.Tables("documentos").Select("id_documento = " & iDocumento)
                    If rDatosDocExpediente.Length <> 0 Then
                        iCarpeta = rDatosDocExpediente(0)("id_carpeta")
                        rDatosCarpeta = m_dSetExpediente.Tables("carpetas").Select("id_carpeta= " & iCarpeta)
                        If rDatosCarpeta.Length <> 0 Then
                            sNomCarpeta = rDatosCarpeta(0)("Descripcion")
                            If m_frm.bModoMostrarEntregas Then
                                ' Añadimos la carpeta si no se encuentra en el arbol de estructuras
                                tnPadre = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.IdCarpeta, iCarpeta, False)
                                If tnPadre Is Nothing Then
                                    tnPadre = AniadirCarpeta(m_frm.treeEstructura.Nodes(0), iCarpeta, sNomCarpeta)
                                End If
                            Else
                                tnPadre = m_frm.treeEstructura.Nodes(0)
                            End If

                            If Not tnPadre Is Nothing Then
                                ' Creamos los datset opcionales
                                dParaAfectadoPorColegiadoDocOb = m_dSetExpediente.Tables("documentos").Clone()
                                dParaAfectadoPorColegiadoDocOb.Rows.Add(rDatosDocExpediente(0).ItemArray)
                                dEstadosAfectadoPorColegiadoDocOb = m_dSetExpediente.Tables("estados_documentos").Clone
                                rDatosEstados = m_dSetExpediente.Tables("estados_documentos").Select("id_documento = " & iDocumento)
                                dParaAfectadoPorColegiadoIncidenciasOb = m_dSetExpediente.Tables("incidencias").Clone()
                                '08/02/2012 87562. Colegiado de entidad situada en el arbol de estructuras
                                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then dParaAfectadoPorColegiadoDocFisicaOb = m_dSetExpediente.Tables("documentacionFisica").Copy
                                For Each rDatosEstado In rDatosEstados
                                    dEstadosAfectadoPorColegiadoDocOb.Rows.Add(rDatosEstado.ItemArray)
                                Next

                                AniadirDocumentosACarpeta(tnPadre, iCarpeta, dParaAfectadoPorColegiadoDocOb, dEstadosAfectadoPorColegiadoDocOb, dParaAfectadoPorColegiadoIncidenciasOb, dParaAfectadoPorColegiadoDocFisicaOb)
                                'Mantis 21443
                                tnPadre.Expand()
                            End If
                        End If
                    End If

                Else
                    If tnDocumento.Text.Trim <> FormatearTituloDocumentoEnArbol(CInt(m_dSetExpediente.Tables("Documentos").Rows(i)("id_documento")), CStr(m_dSetExpediente.Tables("Documentos").Rows(i)("titulo"))) Then
                        tnDocumento.Text = FormatearTituloDocumentoEnArbol(CInt(m_dSetExpediente.Tables("Documentos").Rows(i)("id_documento")), CStr(m_dSetExpediente.Tables("Documentos").Rows(i)("titulo")))
                    End If

                End If
            Next

        Catch exLog As LogSavedException
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
        End Try
    End Sub


    ' Abre el archivo mostrado en el ListView de Detalle
    Private Sub AbrirArchivoListViewDetalles(ByVal oLvwItem As ListViewItem)
        Dim rutaArchivoLocal As String
        Dim rutaServidor As String
        Dim ubicacionCarpetaDocuments As String
        Dim oIdArchivo As Object
        Dim iIdArchivo As Integer
        Dim iFormato As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento
        Dim clienteFicheros As EvlaRex.Seguridad.ClienteFicherosSeguro 'FQ115
        Dim tNodoDocumento As TreeNode
        Dim estructuraDoc As EstructuraDocumental
        Dim strRutaDirectorioBase As String
        Dim ansyncHelper As New Documento
        Try
            If oLvwItem Is Nothing Then
                Try
                    oLvwItem = m_frm.listViewDetalles.Items(0)
                Catch ex As Exception
                End Try
            End If

            If Not oLvwItem Is Nothing Then
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    'Flujo normal para DORLAVEX

                    estructuraDoc = New EstructuraDocumental
                    ubicacionCarpetaDocuments = estructuraDoc.DameRutaBaseEstructuraDocumental & "\"

                    ' Nueva columna de formato firma
                    iFormato = ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.Formato)
                    oIdArchivo = ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdArchivo)
                    If Not oIdArchivo Is Nothing Then
                        iIdArchivo = oIdArchivo
                    Else
                        iIdArchivo = -1
                    End If

                    tNodoDocumento = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdCliente), False)
                    rutaArchivoLocal = ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaCliente)

                    ' Caso que no haya sido un archivo distribuido (se ha subido al servidor siendo
                    ' de formato no estampable). En este caso abrimos el archivo local
                    If iIdArchivo = -1 Then
                        m_frm.Cursor = Cursors.Default

                        IOUtils.StartFile(rutaArchivoLocal)
                    Else
                        If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                            rutaServidor = ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaServidor)
                        Else
                            rutaServidor = ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaServidorAcceso)
                        End If

                        ' Calculamos el directorio donde se alojara el archivo en cliente
                        rutaArchivoLocal = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & rutaServidor
                        ' Creamos el directorio si no existiera
                        IO.Directory.CreateDirectory(rutaArchivoLocal.Substring(0, rutaArchivoLocal.LastIndexOf("\")))

                        Dim dContenido() As Byte = ansyncHelper.GetBytesFromPdf(ubicacionCarpetaDocuments + rutaServidor)
                        If dContenido IsNot Nothing Then

                            IOUtils.CreateFile(dContenido, rutaArchivoLocal)
                            AsignarAtributoANodo(tNodoDocumento, "RutaCliente", TipoAtributos.ArchivoRutaCliente, False, GetType(System.String), rutaArchivoLocal)


                            m_frm.Cursor = Cursors.Default
                            IOUtils.StartFile(rutaArchivoLocal)
                        Else
                            m_frm.Cursor = Cursors.Default

                            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = True Then
                                'BZ #63747
                                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                                'FIN: BZ #63747
                            Else
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorAberturaFichero"))
                            End If
                            m_frm.Refresh()
                        End If
                    End If
                Else
                    'Flujo normal para TorneRa

                    strRutaDirectorioBase = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
                    oIdArchivo = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdArchivo)

                    If Not oIdArchivo Is Nothing Then
                        iIdArchivo = oIdArchivo
                    Else
                        iIdArchivo = 0
                    End If

                    tNodoDocumento = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdCliente))
                    rutaArchivoLocal = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaCliente)

                    ' Caso que no haya sido un archivo distribuido (se ha subido al servidor siendo
                    ' de formato no estampable). En este caso abrimos el archivo local
                    If iIdArchivo = 0 Then
                        If System.IO.File.Exists(rutaArchivoLocal) Then
                            IOUtils.StartFile(rutaArchivoLocal)
                        Else
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                            m_frm.Refresh()
                        End If
                    Else

                        If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                            rutaArchivoLocal = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaServidor)
                        Else
                            rutaArchivoLocal = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaServidorAcceso)
                        End If


                        'Le añado la cabecera del directorio base para localizar el archivo
                        rutaArchivoLocal = System.IO.Path.Combine(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO), rutaArchivoLocal)

                        If System.IO.File.Exists(rutaArchivoLocal) Then
                            IOUtils.StartFile(rutaArchivoLocal)
                        Else
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                            m_frm.Refresh()
                        End If
                    End If
                End If
            End If
            'Mantis 11129
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Abre el archivo mostrado en el ListView de Acciones
    Private Sub AbrirArchivoListViewAcciones(ByVal oLvwItem As ListViewItem)
        Dim nombreFichero As String
        Dim rutaServidor As String
        Dim rutaArchivoLocal As String
        Dim rutaFichero As String
        Dim tNodoDocumento As TreeNode
        Dim estructuraDoc As EstructuraDocumental

        Dim ansyncHelper As New Documento
        Try
            If oLvwItem Is Nothing Then
                Try
                    oLvwItem = m_frm.WinListViewAcciones.Items(0)
                Catch ex As Exception
                End Try
            End If

            If Not oLvwItem Is Nothing Then
                nombreFichero = oLvwItem.SubItems(8).Text
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    'Flujo normal para DORLAVEX

                    estructuraDoc = New EstructuraDocumental
                    rutaFichero = estructuraDoc.DameRutaBaseEstructuraDocumental & "\"
                    rutaServidor = rutaFichero & "\" & nombreFichero
                    rutaArchivoLocal = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & nombreFichero
                    ' Creamos el directorio si no existiera
                    System.IO.Directory.CreateDirectory(rutaArchivoLocal.Substring(0, rutaArchivoLocal.LastIndexOf("\")))


                    Dim contenido() As Byte = ansyncHelper.GetBytesFromPdf(rutaFichero + nombreFichero)

                    If contenido IsNot Nothing Then

                        IOUtils.CreateFile(contenido, rutaArchivoLocal)

                        AsignarAtributoANodo(tNodoDocumento, "RutaCliente", TipoAtributos.ArchivoRutaCliente, False, GetType(System.String), rutaArchivoLocal)
                        m_frm.Cursor = Cursors.Default

                        IOUtils.StartFile(rutaArchivoLocal)
                    Else
                        m_frm.Cursor = Cursors.Default

                        If SolteVan.ComponentesDeServidor.Constantes.TORNERA = True Then
                            'BZ #63747
                            WinMsgForm.ShowError(ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                            'FIN: BZ #63747

                        Else
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorAberturaFichero"))
                        End If
                        m_frm.Refresh()
                    End If
                Else

                    rutaServidor = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
                    rutaFichero = rutaServidor & "\" & nombreFichero

                    If System.IO.File.Exists(rutaFichero) Then
                        IOUtils.StartFile(rutaFichero)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                        m_frm.Refresh()
                    End If

                End If
            End If
            'Mantis 11129
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'AAPV4 #17352- La opcion de enviar alegación, homologar documentación y enviar archivos a firmas solo se podrá seleccionar si 
    'el colegiado es propietario del documento o expediente
    Private Function bHayColegiadosPropietariosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim docExpedient As New Documento
        Dim drColegiadosInfo As DataRow
        Dim dtColegiadosInfo As DataTable
        Dim dsDocumentoInfo As New DataSet()
        Dim bHayPropietarios As Boolean
        Dim oAdminSeguridad As New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad

        Try
            docExpedient.DameDocumentoInfoColegiados(iIdExpediente, iIdDocumento, dsDocumentoInfo)
            dtColegiadosInfo = dsDocumentoInfo.Tables(0)

            '#35506. Llamada al método común EsPropietario 
            For Each drColegiadosInfo In dtColegiadosInfo.Rows
                If oAdminSeguridad.EsPropietario(CInt(drColegiadosInfo("id_entidad"))) Then
                    bHayPropietarios = True
                End If
            Next
            'Mantis 4352
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dtColegiadosInfo = Nothing
            docExpedient = Nothing

            dsDocumentoInfo = Nothing
            oAdminSeguridad = Nothing
        End Try

        Return bHayPropietarios
    End Function

    Private Function ConfirmarPin()

        Dim frDialogo As FormInputBox
        Dim bResult As Boolean
        Dim prueba As String

        Dim authentication As Generic.Security.Authentication

        Dim ids As Integer

        Try

            frDialogo = New FormInputBox()
            frDialogo.ResourceKeyForQuestion = "TextIntroduzcaPIN"
            frDialogo.IsPassword = True
            frDialogo.StartPosition = FormStartPosition.CenterParent
            frDialogo.Text = "Pin"
            ' BZ #18299
            frDialogo.ResourceKeyForTitle = "TextFormInputBoxPIN"
            frDialogo.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            If frDialogo.ShowDialog() = DialogResult.OK Then
                prueba = frDialogo.Respuesta
                bResult = True

            Else
                bResult = False

            End If
            frDialogo.Close()
            frDialogo.Refresh()
            frDialogo.Dispose()

            Me.m_frm.Refresh()

            If bResult Then
                authentication = New Generic.Security.Authentication
                ids = authentication.TokenOpen()
                If authentication.CheckPIN(prueba, ids) Then Return True
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextPinIncorrecto"))
                Return False
            Else
                Return False
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

#End Region
#End Region


End Class
