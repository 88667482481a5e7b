' Serialises the form's document-structure tree into a delivery XML string and applies a delivery
' XmlDocument back to the tree. In that document, each element pairs an ID with a client file id.
' GenerarXMLEntrega starts at the root node. GenerarXMLDocumento finds the document nodes, and
' GenerarXMLEstructuras sends each structure to GenerarXMLDirectorio or GenerarXMLFichero,
' recursing through other nodes; nodes kept in m_oArrayNodosBorrados are added as deletion
' elements. The three handlers that read a delivery XmlDocument find each element's tree node
' through its client file id, the same value GenerarXMLDirectorio writes as IDFICHEROCLIENTE, and
' store IDs on that node. Every method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, while a LogSavedException passes through unchanged.
#Region " Imports "

Imports System.Xml
Imports Generic
Imports Generic.Log
Imports Gui.FormsC
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

#End Region

Partial Public Class FormEstructuraDocumentalCode

#Region " Atributos "

#End Region

#Region " Métodos "

#Region "Carga Estructura Documental "


    ''' <summary>
    ''' Works through the file elements in two passes. The first pass inserts one pending-upload row
    ''' in the "DBCache" database for each file whose node is flagged to be uploaded. The second
    ''' pass stores each element's ID on its node and moves the server copy of digital files that
    ''' are not flagged, when the enclosing expediente is a complete delivery. All inserts therefore
    ''' finish before any node is changed or any file is moved, and a failing insert stops the
    ''' method before the second pass.
    ''' </summary>
    Private Sub SubirFicheros(ByVal xmlDocEntrega As XmlDocument)

        Try
            Dim estructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim clienteSeguro As New ClienteFicherosSeguro()
            Dim tag As XmlNode
            Dim archivos As XmlNodeList = xmlDocEntrega.GetElementsByTagName(TAG_ARCHIVO)
            Dim indice As Integer
            Dim idArchivo As Integer
            Dim idFicheroCliente As Integer
            Dim nodoFichero As TreeNode
            Dim rutaFicheroCliente As String
            For indice = 0 To archivos.Count - 1
                tag = archivos.Item(indice)
                idArchivo = CInt(tag.Attributes(ATRIBUTO_ID).Value)
                ' -1 is kept when the client file id attribute is empty, so the lookup then
                ' searches for a node whose client id is -1.
                idFicheroCliente = -1
                If Not tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value Is Nothing Then
                    If tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
                        idFicheroCliente = CInt(tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value)
                    End If
                End If
                ' Matches the XML element to its tree node by the client file id, searching from
                ' the root node of the tree.
                nodoFichero = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, idFicheroCliente, False)
                If m_frm.ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoSubirAServidor) = True Then

                    Dim tipoFichero As Object = ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoTipo)
                    Dim tipo As Integer
                    ' A missing or DBNull file type is passed to the insert as -1.
                    If tipoFichero Is Nothing OrElse tipoFichero Is DBNull.Value Then
                        tipo = -1
                    Else
                        tipo = CInt(tipoFichero)
                    End If

                    rutaFicheroCliente = CStr(ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoRutaCliente))
                    Dim comando As System.Data.IDbCommand = dbCmdInsertarArchivoPorSubir(idArchivo, rutaFicheroCliente, tipo)
                    Try
                        ' A SqlException is written to the console and rethrown; the outer handler
                        ' then logs it remotely and replaces it with LogSavedException.
                        Generic.Databases.Database.Item("DBCache").ExecuteQuery(comando)
                    Catch ex As System.Data.SqlClient.SqlException
                        Console.WriteLine("No se pudo insertar")
                        Throw

                    End Try

                End If

            Next

            ' Base folder of the document structure with a trailing backslash; the server-relative
            ' paths stored in the nodes are appended to it.
            Dim rutaEstructuraOriginales As String = estructuraDocumental.DameRutaBaseEstructuraDocumental() & "\"
            For indice = 0 To archivos.Count - 1
                tag = archivos.Item(indice)
                idArchivo = CInt(tag.Attributes(ATRIBUTO_ID).Value)
                idFicheroCliente = -1
                If Not tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value Is Nothing Then
                    If tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
                        idFicheroCliente = CInt(tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value)
                    End If
                End If
                nodoFichero = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, idFicheroCliente, False)
                ' Each matched node gets the element's ID as its structure id, even when it is
                ' skipped just below, so GenerarXMLDirectorio and GenerarXMLBorrado emit this ID
                ' later.
                AsignarAtributoANodo(nodoFichero, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), idArchivo)
                'Asigna el Id de archivo

                If ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoSubirAServidor) = True Then

                    ' Files queued for upload in the first pass are not moved.
                    Continue For
                End If
                If ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.Formato) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento.Digital Then
                    Dim nodoFormato As TreeNode
                    nodoFormato = nodoFichero
                    ' Climbs parent by parent to the enclosing Expediente node, whose
                    ' EnvioCompleto flag decides whether the file is moved; the file node must be
                    ' an Expediente or have one among its ancestors.
                    Do Until CInt(ObtenerValorAtributoEnNodo(nodoFormato, TipoAtributos.TipoNodo)) = TipoNodo.Expediente
                        nodoFormato = nodoFormato.Parent
                    Loop
                    If CBool(ObtenerValorAtributoEnNodo(nodoFormato, TipoAtributos.EnvioCompleto)) Then
                        rutaFicheroCliente = CStr(rutaEstructuraOriginales & ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoRutaServidor))
                        If Not rutaFicheroCliente Is Nothing Then
                            ' LastIndexOf > -1 is only a containment test: a file is moved when
                            ' "ENTREGA" appears anywhere in its path.
                            If rutaFicheroCliente.LastIndexOf("ENTREGA") > -1 Then
                                ' Destination is base folder + the folder DameRutaDeFichero
                                ' returns for the form's expediente, the node's document id and
                                ' the element's ID + the original file name. For example,
                                ' expediente 8, document 42, ID 130 and a source ending in
                                ' "plano.pdf" give base & DameRutaDeFichero(8, 42, 130) &
                                ' "plano.pdf".
                                Dim ficheroNuevoEnServidor As String = rutaEstructuraOriginales & _
                                estructuraDocumental.DameRutaDeFichero(m_frm.m_iIdExpediente, CInt(ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.IdDocumento)), idArchivo) & _
                                Generic.ServiceComponents.IOUtils.GetFileNameFromPath(rutaFicheroCliente)
                                ' The move is keyed by the node's own ArchivoIdArchivo attribute,
                                ' not by the ID read from the element.
                                estructuraDocumental.MoverArchivo(CInt(ObtenerValorAtributoEnNodo(nodoFichero, TipoAtributos.ArchivoIdArchivo)), rutaFicheroCliente, ficheroNuevoEnServidor)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As LogSavedException
            ' Already logged, so it is rethrown without logging it a second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged remotely once and replaced by LogSavedException, so
            ' callers only see that type.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Copies each directory element's ID into the matching node's structure id, which
    ''' GenerarXMLDirectorio later writes as ID. Directories are found through the same
    ''' ArchivoIdCliente attribute as files, and elements with no matching node are skipped.
    ''' </summary>
    Friend Sub ActualizarIdDirectorios(ByVal xmlDocEntrega As XmlDocument)
        Try
            Dim tag As XmlNode = Nothing
            Dim directorios As XmlNodeList = xmlDocEntrega.GetElementsByTagName(TAG_DIRECTORIO)
            Dim indice As Integer
            Dim idControlador As Integer
            Dim idFicheroCliente As Integer
            Dim nodoDirectorio As TreeNode
            For indice = 0 To directorios.Count - 1
                tag = directorios.Item(indice)
                idControlador = CInt(tag.Attributes(ATRIBUTO_ID).Value)
                idFicheroCliente = -1
                If Not tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value Is Nothing Then
                    If tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
                        idFicheroCliente = CInt(tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value)
                    End If
                End If
                ' Directory nodes also keep their client id in ArchivoIdCliente, the attribute
                ' GenerarXMLDirectorio writes out as IDFICHEROCLIENTE.
                nodoDirectorio = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, idFicheroCliente, False)
                If Not nodoDirectorio Is Nothing Then
                    AsignarAtributoANodo(nodoDirectorio, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), idControlador)
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stores the signed-element id of each file element in the matched node's
    ''' ArchivoIdElementoFirmado attribute. File elements without that attribute, and those with no
    ''' matching node, leave the tree unchanged.
    ''' </summary>
    Friend Sub ActualizarIdElementosFirmados(ByVal xmlDocEntrega As XmlDocument)
        Try
            Dim tag As XmlNode = Nothing
            Dim archivos As XmlNodeList = xmlDocEntrega.GetElementsByTagName(TAG_ARCHIVO)
            Dim indice As Integer
            Dim idElemento As Integer
            Dim idFicheroCliente As Integer
            Dim nodoArchivo As TreeNode
            For indice = 0 To archivos.Count - 1
                tag = archivos.Item(indice)
                ' Unlike the client file id, the signed-element attribute is checked for presence
                ' before its value is read.
                If Not tag.Attributes(ATRIBUTO_ID_ELEMENTO_FIRMADO) Is Nothing Then
                    If Not tag.Attributes(ATRIBUTO_ID_ELEMENTO_FIRMADO).Value Is Nothing Then
                        idElemento = CInt(tag.Attributes(ATRIBUTO_ID_ELEMENTO_FIRMADO).Value)
                        idFicheroCliente = -1
                        If Not tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value Is Nothing Then
                            If tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
                                idFicheroCliente = CInt(tag.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value)
                            End If
                        End If
                        nodoArchivo = BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, idFicheroCliente, False)
                        If Not nodoArchivo Is Nothing Then
                            AsignarAtributoANodo(nodoArchivo, "IdElementoFirmado", TipoAtributos.ArchivoIdElementoFirmado, False, GetType(Integer), idElemento)
                        End If
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole delivery as one string. It starts with an XML declaration in ISO-8859-1 and
    ''' an Expediente root carrying the root node's expediente id. Then come the Documento elements
    ''' found under the root, followed by one Borrado element per deleted node. With no documents
    ''' and no deletions the body stays Nothing, which VB concatenation treats as empty, so only the
    ''' declaration and an empty Expediente element remain.
    ''' </summary>
    Friend Function GenerarXMLEntrega() As String
        Dim nodoEExpediente As TreeNode
        Dim strXmlCabEstDocumental As String
        Dim strXmlPieEstDocumental As String
        Dim strXmlCuerpoEstDocumental As String
        Dim datosRegAbiertoExpediente As Hashtable
        Dim i As Integer

        Try

            nodoEExpediente = m_frm.treeEstructura.Nodes(0)
            strXmlCabEstDocumental = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
            Dim idExpediente As Integer = CInt(ObtenerValorAtributoEnNodo(nodoEExpediente, TipoAtributos.IdExpediente))
            strXmlCabEstDocumental &= "<Expediente ID=""" & idExpediente.ToString & """ >"
            For i = 0 To nodoEExpediente.Nodes.Count - 1
                strXmlCuerpoEstDocumental &= GenerarXMLDocumento(nodoEExpediente.Nodes(i))
            Next
            ' Deleted nodes are read from m_oArrayNodosBorrados and their elements are placed
            ' after all documents.
            For i = 0 To m_oArrayNodosBorrados.Count - 1
                strXmlCuerpoEstDocumental &= GenerarXMLBorrado(CType(m_oArrayNodosBorrados.Item(i), TreeNode))
            Next
            strXmlPieEstDocumental = "</Expediente>"

            GenerarXMLEntrega = strXmlCabEstDocumental & strXmlCuerpoEstDocumental & strXmlPieEstDocumental

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Builds the deletion element for one removed node. For example, structure id 15, previous ids
    ''' {"7","9"} and action type 3 give &lt;Borrado ID="15" IDESTRUCTURAANTERIOR0="7"
    ''' IDESTRUCTURAANTERIOR1="9" IDTIPOACCION="3"&gt;&lt;/Borrado&gt;.
    ''' </summary>
    Private Function GenerarXMLBorrado(ByVal oNodoBorrado As TreeNode) As String
        Dim strXmlDoc As Object = ""
        Dim datosRegAbierto As Hashtable
        Dim idEstructura As Object
        Dim idTipoAccion As Integer
        Dim idEstructurasAnteriores() As String
        Dim i As Integer

        Try

            idEstructura = ObtenerValorAtributoEnNodo(oNodoBorrado, TipoAtributos.EstructuraIdEstructura)
            ' A DBNull action type leaves idTipoAccion at 0, which is still written as
            ' IDTIPOACCION="0".
            If Not ObtenerValorAtributoEnNodo(oNodoBorrado, TipoAtributos.IdTipoAccion) Is DBNull.Value Then
                idTipoAccion = CInt(ObtenerValorAtributoEnNodo(oNodoBorrado, TipoAtributos.IdTipoAccion))
            End If
            If Not ObtenerValorAtributoEnNodo(oNodoBorrado, TipoAtributos.EstructurasIdsEstructurasAnteriores) Is Nothing Then
                idEstructurasAnteriores = CType(ObtenerValorAtributoEnNodo(oNodoBorrado, TipoAtributos.EstructurasIdsEstructurasAnteriores), String())
            End If

            ' A node without a structure id yields an empty string, so it adds nothing to the
            ' delivery.
            If Not idEstructura Is Nothing Then

                With idEstructura
                    strXmlDoc = "<Borrado ID=""" & idEstructura & """"
                    If Not idEstructurasAnteriores Is Nothing Then
                        For i = 0 To idEstructurasAnteriores.Length - 1
                            ' Previous structure ids are numbered by their position in the array,
                            ' starting at 0.
                            strXmlDoc &= " IDESTRUCTURAANTERIOR" & i.ToString & "=""" & idEstructurasAnteriores(i) & """"
                        Next
                    End If
                    strXmlDoc &= " IDTIPOACCION=""" & idTipoAccion & """"
                    strXmlDoc &= "></Borrado>"
                End With

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        ' strXmlDoc is declared as Object and is converted to String on return.
        Return strXmlDoc
    End Function

    ''' <summary>
    ''' Returns the Documento element for a document node. For any other node it returns the joined
    ''' Documento elements of its descendants, so intermediate nodes add no markup of their own.
    ''' </summary>
    Private Function GenerarXMLDocumento(ByVal oNodoDoc As TreeNode) As String
        Dim sIdDoc As Integer
        Dim strXmlCabDoc As String
        Dim strXmlDoc As String
        Dim strXmlPieDoc As String
        Dim datosRegAbierto As Hashtable
        Dim i As Integer

        Try

            If CInt(ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.TipoNodo)) = TipoNodo.Documento Then
                sIdDoc = CInt(ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.IdDocumento))
                ' For example, document 42 with EnvioCompleto True gives <Documento ID="42"
                ' ENVIOCOMPLETO="1">; a missing or false flag gives "0".
                strXmlCabDoc = "<Documento ID=""" & sIdDoc & """ "
                Dim envioCompleto As Object = ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.EnvioCompleto)
                If Not envioCompleto Is Nothing AndAlso CBool(envioCompleto) Then
                    strXmlCabDoc = strXmlCabDoc & "ENVIOCOMPLETO=""1"""
                Else
                    strXmlCabDoc = strXmlCabDoc & "ENVIOCOMPLETO=""0"""
                End If
                strXmlCabDoc = strXmlCabDoc & ">"

                'Recorremos todas las estrucuras
                For i = 0 To oNodoDoc.Nodes.Count - 1
                    strXmlDoc &= m_frm.GenerarXMLEstructuras(oNodoDoc.Nodes.Item(i))
                Next

                strXmlPieDoc = "</Documento>"

                GenerarXMLDocumento = strXmlCabDoc & strXmlDoc & strXmlPieDoc
            Else
                For i = 0 To oNodoDoc.Nodes.Count - 1
                    ' A non-document leaf returns Nothing, which adds nothing when concatenated.
                    GenerarXMLDocumento &= GenerarXMLDocumento(oNodoDoc.Nodes.Item(i))
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Sends directory nodes to GenerarXMLDirectorio and Fichero or FicheroBasico structures to
    ''' GenerarXMLFichero; any other structure type is walked through.
    ''' </summary>
    Friend Function GenerarXMLEstructuras(ByVal oNodo As TreeNode) As String
        Dim i As Integer
        Dim strResuItera As String
        Dim tipoDelNodo As TipoNodo
        Dim tipoEstructura As TiposEstructuras


        Try

            tipoDelNodo = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo))
            If tipoDelNodo = TipoNodo.Directorio Then
                GenerarXMLEstructuras = m_frm.GenerarXMLDirectorio(oNodo)
            Else

                tipoEstructura = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdTipoEstructura))
                If tipoEstructura = TiposEstructuras.Fichero OrElse tipoEstructura = TiposEstructuras.FicheroBasico Then
                    GenerarXMLEstructuras = m_frm.GenerarXMLFichero(oNodo)
                Else

                    'Si no es un file entre en el bucle
                    For i = 0 To oNodo.Nodes.Count - 1
                        ' Other structure types produce no element: their children's output is
                        ' added at this level.
                        strResuItera &= m_frm.GenerarXMLEstructuras(oNodo.Nodes(i))
                    Next
                    GenerarXMLEstructuras = strResuItera
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Emits one Directorio element. Its opening tag carries the optional ID, IDDOCUMENTACION and
    ''' IDGRUPODOCUMENTAL attributes, then IDFICHEROCLIENTE, ENVIOCOMPLETO and TIPO. The node text
    ''' follows as TITULO, and an ESTRUCTURA element wraps the children's output.
    ''' </summary>
    Friend Function GenerarXMLDirectorio(ByVal oNodo As TreeNode) As String

        Dim strResultado As String
        Dim strResuItera As String
        Dim strResuFin As String
        Dim strResultaIterac As String
        Dim i As Integer
        Dim idEstructura As Object
        Dim iTipoEstruct As TiposEstructuras
        Dim idDocumentacion, idGrupoDocumental As Object

        Try

            idEstructura = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)
            idDocumentacion = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion)
            iTipoEstruct = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdTipoEstructura))
            idGrupoDocumental = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdGrupoDocumental)
            strResuItera = "<Directorio"
            If Not idEstructura Is Nothing Then
                strResuItera &= " ID=""" & idEstructura & """ "
            End If
            If Not idDocumentacion Is Nothing Then
                strResuItera &= " IDDOCUMENTACION=""" & idDocumentacion & """ "
            End If
            ' The group value is used through late-bound IsNothing and value members of the
            ' returned object, so the attribute is written only when that object reports a value.
            If Not idGrupoDocumental Is Nothing AndAlso Not idGrupoDocumental.IsNothing Then
                strResuItera &= " IDGRUPODOCUMENTAL=""" & idGrupoDocumental.value & """ "
            End If
            ' Always written, even when empty; the delivery handlers use this client id to find
            ' the node again.
            strResuItera &= " IDFICHEROCLIENTE=""" & ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoIdCliente) & """ "
            Dim envioCompleto As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EnvioCompleto)
            If Not envioCompleto Is Nothing AndAlso CBool(envioCompleto) Then
                strResuItera = strResuItera & "ENVIOCOMPLETO=""1"""
            Else
                strResuItera = strResuItera & "ENVIOCOMPLETO=""0"""
            End If
            ' The structure type enum is written as its integer, for example TIPO="2".
            strResuItera = strResuItera & " TIPO=""" & CStr(CInt(iTipoEstruct)) & """>"

            ' The node text goes inside CDATA, so characters such as & or < in a title need no
            ' escaping.
            strResultado = "<TITULO><![CDATA[" & oNodo.Text & "]]></TITULO>"

            For i = 0 To oNodo.Nodes.Count - 1
                strResultaIterac &= m_frm.GenerarXMLEstructuras(oNodo.Nodes(i))
            Next

            ' ESTRUCTURA is added only when the children produced output; an empty directory has
            ' just its TITULO.
            If Not strResultaIterac Is Nothing AndAlso strResultaIterac <> "" Then
                strResultado &= "<ESTRUCTURA>" & strResultaIterac & "</ESTRUCTURA>"
            Else
                strResultaIterac = ""
            End If

            strResuFin = "</Directorio>"

            ' For example, ID 5, client id 11, type 2, text "Planos" and no children give
            ' <Directorio ID="5"  IDFICHEROCLIENTE="11" ENVIOCOMPLETO="0"
            ' TIPO="2"><TITULO><![CDATA[Planos]]></TITULO></Directorio>.
            GenerarXMLDirectorio = strResuItera & strResultado & strResuFin
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function

#End Region

#End Region

#Region "Constantes"

#Region " Tags "

#End Region

#Region " Nombres de Atributos "

#End Region

#End Region


End Class
