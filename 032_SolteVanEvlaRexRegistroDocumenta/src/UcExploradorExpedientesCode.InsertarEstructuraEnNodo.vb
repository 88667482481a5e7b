' Builds the expedient explorer trees from DataSets. InsertarEstructuraEnNodo fills a TreeNode
' with the current rows of the "EstructuraDocumental" table, reading the parent id from the node's
' own EstructuraIdEstructura attribute and calling itself for each new node, so the whole
' hierarchy loads from one DataSet. At the top level it first adds a delivery ("Entrega") node.
' InsertarArchivosEnNodoDocumentacion adds one gray leaf per documentation file, and
' PintarNodoDeSolapaActual selects, highlights and reveals a node in whichever tree matches the
' form's mode. The first two log unexpected errors and rethrow them as LogSavedException; the
' third shows them to the user.
Imports System.Drawing
Imports System.Reflection.Assembly
Imports System.Windows.Forms.DialogResult

Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental.Archivos
Imports SolteVan.EvlaRex.Seguridad

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports SolteVan.EvlaRex.RegistroDocumental.Calidad.Expedientes
Imports SolteVan.ComponentesDeServidor.InformesEImpresion

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.InformesEImpresion

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Generic.Resources

Imports Generic.Security
Imports Gui.Forms

Partial Public Class UcExploradorExpedientesCode


    'Cargar la estructura en el nodo correspondiente del expediente

    Private Sub InsertarEstructuraEnNodo(ByVal sExp As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetEstructura As DataSet, ByVal oNodo As TreeNode)

        Dim oFilaV As DataView
        Dim oFilaAV As DataView
        Dim sCadena As String
        Dim iI As Integer
        Dim iJ As Integer
        Dim iTipo As UcExploradorExpedientes.TipoNodo
        Dim dataRow As DataRowView
        Dim oAV As DataRowView
        Dim oId As Object
        Dim oNodoNuevo As TreeNode
        Dim bEsLaPrimeraVez As Boolean
        Dim bNombreCadenaDocumentosEntrega As String
        Dim sFecha As String

        Dim iTipoFirma As Integer
        Dim sIdsCertificados As String
        Dim dView As DataView

        Dim oEstatus As TiposEstadoVerificado
        Try

            ' The parent filter comes from the node's EstructuraIdEstructura attribute. A node
            ' without it (the expedient root) gets "id_estructura_padre is null" and marks the
            ' top-level pass. Otherwise a node with id 57 gets "id_estructura_padre = 57".
            ' Recursive calls rely on that attribute being set before they run.
            sCadena = "id_estructura_padre"
            oId = Me.ObtenerValorAtributoEnNodo(oNodo, UcExploradorExpedientes.TipoAtributos.EstructuraIdEstructura)
            If oId Is Nothing Then
                sCadena &= " is null"
                bEsLaPrimeraVez = True
            Else
                sCadena &= " = " & CInt(oId)
                bEsLaPrimeraVez = False
            End If

            oFilaV = New DataView(dSetEstructura.Tables("EstructuraDocumental"))
            oFilaV.RowFilter = sCadena

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''   CARGO DE DOCUMENTOS DE ENTREGA RETENIDOS    ''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If bEsLaPrimeraVez Then
                ' LIKE with no wildcard works as an equality test on titulo. When a root row
                ' titled exactly ENTREGA exists, the filter stays as is and
                ' bNombreCadenaDocumentosEntrega stays Nothing, so the node below takes the
                ' ENTREGA_DOCUMENTO_RETENIDO caption.
                oFilaV.RowFilter = "id_estructura_padre is null AND titulo LIKE 'ENTREGA'"
                If oFilaV.Count = 0 Then
                    oFilaV.RowFilter = "id_estructura_padre is null"
                    If oFilaV.Count > 0 AndAlso Not oFilaV(0).Item("titulo") Is DBNull.Value Then

                        bNombreCadenaDocumentosEntrega = CStr(oFilaV(0).Item("titulo"))
                        ' Picks the greatest root titulo by ordinal string comparison. For
                        ' equal-length digit titles this is the latest timestamp, e.g.
                        ' "20230105..." beats "20221231...".
                        For iI = 0 To oFilaV.Count - 1
                            sFecha = CStr(oFilaV(iI).Item("titulo"))
                            If sFecha > bNombreCadenaDocumentosEntrega Then
                                bNombreCadenaDocumentosEntrega = CStr(oFilaV(iI).Item("titulo"))
                            End If
                        Next

                        ' Quotes are doubled to escape them in the filter literal. The filter no
                        ' longer restricts the parent, so every row with that title is listed
                        ' below, at any depth.
                        oFilaV.RowFilter = "titulo LIKE '" & bNombreCadenaDocumentosEntrega.Replace("'", "''") & "'"
                    End If
                End If

                'Si hay directorios de entrega, los cargo, aunque no tengas archvios actuales


                If Not bNombreCadenaDocumentosEntrega Is Nothing And IsNumeric(bNombreCadenaDocumentosEntrega) Then

                    ' A numeric title is split at fixed offsets into a date-like caption: offsets
                    ' 0, 4, 6 and 8 give "yyyy-MM-dd-HH", and the last two pairs come from the
                    ' FICHERO_INDEX and OTRO_DOCUMENTO_INDEX positions. The title must be long
                    ' enough for every Substring, or an exception is logged and rethrown.
                    oNodoNuevo = oNodo.Nodes.Add(bNombreCadenaDocumentosEntrega.Substring(0, 4) & "-" & bNombreCadenaDocumentosEntrega.Substring(4, 2) & "-" & bNombreCadenaDocumentosEntrega.Substring(6, 2) & "-" & bNombreCadenaDocumentosEntrega.Substring(8, 2) & ":" & bNombreCadenaDocumentosEntrega.Substring(FICHERO_INDEX, 2) & ":" & bNombreCadenaDocumentosEntrega.Substring(OTRO_DOCUMENTO_INDEX, 2))
                Else
                    bNombreCadenaDocumentosEntrega = ENTREGA_DOCUMENTO_RETENIDO
                    oNodoNuevo = oNodo.Nodes.Add(bNombreCadenaDocumentosEntrega)

                End If

                ' These attributes mark the node as a delivery node for this expedient and
                ' document. They also store the caption source, so later code can read back which
                ' delivery it represents.
                Me.AsignarAtributoANodo(oNodoNuevo, "TipoNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, GetType(String), UcExploradorExpedientes.TipoNodo.Entrega)
                Me.AsignarAtributoANodo(oNodoNuevo, "Expediente", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, GetType(String), sExp)
                Me.AsignarAtributoANodo(oNodoNuevo, "IdExpediente", UcExploradorExpedientes.TipoAtributos.IdExpediente, False, GetType(String), iIdExpediente)
                Me.AsignarAtributoANodo(oNodoNuevo, "IdDocumento", UcExploradorExpedientes.TipoAtributos.IdDocumento, False, GetType(String), iIdDocumento)
                Me.AsignarAtributoANodo(oNodoNuevo, "Entrega", UcExploradorExpedientes.TipoAtributos.Entrega, False, GetType(String), bNombreCadenaDocumentosEntrega)
                If Not (oNodoNuevo Is Nothing) Then Call PonIconoSegunNodo(oNodoNuevo)

            End If

            ''''''''''''''''''''''''''''''''''''''
            ''      FIN DOCUMENTOS ENTREGA     ''''
            '''''''''''''''''''''''''''''''''''''''
            For iI = 0 To oFilaV.Count - 1
                dataRow = oFilaV(iI)


                ' Only rows with no fecha_final, i.e. current structure entries, get a node; ended
                ' rows are skipped entirely along with their subtree.
                If dataRow("fecha_final") Is DBNull.Value Then

                    oNodoNuevo = oNodo.Nodes.Add(dataRow("titulo"))

                    ' Maps the stored structure type to a tree node type. Fichero and Archivo both
                    ' become Archivo nodes. A type that matches no case leaves iTipo with its
                    ' value from an earlier row.
                    Select Case dataRow("id_tipo_estructura")
                        Case TiposEstructuras.Directorio
                            iTipo = UcExploradorExpedientes.TipoNodo.Directorio
                            oNodoNuevo.ForeColor = Color.Black

                        Case TiposEstructuras.Directorio
                            iTipo = UcExploradorExpedientes.TipoNodo.Directorio
                            oNodoNuevo.ForeColor = Color.Black


                        Case TiposEstructuras.Fichero
                            iTipo = UcExploradorExpedientes.TipoNodo.Archivo
                            oNodoNuevo.ForeColor = Color.Black

                        Case TiposEstructuras.Archivo
                            iTipo = UcExploradorExpedientes.TipoNodo.Archivo
                            oNodoNuevo.ForeColor = Color.Black

                    End Select
                    If m_bActivartraza Then
                        AsignarAtributoANodo(oNodoNuevo, "IdGrupoDocumental", UcExploradorExpedientes.TipoAtributos.GrupoDocumentalId, False, GetType(Integer), dataRow("id_grupo_documental"))

                    End If


                    AsignarAtributoANodo(oNodoNuevo, "IdDocumentacion", UcExploradorExpedientes.TipoAtributos.Retirado, False, GetType(Integer), dataRow("id_documentacion"))

                    AsignarAtributoANodo(oNodoNuevo, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, GetType(UcExploradorExpedientes.TipoNodo), iTipo)
                    AsignarAtributoANodo(oNodoNuevo, "Expediente", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, GetType(String), sExp)
                    ' envio_completo is converted implicitly to Integer, so a DBNull here raises
                    ' an exception. A value of 1 overrides the black foreground with gray.
                    Dim iEnvioCompleto As Integer = dataRow("envio_completo")
                    AsignarAtributoANodo(oNodoNuevo, "EnvioCompleto", UcExploradorExpedientes.TipoAtributos.EnvioCompleto, True, GetType(Integer), CInt(iEnvioCompleto))
                    If iEnvioCompleto = 1 Then
                        oNodoNuevo.ForeColor = Color.Gray

                    End If
                    If iTipo = UcExploradorExpedientes.TipoNodo.Archivo Then

                        'Adjuntamos los atributos de archivo
                        oFilaAV = New DataView(dSetEstructura.Tables("Archivos"))
                        ' Files are versioned by fecha_final: only the open row for this structure
                        ' id is used. If several are open, the first in view order wins. If none
                        ' is open, the file node gets no file attributes beyond SubirAServidor.
                        oFilaAV.RowFilter = "id_estructura = " & dataRow("id_estructura") & " AND fecha_final IS NULL"
                        If oFilaAV.Count > 0 Then
                            oAV = oFilaAV(0)

                            AsignarAtributoANodo(oNodoNuevo, "TipoArchivo", UcExploradorExpedientes.TipoAtributos.ArchivoTipo, False, GetType(Integer), oAV("id_tipo_archivo"))
                            AsignarAtributoANodo(oNodoNuevo, "IdArchivo", UcExploradorExpedientes.TipoAtributos.ArchivoIdArchivo, False, GetType(Integer), oAV("id_archivo"))
                            AsignarAtributoANodo(oNodoNuevo, "ArchivoEstatusInformatico", UcExploradorExpedientes.TipoAtributos.ArchivoEstatusInformatico, False, GetType(TiposEstadosInformaticos), oAV("id_estado_informatico"))
                            If Not IsDBNull(oAV("id_elemento_firmado")) Then
                                AsignarAtributoANodo(oNodoNuevo, "ArchivoIdElementoFirmado", UcExploradorExpedientes.TipoAtributos.ArchivoIdElementoFirmado, False, GetType(Integer), oAV("id_elemento_firmado"))

                                ' Collects the ids of the current signing certificates for the
                                ' signed element into a comma list, e.g. rows 12 and 15 give
                                ' "12,15". The attribute is added only when at least one
                                ' certificate matches.
                                dView = New DataView(dSetEstructura.Tables("CertificadosDeFirmaActuales"))
                                dView.RowFilter = "idelementofirmado = " & oAV("id_elemento_firmado")

                                sIdsCertificados = ""
                                For iJ = 0 To dView.Count - 1
                                    If iJ > 0 Then
                                        sIdsCertificados &= ","
                                    End If
                                    sIdsCertificados &= dView.Item(iJ).Item("id_Certificado")
                                Next
                                If sIdsCertificados <> "" Then
                                    AsignarAtributoANodo(oNodoNuevo, "CertificadosDeFirmaActuales", UcExploradorExpedientes.TipoAtributos.IdCertificadosDeFirmaActuales, False, GetType(String), sIdsCertificados)

                                End If
                            End If
                            ' A null verification status is stored as 0 so the attribute always
                            ' holds a TiposEstadoVerificado value.
                            If oAV("id_estatus_verificado") Is DBNull.Value Then
                                oEstatus = 0
                            Else
                                oEstatus = CInt(oAV("id_estatus_verificado"))
                            End If

                            AsignarAtributoANodo(oNodoNuevo, "ArchivoEstatusVerificado", UcExploradorExpedientes.TipoAtributos.ArchivoEstatusVerificado, False, GetType(TiposEstadoVerificado), oEstatus)


                            AsignarAtributoANodo(oNodoNuevo, "ArchivoEntrada", UcExploradorExpedientes.TipoAtributos.ArchivoEntrada, False, GetType(Integer), oAV("id_entrada_archivo"))

                            ' A null path is stored as an empty string. Otherwise the
                            ' ComponentesDeServidor.Constantes.TORNERA flag chooses between the
                            ' "ruta" column and the "rutaacceso" column.
                            If oAV("ruta") Is DBNull.Value Then
                                AsignarAtributoANodo(oNodoNuevo, "ArchivoRutaServidor", UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor, False, GetType(String), "")
                            Else
                                'Si no es estudio, es tortafen
                                'En estudio se trabaja con las rutas del servidor
                                If ComponentesDeServidor.Constantes.TORNERA Then
                                    AsignarAtributoANodo(oNodoNuevo, "ArchivoRutaServidor", UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor, False, GetType(String), oAV("ruta"))
                                Else
                                    AsignarAtributoANodo(oNodoNuevo, "ArchivoRutaServidor", UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor, False, GetType(String), oAV("rutaacceso"))
                                End If
                            End If
                        End If

                        ' Every file node starts with SubirAServidor False. It is set regardless
                        ' of whether a current file row was found.
                        AsignarAtributoANodo(oNodoNuevo, "SubirAServidor", UcExploradorExpedientes.TipoAtributos.ArchivoSubirAServidor, False, GetType(Boolean), False)
                    End If
                    ' Setting EstructuraIdEstructura here is what lets the recursive call below
                    ' find this node's children. It must come before that call.
                    AsignarAtributoANodo(oNodoNuevo, "IdEstructura", UcExploradorExpedientes.TipoAtributos.EstructuraIdEstructura, False, GetType(Integer), dataRow("id_estructura"))
                    AsignarAtributoANodo(oNodoNuevo, "IdTipoEstructura", UcExploradorExpedientes.TipoAtributos.EstructuraIdTipoEstructura, False, GetType(TiposEstructuras), dataRow("id_tipo_estructura"))
                    If Not dataRow("id_documentacion") Is DBNull.Value Then


                        AsignarAtributoANodo(oNodoNuevo, "IdDocumentacion", UcExploradorExpedientes.TipoAtributos.EstructuraIdDocumentacion, True, GetType(Integer), dataRow("id_documentacion"))


                    End If


                    If Not dataRow("id_grupo_documental") Is DBNull.Value Then
                    End If

                    ' Depth-first recursion: the call returns only after the whole subtree under
                    ' this row is built. With a structure cycle in the data, it would never stop.
                    Call Me.InsertarEstructuraEnNodo(sExp, iIdExpediente, iIdDocumento, dSetEstructura, oNodoNuevo)


                    ' On the top-level pass, the root row's own node is taken out of oNodo and its
                    ' children are re-added under oNodo. This hides the root folder level in the
                    ' tree.
                    If bEsLaPrimeraVez Then

                        oNodo.Nodes.Remove(oNodoNuevo)

                        For iJ = 0 To oNodoNuevo.Nodes.Count - 1
                            oNodo.Nodes.Add(oNodoNuevo.Nodes(iJ))
                        Next

                    End If

                End If
                ' This runs for every row in the view, so for a skipped row with fecha_final set
                ' it re-applies the icon of the last node created.
                If Not (oNodoNuevo Is Nothing) Then Call PonIconoSegunNodo(oNodoNuevo)
            Next


        Catch ex As LogSavedException
            ' An exception that was already logged is passed up unchanged, so each error is logged
            ' only once.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged remotely and replaced with a LogSavedException, which
            ' callers can treat as already reported.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub InsertarArchivosEnNodoDocumentacion(ByVal sExp As String, ByVal iIdDocumento As Integer, ByVal dSetDocumentacion As DataSet, ByVal oNodo As TreeNode)

        Dim oNodoNuevo As TreeNode
        Dim oRow As DataRow
        Dim sNombre As String
        Try
            ' Every row of "DocumentacionArchivos" becomes a child of oNodo; nothing is filtered,
            ' so the DataSet must hold only this documentation's files.
            For Each oRow In dSetDocumentacion.Tables("DocumentacionArchivos").Rows

                oNodoNuevo = New TreeNode
                ' The caption is only the file-name part of "ruta", while the full path goes into
                ' ArchivoRutaServidor below.
                sNombre = IOUtils.GetFileNameFromPath(oRow.Item("ruta"))
                oNodoNuevo.Text = sNombre
                AsignarAtributoANodo(oNodoNuevo, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, GetType(UcExploradorExpedientes.TipoNodo), UcExploradorExpedientes.TipoNodo.ArchivoDocumentacion)
                ' The attribute name "TipoDeNodo" is repeated here and below. The value types
                ' differ and are given by the TipoAtributos argument: file name, server path,
                ' expedient code and document id.
                AsignarAtributoANodo(oNodoNuevo, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.DocumentacionArchivoNombre, False, GetType(String), sNombre)

                AsignarAtributoANodo(oNodoNuevo, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.ArchivoRutaServidor, False, GetType(String), oRow.Item("ruta"))


                AsignarAtributoANodo(oNodoNuevo, "CodigoExpediente", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, GetType(String), sExp)
                AsignarAtributoANodo(oNodoNuevo, "idDocumento", UcExploradorExpedientes.TipoAtributos.IdDocumento, False, GetType(String), iIdDocumento)
                oNodo.Nodes.Add(oNodoNuevo)
                ' Documentation files are always shown gray, and the icon is chosen after the type
                ' attribute is set.
                oNodoNuevo.ForeColor = Color.Gray
                Call PonIconoSegunNodo(oNodoNuevo)
            Next

        Catch ex As LogSavedException
            ' Same logging contract as above: already-logged errors pass through, others are
            ' logged once and wrapped.
            Throw ex
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub PintarNodoDeSolapaActual(ByVal tNode As TreeNode)
        Dim oEx As LogSavedException
        Dim oErr As Exception
        Try

            ' The form's mode chooses the tree: TreeView in Expedientes mode, TreeViewDocs
            ' otherwise. Both branches carry out the same steps.
            If (m_frm.Modo = UcExploradorExpedientes.TiposModo.Expedientes) Then
                ' m_blanzarevento is False while the node is selected and highlighted. It is set
                ' back to True only when every step succeeds; after an exception it stays False.
                m_frm.m_blanzarevento = False
                CType(m_frm.TreeView, System.Windows.Forms.TreeView).SelectedNode = tNode
                CType(m_frm.TreeView, System.Windows.Forms.TreeView).SelectedNode.BackColor = Color.LightGray
                ' Besides the gray background, the node gets a Foco attribute of True, so the
                ' focus can be found from the node's data as well as from its color.
                Call AsignarAtributoANodo(tNode, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), True)
                CType(m_frm.TreeView, System.Windows.Forms.TreeView).SelectedNode.EnsureVisible()
                ' EndUpdate lets the tree repaint again after any BeginUpdate in effect, so the
                ' new selection and color become visible.
                CType(m_frm.TreeView, System.Windows.Forms.TreeView).EndUpdate()
                m_frm.m_blanzarevento = True
            Else
                m_frm.m_blanzarevento = False
                CType(m_frm.TreeViewDocs, System.Windows.Forms.TreeView).SelectedNode = tNode
                CType(m_frm.TreeViewDocs, System.Windows.Forms.TreeView).SelectedNode.BackColor = Color.LightGray
                Call AsignarAtributoANodo(tNode, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), True)
                CType(m_frm.TreeViewDocs, System.Windows.Forms.TreeView).SelectedNode.EnsureVisible()
                CType(m_frm.TreeViewDocs, System.Windows.Forms.TreeView).EndUpdate()
                m_frm.m_blanzarevento = True
            End If
        Catch ex As LogSavedException
            oEx = ex
            ' Errors are not rethrown here. A LogSavedException shows its own message, while any
            ' other exception is logged first and then shown as the default error text.
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            oErr = ex
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
