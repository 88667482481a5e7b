' Builds the document tree of the documentary structure form: folder nodes, document nodes under
' each folder, and the attributes those nodes carry. AniadirDocumentosACarpeta adds one node per
' document row and fills it through AnadirInformaciondeDocumentoANodoDocumento, which copies row
' columns and derives state flags from the state, incidence and physical-documentation tables.
' Other methods add signature, agent and visa-communication data to an existing document node.
' DameEstadoDocumentoEnNodo reads the stored flags back to pick a localized state text, so it
' depends on the filling method having run first. Every method passes a LogSavedException through
' unchanged and turns any other exception into a remote log entry plus a new LogSavedException.
' ComponentesDeServidor.Constantes.TORNERA decides whether some attributes are stored and which
' texts are returned.
Imports SolteVan.ComponentesDeServidor
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports Syncfusion.Grid
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Resources
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormEstructuraDocumentalCode

#Region "Atributos"


#End Region 'Atributos

#Region "Metodos"

    ''' <summary>
    ''' Turns the attributes stored on a document node into one state id, then into a text from
    ''' ResourcesPool. Visado is stored only when a Visado state row, a fecha_visado value or an
    ''' Entregado row exists, so here it can be Nothing and is tested before it is used as a
    ''' Boolean.
    ''' </summary>
    Private Function DameEstadoDocumentoEnNodo(ByVal TNode As TreeNode) As String

        Try


            Dim IdEstado As Integer
            ' Visado is read twice. The first read rules out Nothing, and AndAlso keeps the
            ' Boolean conversion from running on it. Example: Visado True, Retirado False and
            ' PreparadoParaRetirar True give IdEstado 23 and "TextPreparado".
            If Not ObtenerValorAtributoEnNodo(TNode, TipoAtributos.Visado) Is Nothing AndAlso ObtenerValorAtributoEnNodo(TNode, TipoAtributos.Visado) Then
                'ya visado
                'menu con opciones de quitar, etc
                IdEstado = 3 'aprobado tecnico
                ' AnadirInformaciondeDocumentoANodoDocumento assigns Retirado and
                ' PreparadoParaRetirar True or False for every document, so these reads have no
                ' Nothing test. Retirado is checked first and wins. With neither flag set,
                ' IdEstado stays 3.
                If ObtenerValorAtributoEnNodo(TNode, TipoAtributos.Retirado) Then
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        IdEstado = DOCUMENTO_RETIRADO_INDEX 'de momento esta retirado
                    Else
                        IdEstado = DOCUMENTO_RETIRADO_INDEX 'de momento retirado
                    End If
                ElseIf ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PreparadoParaRetirar) Then
                    IdEstado = 23
                End If
            Else
                ' Not visado: enviocompleto, which is always copied from the document row, chooses
                ' between the closed-send ids (24, 26 or DOCUMENTO_NO_EDITABLE) and the open-send
                ' ids (2 or DOCUMENTO_EDITABLE).
                Dim oEnvioCompleto As Object = ObtenerValorAtributoEnNodo(TNode, TipoAtributos.enviocompleto)
                If Not oEnvioCompleto Is Nothing AndAlso oEnvioCompleto Then
                    ' PendienteModificacionTecnica is tested first, so it gives 24 even when
                    ' TORNERA and PendienteAprobadoTecnico would otherwise give 26.
                    If (ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PendienteModificacionTecnica)) Then
                        IdEstado = 24

                    ElseIf (ComponentesDeServidor.Constantes.TORNERA And (ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PendienteAprobadoTecnico))) Then
                        ' The And below is not short-circuit, so PendienteAprobadoTecnico and
                        ' IdObjetoUnicoWorkflow are read even when TORNERA is False.
                        IdEstado = 26

                    ElseIf ((ComponentesDeServidor.Constantes.TORNERA _
                                And Not ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PendienteAprobadoTecnico) _
                                And Not ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PendienteModificacionTecnica)) _
                            And ObtenerValorAtributoEnNodo(TNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0) Then
                        'Dos casos;
                        IdEstado = 26

                    Else
                        ' Reached when TORNERA is False, or when it is True with
                        ' PendienteAprobadoTecnico unset and IdObjetoUnicoWorkflow not above 0. In
                        ' TORNERA mode, a closed send with workflow id 0 therefore shows
                        ' "TextPreparadoTorneRa".
                        IdEstado = DOCUMENTO_NO_EDITABLE
                    End If
                Else
                    'de momento no visado
                    'menu con opciones de quitar, y de pasar a envio abierto
                    If ObtenerValorAtributoEnNodo(TNode, TipoAtributos.PendienteModificacionTecnica) Then
                        IdEstado = 2 '2 es lo mismo que PendienteModificacionesTecnicas
                    Else
                        IdEstado = DOCUMENTO_EDITABLE
                    End If
                End If
            End If

            ' The same IdEstado can give a different text per mode, because TORNERA is
            ' read again for 21, 2, 26 and 3.
            Select Case IdEstado
                Case DOCUMENTO_EDITABLE
                    Return Generic.Resources.ResourcesPool.GetString("TextEnvioAbierto")
                Case DOCUMENTO_NO_EDITABLE
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        Return Generic.Resources.ResourcesPool.GetString("TextPreparadoTorneRa")
                    Else
                        Return Generic.Resources.ResourcesPool.GetString("TextPendienteAprobadoTecnico")
                    End If
                Case 2
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        Return Generic.Resources.ResourcesPool.GetString("TextPendenteModificacionTecnicaEnvioAbierto")
                    Else
                        Return Generic.Resources.ResourcesPool.GetString("TextPendienteModificacionesTecnicas")
                    End If
                Case DOCUMENTO_RETENIDO_ENVIO_CERRADO
                    Return Generic.Resources.ResourcesPool.GetString("TextPendenteModificacionTecnicaPreparadoTorneRa")
                Case DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        Return Generic.Resources.ResourcesPool.GetString("TextEnviadoTorneRa")
                    Else
                        Return Generic.Resources.ResourcesPool.GetString("TextPendienteAprobadoTecnicoRet")
                    End If
                Case 23
                    Return Generic.Resources.ResourcesPool.GetString("TextPreparado")
                ' Here the text is assigned to the function name instead of returned, so TORNERA
                ' can replace it. Leaving the Select then returns the assigned value. Example:
                ' visado, not retirado, not prepared, TORNERA True gives
                ' "TextAprobadoTecnicoPendienteRetirar".
                Case 3
                    DameEstadoDocumentoEnNodo = Generic.Resources.ResourcesPool.GetString("TextAprobadoTecnico")
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        DameEstadoDocumentoEnNodo = Generic.Resources.ResourcesPool.GetString("TextAprobadoTecnicoPendienteRetirar")
                    End If
                Case 25
                    Return Generic.Resources.ResourcesPool.GetString("TextRetirado")
                ' This Case has no body, so for it the function's return value stays unassigned
                ' and the caller gets Nothing, as with any id that matches no Case.
                Case CARPETA_TORTAFEN
            End Select

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' The new LogSavedException is built without the caught exception as inner exception,
            ' so callers cannot inspect the original type or message.
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns the new folder node through the function name, after it has received
    ''' TipoNodo.Carpeta, its IdCarpeta and its icon.
    ''' </summary>
    Private Function AniadirCarpeta(ByVal oNodeRaiz As TreeNode, ByVal iIdCarpeta As Integer, ByVal sDescripcionCarpeta As String) As TreeNode

        Try
            ' Nodes.Add attaches the node to oNodeRaiz before any attribute is set. If an
            ' attribute call fails, the node stays in the tree without them.
            AniadirCarpeta = oNodeRaiz.Nodes.Add(sDescripcionCarpeta)

            AsignarAtributoANodo(AniadirCarpeta, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo),
                                  TipoNodo.Carpeta)
            AsignarAtributoANodo(AniadirCarpeta, "IdCarpeta", TipoAtributos.IdCarpeta, True, GetType(Int32), iIdCarpeta)
            PonIconoSegunNodo(AniadirCarpeta)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Adds one node per document of folder iIdCarpeta and fills each from the shared state,
    ''' incidence and physical-documentation tables. If no row matches the folder id, the loop does
    ''' not run and the folder gets no document children.
    ''' </summary>
    Private Sub AniadirDocumentosACarpeta(ByVal oNodeCarpeta As TreeNode, ByVal iIdCarpeta As Integer,
                                          ByVal dTableDocumentos As DataTable, ByVal dTableEstados As DataTable,
                                          ByVal dTableIncidencias As DataTable,
                                          ByVal dtableDocumentacionFisica As DataTable)

        Try

            Dim dViewDocumentos As New DataView(dTableDocumentos)
            ' Filtering and sorting work on a DataView, so dTableDocumentos itself stays
            ' unfiltered and can be reused for the next folder.
            dViewDocumentos.RowFilter = "id_carpeta = " & Generic.Databases.Database.QueryLiteral.FromNumber(iIdCarpeta)
            ' Sorting by id_Documento makes sibling document nodes appear in ascending id order.
            dViewDocumentos.Sort = ("id_Documento")

            Dim iIdDocumento As Integer

            Dim oNodeTmp As TreeNode
            Dim oNodeTmp1 As TreeNode
            Dim i As Integer
            For i = 0 To dViewDocumentos.Count - 1
                ' The id is converted implicitly to Integer. That value keys every Select on the
                ' state, incidence and physical-documentation tables.
                iIdDocumento = (dViewDocumentos(i)("id_documento"))

                ' The visible caption comes from FormatearTituloDocumentoEnArbol. The raw title is
                ' stored separately as EstructuraTitulo.
                oNodeTmp = oNodeCarpeta.Nodes.Add(FormatearTituloDocumentoEnArbol(dViewDocumentos(i)("id_documento"), dViewDocumentos(i)("titulo")))
                oNodeTmp.ForeColor = m_colorNodoDocumento

                'Se actualizan los atributos asociado al documento:

                AnadirInformaciondeDocumentoANodoDocumento(oNodeTmp, iIdDocumento, dViewDocumentos(i), dTableEstados, dTableIncidencias, dtableDocumentacionFisica)

                'Se crea un nodo dummy para que los nodos que tienen hijos muestren el +
                'posteriormente se hara un collapse de todos los nodos para evitar el problema de scroll de los treenodes:
                oNodeTmp1 = New TreeNode("")
                oNodeTmp.Nodes.Add(oNodeTmp1)
                oNodeTmp.Collapse()

                'se asigna icono y color de letra

                Generic.ServiceComponents.Stopwatch.StartGlobal()
                ' The global stopwatch around this call times only PonIconoSegunNodo, under the
                ' label "nodo", once per document. The icon is set after the attribute fill and
                ' the dummy child.
                PonIconoSegunNodo(oNodeTmp)
                Generic.ServiceComponents.Stopwatch.StopGlobal("nodo")

            Next

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Stores on a document node the attributes other methods read back. Some are copied from the
    ''' row, some are derived from dTableEstados rows for this id, and the rest are the incidence
    ''' and physical-documentation flags, defaults and new-model obra data. Order matters where a
    ''' default is written first and overwritten later (DocumentoNuevoModelo, Tooltip).
    ''' </summary>
    Private Sub AnadirInformaciondeDocumentoANodoDocumento(ByVal oNodeTmp As TreeNode, ByVal iIdDocumento As Integer, ByVal dRowViewDocumentos As DataRowView, ByVal dTableEstados As DataTable, ByVal dTableIncidencias As DataTable, ByVal dTableDocumentacionFisica As DataTable)

        Try
            'Se actualizan los atributos asociado al documento:
            AsignarAtributoANodo(oNodeTmp, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo),
                                 TipoNodo.Documento)
            AsignarAtributoANodo(oNodeTmp, "EstructuraIdTitulo", TipoAtributos.EstructuraTitulo, False, GetType(String),
                                 dRowViewDocumentos("titulo"))
            AsignarAtributoANodo(oNodeTmp, "IdDocumento", TipoAtributos.IdDocumento, True, GetType(Int32), iIdDocumento)
            AsignarAtributoANodo(oNodeTmp, "Formato", TipoAtributos.Formato, True, GetType(Integer),
                                 dRowViewDocumentos("id_tratamiento_formato"))
            AsignarAtributoANodo(oNodeTmp, "IdTipoRama", TipoAtributos.IdTipoRama, True, GetType(Integer),
                                 dRowViewDocumentos("id_tipo_rama"))
            AsignarAtributoANodo(oNodeTmp, "IdTipoDocumentoTitulo", TipoAtributos.IdTipoTituloDocumento, True,
                                 GetType(Integer), dRowViewDocumentos("id_tipo_documento_Titulo"))
            AsignarAtributoANodo(oNodeTmp, "IdDelegacionTramite", TipoAtributos.IdDelegacionTramite, True, GetType(Int32),
                                 dRowViewDocumentos("id_delegacion_tramite"))
            AsignarAtributoANodo(oNodeTmp, "FechaEntrada", TipoAtributos.FechaEntrada, True, GetType(String),
                                 dRowViewDocumentos("fecha_entrada"))
            AsignarAtributoANodo(oNodeTmp, "FechaVisado", TipoAtributos.FechaVisado, True, GetType(String),
                                 dRowViewDocumentos("fecha_visado"))
            AsignarAtributoANodo(oNodeTmp, "TipoTrabajo", TipoAtributos.TipoTrabajo, True, GetType(Integer),
                                dRowViewDocumentos("id_tipo_trabajo"))
            AsignarAtributoANodo(oNodeTmp, "id_visado_tramite", TipoAtributos.IdVisadoTramite, True, GetType(Integer),
                            dRowViewDocumentos("id_visado_tramite"))
            AsignarAtributoANodo(oNodeTmp, "DocumentoDeModicacionesDeDocumentacionPreviaVisada",
                                 TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada, True, GetType(Integer),
                                 Isnull(dRowViewDocumentos("Modificaciones"), "0"))
            ' enviocompleto is stored as it comes from the row. When it is true, the node also
            ' gets a ForeColor attribute with m_colorNodoEnvioCompleto, besides the
            ' m_colorNodoDocumento set by the caller.
            AsignarAtributoANodo(oNodeTmp, "EnvioCompleto", TipoAtributos.enviocompleto, True, GetType(Boolean),
                                  dRowViewDocumentos("enviocompleto"))
            If dRowViewDocumentos("enviocompleto") Then
                'color nodo enviocompleto/visado
                AsignarAtributoANodo(oNodeTmp, "forecolor", TipoAtributos.ForeColor, True, GetType(Color()), m_colorNodoEnvioCompleto)
            End If
            AsignarAtributoANodo(oNodeTmp, "Id_Expediente", TipoAtributos.IdObjetoUnicoWorkflow, True, GetType(Boolean), dRowViewDocumentos("Id_Objeto_Unico_Workflow"))

            ' En_Revision is stored only outside TORNERA mode. In TORNERA mode this method leaves
            ' it unassigned.
            If Not ComponentesDeServidor.Constantes.TORNERA Then


                AsignarAtributoANodo(oNodeTmp, "En_Revision", TipoAtributos.EnRevision, True, GetType(Boolean),
                                     dRowViewDocumentos("En_Revision"))
            End If
            'Estado de documento:
            If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Visado).GetLength(0) > 0 OrElse Not dRowViewDocumentos("fecha_visado") Is DBNull.Value Then
                AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.Visado, True, GetType(Boolean), True)
            Else
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Entregado).GetLength(0) > 0 Then
                    AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.Visado, True, GetType(Boolean), False)
                End If
                ' The two pending flags are set only in this not-visado branch and only to True. A
                ' visado document never gets them from here, and DameEstadoDocumentoEnNodo reads
                ' them only for non-visado nodes.
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteModificacionTecnica).GetLength(0) > 0 Then
                    AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.PendienteModificacionTecnica, True, GetType(Boolean), True)
                End If
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteAprobadoTecnico).GetLength(0) > 0 Then
                    AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.PendienteAprobadoTecnico, True, GetType(Boolean), True)
                End If
            End If
            'Baremado y datos economicos
            If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & OTRO_DOCUMENTO_INDEX).GetLength(0) > 0 Then
                AsignarAtributoANodo(oNodeTmp, "Baremado", TipoAtributos.Baremado, True, GetType(Boolean), True)
            End If
            If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & PLANO_VERIFICADO_KO_INDEX).GetLength(0) > 0 Then
                AsignarAtributoANodo(oNodeTmp, "Baremado", TipoAtributos.DatosEconomicosIntroducidos, True, GetType(Boolean), True)
            End If

            ' PreparadoParaRetirar and Retirado are always written, True or False. This lets
            ' DameEstadoDocumentoEnNodo read them without a Nothing test.
            If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & DOCUMENTO_EDITABLE).GetLength(0) > 0 Then
                AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.PreparadoParaRetirar, True, GetType(Boolean), True)
            Else
                AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.PreparadoParaRetirar, True, GetType(Boolean), False)
            End If

            If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado).GetLength(0) > 0 Then
                AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.Retirado, True, GetType(Boolean), True)

            Else
                AsignarAtributoANodo(oNodeTmp, "Visado", TipoAtributos.Retirado, True, GetType(Boolean), False)
            End If


            ' Incidencias is always written. It is True when any row for this document has
            ' NumIncidenciasAbiertas above 0.
            If dTableIncidencias.Select("id_Documento=" & iIdDocumento.ToString & " And NumIncidenciasAbiertas>0").GetLength(0) > 0 Then 'no hace falta que coincida estado=100
                AsignarAtributoANodo(oNodeTmp, "Incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), True)
            Else
                AsignarAtributoANodo(oNodeTmp, "Incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), False)
            End If

            ' Outside TORNERA mode, a Nothing table counts as no physical documentation, and any
            ' row whose Doc equals the document id gives True. In TORNERA mode the attribute is
            ' not written here.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If Not dTableDocumentacionFisica Is Nothing AndAlso dTableDocumentacionFisica.Select("Doc = " & iIdDocumento.ToString).GetLength(0) > 0 Then
                    AsignarAtributoANodo(oNodeTmp, "DocumentacionFisica", TipoAtributos.DocumentacionFisica, False, GetType(Boolean), True)
                Else
                    AsignarAtributoANodo(oNodeTmp, "DocumentacionFisica", TipoAtributos.DocumentacionFisica, False, GetType(Boolean), False)
                End If
            End If

            ' Descargado, Tooltip and DocumentoNuevoModelo get defaults before the obra block.
            ' Rows without a positive id_tipo_grupo_obra keep False and an empty tooltip.
            AsignarAtributoANodo(oNodeTmp, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)
            AsignarAtributoANodo(oNodeTmp, "Tooltip", TipoAtributos.Tooltip, False, GetType(String), "")

            'Para obras nuevo modelo: mostramos el id_tipo_grupo_obra que nos ha mandado el documento
            AsignarAtributoANodo(oNodeTmp, "IdGrupoObra", TipoAtributos.DocumentoNuevoModelo, False, GetType(Boolean), False)

            'id_doc_encomenda
            AsignarAtributoANodo(oNodeTmp, "IdDocEncomenda", TipoAtributos.IdDocEncomenda, True, GetType(Integer),
                                 dRowViewDocumentos("id_doc_encomenda"))

            AsignarAtributoANodo(oNodeTmp, "ModalidadPresentacion", TipoAtributos.ModadalidadPresentacion, True, GetType(Integer),
                                 dRowViewDocumentos("modalidad_presentacion"))


            ' The column check lets document tables without id_tipo_grupo_obra skip the block.
            ' AndAlso rules out Nothing and DBNull before the > 0 comparison runs. Example: 0 or
            ' DBNull keeps the defaults set above.
            If dRowViewDocumentos.DataView.Table.Columns.Contains("id_tipo_grupo_obra") Then
                If dRowViewDocumentos("id_tipo_grupo_obra") IsNot Nothing _
                AndAlso dRowViewDocumentos("id_tipo_grupo_obra") IsNot DBNull.Value _
                AndAlso dRowViewDocumentos("id_tipo_grupo_obra") > 0 Then
                    'mostramos el concepto de obra.
                    AsignarAtributoANodo(oNodeTmp, "IdGrupoObra", TipoAtributos.DocumentoNuevoModelo, True, GetType(Boolean), True)
                    AsignarAtributoANodo(oNodeTmp, "IdTipoTramiteMunicipal", TipoAtributos.IdTipoTramiteMunicipal, True, GetType(Int32), dRowViewDocumentos("id_tipo_autorizacion_municipal"))
                    ' Both attributes in this block use the label "IdTipoTramiteMunicipal".
                    ' TipologiaTrabajo holds what DameTipoEncomenda returns for the obra group and
                    ' the municipal authorization type.
                    AsignarAtributoANodo(oNodeTmp, "IdTipoTramiteMunicipal", TipoAtributos.TipologiaTrabajo, True, GetType(String), DameTipoEncomenda(dRowViewDocumentos("id_tipo_grupo_obra"), dRowViewDocumentos("id_tipo_autorizacion_municipal")))

                    ' Looks up the title type's row in the current ResourcesPool language in
                    ' m_frm.m_dSetTipos. With no matching row or no definicion column, the empty
                    ' default tooltip stays.
                    Dim dRowsTipo As DataRow() = m_frm.m_dSetTipos.Tables("tipos_documentos_titulos_idiomas").Select("id_tipo_documento_titulo=" & dRowViewDocumentos("id_tipo_documento_Titulo").ToString & " And id_idioma=" & CInt(ResourcesPool.ActualLanguage))
                    If dRowsTipo.GetLength(0) > 0 Then
                        If m_frm.m_dSetTipos.Tables("tipos_documentos_titulos_idiomas").Columns.Contains("definicion") Then

                            AsignarAtributoANodo(oNodeTmp, "Tooltip", TipoAtributos.Tooltip, False, GetType(String), dRowsTipo(0)("Definicion"))
                        End If
                    End If
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' sDameCertificadosDeFirmaParaDocumento returns an array. Element 0 goes to
    ''' IdCertificadosDeFirmaTotales and element 1 to NumerodeCertificadosdeFirmaTotales, each only
    ''' when not empty. Agent signature data is then added for the same document using
    ''' m_frm.m_iIdExpediente.
    ''' </summary>
    Private Sub AnadirInformacionDeFirmaANodoDocumento(ByVal oNodeTmp As TreeNode, ByVal iIdDocumento As Integer, ByVal dTableCertificadosDeFirmaParaDocumento As DataTable, ByVal iIdTipoDocumentoTitulo As Integer)


        Dim dViewCertificados As DataView
        Dim dViewFirmantes As DataView
        Dim dViewEncargantes As DataView

        Try
            'Se actualizan los atributos asociado al documento:
            Dim aCertificados As String()
            Dim aRegCertificados As DataRow()
            Dim i As Integer

            aCertificados = sDameCertificadosDeFirmaParaDocumento(m_frm.m_iIdExpediente, iIdDocumento, dTableCertificadosDeFirmaParaDocumento)
            If aCertificados(0) <> "" Then
                AsignarAtributoANodo(oNodeTmp, "CertificadosDeFirmaTotales", TipoAtributos.IdCertificadosDeFirmaTotales,
                                     False, GetType(String), aCertificados(0))
            End If
            'Añado numero certificados de firma totales para autorizaciones municipales
            If aCertificados(1) <> "" Then
                AsignarAtributoANodo(oNodeTmp, "NumeroCertificadosDeFirmaTotales",
                                     TipoAtributos.NumerodeCertificadosdeFirmaTotales,
                                     False, GetType(String), aCertificados(1))
            End If

            AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(oNodeTmp, m_frm.m_iIdExpediente, iIdDocumento,
                                                               iIdTipoDocumentoTitulo)


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dViewCertificados = Nothing
            dViewFirmantes = Nothing
            dViewEncargantes = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' TieneComunicacionVisado becomes 1 when ObservacionesDocumento has rows and -1 when it is
    ''' empty. A missing dataset or table leaves it unassigned. Attributes here go through
    ''' m_frm.AsignarAtributoANodo, and ActualizarItemsMenuCtxt runs after every call that does not
    ''' throw, even when dSetObservaciones is Nothing.
    ''' </summary>
    Private Sub AnadirInformacionDeComunicacionesDeVisadoANodoDocumento(ByVal oNodeTmp As TreeNode,
                                                        ByVal dSetObservaciones As DataSet)
        ''le paso los datasets de las observaciones para no volver a llamar a la bd
        Dim dtObservacionesDocumento As DataTable
        Dim dtObservacionesDocumentoVisadoUrgente As DataTable
        Dim iId_observacion_visadourgente As Integer
        Try

            'Mensajes/observaciones acerca de envio completo:
            If Not dSetObservaciones Is Nothing AndAlso Not dSetObservaciones.Tables("ObservacionesDocumento") Is Nothing Then
                'The observation tags
                dtObservacionesDocumento = dSetObservaciones.Tables("ObservacionesDocumento")
                m_frm.AsignarAtributoANodo(oNodeTmp, "TieneComunicacionVisado",
                                           TipoAtributos.TieneComunicacionVisado, False, GetType(Integer),
                                           IIf(dtObservacionesDocumento.Rows.Count > 0, 1, -1))
            End If

            ' TieneVisadoUrgente holds the id_observacion of the first row, or 0 when the table is
            ' empty. Example: rows with ids 40 and 41 give 40.
            If Not dSetObservaciones Is Nothing AndAlso Not dSetObservaciones.Tables("ObservacionesDocumentoVisadourgente") Is Nothing Then
                dtObservacionesDocumentoVisadoUrgente = dSetObservaciones.Tables("ObservacionesDocumentoVisadourgente")
                If dtObservacionesDocumentoVisadoUrgente.Rows.Count > 0 Then
                    iId_observacion_visadourgente = dtObservacionesDocumentoVisadoUrgente.Rows(0).Item("id_observacion")
                End If
                m_frm.AsignarAtributoANodo(oNodeTmp, "TieneVisadourgente", TipoAtributos.TieneVisadoUrgente,
                                           False, GetType(Integer),
                                           IIf(dtObservacionesDocumentoVisadoUrgente.Rows.Count > 0,
                                               iId_observacion_visadourgente, 0))
            End If

            'actualizamos queries si las hubiera!
            ActualizarItemsMenuCtxt()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    'Tan solo añadimos la información de firma acerca de agentes y suscriptores (no se añade info acerca de certificados):
    Private Sub AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(ByVal oNodeTmp As TreeNode,
                                                                   ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoTituloDocumento As Integer)

        ' ToTable copies the filtered rows into new tables. The DataSet stored on the node
        ' therefore holds only this document's agents, separate from m_dSetExpediente's tables.
        Dim dSetAgentesEnDocumento As New DataSet
        Dim dViewColegiados, dViewEncargantes, dViewProfesionales As DataView
        Dim aIdColegiadosEnDocumento As String()
        Dim aIdArqTecnicosEnDocumento As ArrayList
        Dim aColegiadosFirmantes As ArrayList

        Try
            'Colegiados:
            dViewColegiados = New DataView(m_dSetExpediente.Tables("Colegiados"))

            ' Example: document 57 gives the filter "id_documento=57" on Colegiados. The same
            ' filter is then used on Profesionales and Encargantes.
            dViewColegiados.RowFilter = "id_documento=" & iIdDocumento.ToString

            dSetAgentesEnDocumento.Tables.Add(dViewColegiados.ToTable)

            'Profesionales:
            dViewProfesionales = New DataView(m_dSetExpediente.Tables("Profesionales"))

            dViewProfesionales.RowFilter = "id_documento=" & iIdDocumento.ToString

            dSetAgentesEnDocumento.Tables.Add(dViewProfesionales.ToTable)


            'Se actualizan los atributos asociado al documento:

            aIdColegiadosEnDocumento = sDameColegiadosEnDocumentoQueFirman(m_frm.m_iIdExpediente, iIdDocumento,
                                                                           dSetAgentesEnDocumento)
            ' As with certificates, element 0 holds the signing colegiados and element 1 their
            ' count, and each is stored only when not empty.
            If aIdColegiadosEnDocumento(0) <> "" Then
                AsignarAtributoANodo(oNodeTmp, "ColegiadosConFirmaEnDocumento", TipoAtributos.IdColegiadosConFirmaEnDocumento,
                                     False, GetType(String), aIdColegiadosEnDocumento(0))
            End If

            If aIdColegiadosEnDocumento(1) <> "" Then
                AsignarAtributoANodo(oNodeTmp, "NumeroColegiadosConFirmaEnDocumento",
                                     TipoAtributos.NumerodeColegiadosConFirmaEnDocumento,
                                     False, GetType(String), aIdColegiadosEnDocumento(1))
            End If

            ''ahora le paso los entidadescolegiado
            aColegiadosFirmantes = New ArrayList()
            ' GetColegiadosFirmantes and sDameColegiadosEnDocumentoQueFirman see only the
            ' Colegiados and Profesionales copies, because Encargantes is added to the DataSet
            ' later.
            aColegiadosFirmantes = GetColegiadosFirmantes(m_frm.m_iIdExpediente, iIdDocumento, dSetAgentesEnDocumento)
            AsignarAtributoANodo(oNodeTmp, "EntidadesColegiadosFirmantes", TipoAtributos.EntidadesColegiadosFirmantes,
                                 True, GetType(ArrayList), aColegiadosFirmantes)


            'Obtenemos la informacion de los Arquitectos Tecnicos (Solo en CERTIF TERM OBRAS)
            If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoTituloDocumento) Then
                'Si es Colegiado (Arquitecto Tecnico)
                aIdArqTecnicosEnDocumento = New ArrayList()
                ' Runs only for title types that CompruebaEsDocumentoTipoCertificadoFinalObra
                ' accepts. Other documents get no NifsArqTecnicosFirmantes attribute from here.
                aIdArqTecnicosEnDocumento = GetArqTecnicosFirmantes(m_frm.m_iIdExpediente, iIdDocumento, dSetAgentesEnDocumento)
                AsignarAtributoANodo(oNodeTmp, "EntidadesArqTecnicosFirmantes", TipoAtributos.NifsArqTecnicosFirmantes,
                                     True, GetType(ArrayList), aIdArqTecnicosEnDocumento)
            End If

            'Encargantes:
            dViewEncargantes = New DataView(m_dSetExpediente.Tables("Encargantes"))

            dViewEncargantes.RowFilter = "id_documento=" & iIdDocumento.ToString

            ' Encargantes is added last, so AgentesDocumento holds all three tables while the
            ' signer lookups above worked on two.
            dSetAgentesEnDocumento.Tables.Add(dViewEncargantes.ToTable)

            'AsignarAttr "Firmantes" estara formado por el DataList de colegiados, profesionales y suscriptores>encargantes que firman
            AsignarAtributoANodo(oNodeTmp, "AgentesDocumento", TipoAtributos.AgentesDocumento, False,
                                 GetType(DataSet), dSetAgentesEnDocumento)


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block clears only local references. The attributes assigned above keep
            ' the values they were given.
            dViewColegiados = Nothing
            dViewEncargantes = Nothing
            dViewProfesionales = Nothing
            dSetAgentesEnDocumento = Nothing
            aIdArqTecnicosEnDocumento = Nothing
            aColegiadosFirmantes = Nothing
        End Try



    End Sub

#End Region 'Metodos

End Class
