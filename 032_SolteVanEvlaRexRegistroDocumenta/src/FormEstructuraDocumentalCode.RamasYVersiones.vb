' Fills the form's treeEstructura with the branches, groupings, sections and versions held in
' m_dSetExpediente and m_frm.m_dSetTipos, and loads the content of a version or document node only
' when that node is selected. Branch, grouping, section and version nodes carry typed attributes
' such as node type, branch id, branch-type id and version id, written through
' AsignarAtributoANodo. Later steps read these attributes back through ObtenerValorAtributoEnNodo
' to decide what to load. DescargaVersionSiEsNecesario calls the branch builder again with
' explicit ids to fill a selected version node. DescargaDocSiNecesario asks the server for a
' document's structure and passes it to the insertion helpers. Each method logs unexpected errors
' remotely and rethrows them as LogSavedException, while an incoming LogSavedException is passed
' on as it is, so an error is logged once.
Imports SolteVan.EvlaRex.Seguridad.FormSeguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TipoDocumento
Imports SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumentalCode.Expediente
Imports Gui.Forms
Imports Generic.UtilityForms
Imports System.Data
Imports System.Drawing

Imports SolteVan.ComponentesDeServidor.Seguridad.UserManager
Imports SolteVan.EvlaRex.Seguridad.FormSeguridad.FormEvlaRexSeguridadCode
Imports SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Partial Public Class FormEstructuraDocumentalCode

#Region "Declaraciones/Propiedades"

#End Region

#Region "Estructura Documental"

#Region "Constantes"
#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Builds one root node per branch type listed in tipos_tp_ramas, except Instalaciones. Under
    ''' each root it adds one child per grouping row of that type, and one section node per
    ''' grouping. It then adds the Instalaciones branches as section nodes directly under the
    ''' expediente node. With every argument at 0 it builds everything and takes each version from
    ''' m_dtFechaFiltroDocTematica. With iIdRama nonzero it creates no new root: it looks up the
    ''' existing node whose EstructuraIdRama equals iIdRama and writes iIdVersion onto it.
    ''' </summary>
    Private Sub AniadirRamasAgrupacionesSeccionesDeDocumentosEnExpediente(Optional ByVal iIdTipoRama As Integer = 0, Optional ByVal iIdRama As Integer = 0, Optional ByVal iIdVersion As Integer = 0)
        Try
            Dim oNodeExp As TreeNode

            ' In historic mode the new nodes hang under whichever node is selected; otherwise they
            ' go under the tree's first root node.
            If m_frm.chkHistorico.Checked Then
                oNodeExp = m_frm.treeEstructura.SelectedNode
            Else
                oNodeExp = m_frm.treeEstructura.Nodes(0)
            End If

            Dim oTableRamas As DataTable = m_dSetExpediente.Tables("TpRamasExpedientes")
            Dim oNodo As TreeNode
            Dim oNodoRaiz As TreeNode
            Dim oNodoRama As TreeNode
            Dim oNodoSeccion As TreeNode

            Dim oRowRama As DataRow

            For Each oRowRama In m_frm.m_dSetTipos.Tables("tipos_tp_ramas").Rows
                ' And and Or do not short-circuit here, so both comparisons run for every row. An
                ' iIdTipoRama of 0 means no type filter.
                If oRowRama("id_tipo_rama") <> ComponentesDeServidor.Constantes.TiposRamas.Instalaciones And (iIdTipoRama = 0 Or oRowRama("id_tipo_rama") = iIdTipoRama) Then
                    ' Every TpRamasExpedientes row of this branch type is treated as one grouping,
                    ' and the branch name and ids are read from the first of those rows.
                    Dim oRowsAgrupaciones() As DataRow = oTableRamas.Select("id_tipo_rama=" & oRowRama("id_tipo_rama"))

                    If oRowsAgrupaciones.GetLength(0) > 0 Then
                        ' iIdRama = 0 means a fresh build, so a new root node is created.
                        ' Otherwise the branch node must already exist and only receives the
                        ' requested version id.
                        If iIdRama = 0 Then
                            oNodoRaiz = oNodeExp.Nodes.Add(oRowsAgrupaciones(0)("Nombre_rama").ToString)
                            oNodoRaiz.ForeColor = m_colorNodoDocumento
                            AsignarAtributoANodo(oNodoRaiz, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(Boolean), TipoNodo.Rama)
                            PonIconoSegunNodo(oNodoRaiz)
                            AsignarAtributoANodo(oNodoRaiz, "EstructuraIdRama", TipoAtributos.EstructuraIdRama, True, GetType(Integer), oRowsAgrupaciones(0)("id_rama"))
                            AsignarAtributoANodo(oNodoRaiz, "EstructuraIdtipoRama", TipoAtributos.EstructuraIdTipoRama, True, GetType(Integer), oRowRama("id_tipo_rama"))
                            ' When the row's id_version is DBNull, the version attribute is not
                            ' set on the node at all.
                            If oRowsAgrupaciones(0)("id_version") IsNot DBNull.Value Then
                                AsignarAtributoANodo(oNodoRaiz, "EstructuraIdVersion", TipoAtributos.EstructuraIdVersion, True, GetType(Integer), oRowsAgrupaciones(0)("id_version"))
                            End If
                        Else
                            oNodoRaiz = BuscarNodoPorAtributo(oNodeExp, TipoAtributos.EstructuraIdRama, iIdRama, False)
                            AsignarAtributoANodo(oNodoRaiz, "EstructuraIdVersion", TipoAtributos.EstructuraIdVersion, True, GetType(Integer), iIdVersion)
                        End If

                        For i As Integer = 0 To oRowsAgrupaciones.GetLength(0) - 1
                            oNodoRama = oNodoRaiz.Nodes.Add(oRowsAgrupaciones(i)("Nombre_agrupacion").ToString)
                            oNodoRama.ForeColor = m_colorNodoDocumento
                            AsignarAtributoANodo(oNodoRama, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(Boolean), TipoNodo.Agrupacion)
                            PonIconoSegunNodo(oNodoRama)
                            ' Sections are matched on grouping type alone, so section rows from
                            ' any branch in the table with the same id_tipo_agrupacion are
                            ' selected.
                            Dim oRowsSecciones() As DataRow = oTableRamas.Select("id_tipo_agrupacion=" & oRowsAgrupaciones(i)("id_tipo_agrupacion"))
                            For j As Integer = 0 To oRowsSecciones.GetLength(0) - 1
                                ' Only the first matching section row (j = 0) gets a node; further
                                ' rows of the same grouping type are looped over without effect.
                                If j = 0 Then
                                    oNodoSeccion = oNodoRama.Nodes.Add(oRowsSecciones(0)("Nombre_seccion").ToString)
                                    oNodoSeccion.ForeColor = m_colorNodoDocumento
                                    AsignarAtributoANodo(oNodoSeccion, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(Boolean), TipoNodo.Seccion)
                                    PonIconoSegunNodo(oNodoSeccion)

                                    ' An explicit iIdVersion takes precedence. A value of 0 means
                                    ' the version in force at m_dtFechaFiltroDocTematica is used
                                    ' for this row's branch, and if that also yields 0 nothing is
                                    ' downloaded for the section.
                                    Dim iCurrentIdVersion As Integer = iIdVersion
                                    If iCurrentIdVersion = 0 Then
                                        iCurrentIdVersion = ObtenerVersionVigenteDeRamaenFecha(oRowsSecciones(j)("id_rama"), m_dtFechaFiltroDocTematica)
                                    End If
                                    If iCurrentIdVersion <> 0 Then
                                        ' DescargaDocTematicoSiNecesario receives the new section
                                        ' node together with the branch, section type, grouping
                                        ' type and the version chosen above.
                                        DescargaDocTematicoSiNecesario(oNodoSeccion, oRowsSecciones(j)("id_rama"), oRowsSecciones(j)("id_tipo_seccion"), oRowsAgrupaciones(i)("id_tipo_agrupacion"), iCurrentIdVersion)
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            Next

            ' In this second pass, Instalaciones branches have no grouping level, so each one
            ' becomes a single section node directly under the expediente node.
            For Each oRowRama In oTableRamas.Rows
                ' For an Integer, iIdTipoRama = Nothing is the same test as iIdTipoRama = 0, so
                ' with no filter every Instalaciones row is taken. With a filter, the row must
                ' match both the branch type and iIdRama.
                If (oRowRama("id_tipo_rama") = ComponentesDeServidor.Constantes.TiposRamas.Instalaciones And (iIdTipoRama = Nothing Or (oRowRama("id_tipo_rama") = iIdTipoRama And oRowRama("id_rama") = iIdRama))) Then
                    If iIdRama = 0 Then
                        ' The node title comes from the first TpRamasDocumentos row for this
                        ' branch. A branch with no such row raises an exception here, which is
                        ' logged and rethrown as LogSavedException.
                        Dim oRowsDocumentos() As DataRow = m_dSetExpediente.Tables("TpRamasDocumentos").Select("id_rama=" & oRowRama("id_rama"))
                        oNodoSeccion = oNodeExp.Nodes.Add(oRowsDocumentos(0)("titulo").ToString)
                        oNodoSeccion.ForeColor = m_colorNodoDocumento
                        AsignarAtributoANodo(oNodoSeccion, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(Boolean), TipoNodo.Seccion)
                        PonIconoSegunNodo(oNodoSeccion)
                        AsignarAtributoANodo(oNodoSeccion, "EstructuraIdRama", TipoAtributos.EstructuraIdRama, True, GetType(Integer), oRowRama("id_rama"))
                        AsignarAtributoANodo(oNodoSeccion, "EstructuraIdtipoRama", TipoAtributos.EstructuraIdTipoRama, True, GetType(Integer), oRowRama("id_tipo_rama"))
                        If oRowRama("id_version") IsNot DBNull.Value Then
                            AsignarAtributoANodo(oNodoSeccion, "EstructuraIdVersion", TipoAtributos.EstructuraIdVersion, True, GetType(Integer), oRowRama("id_version"))
                        End If
                    Else
                        oNodoSeccion = BuscarNodoPorAtributo(oNodeExp, TipoAtributos.EstructuraIdRama, iIdRama, False)
                        AsignarAtributoANodo(oNodoSeccion, "EstructuraIdVersion", TipoAtributos.EstructuraIdVersion, True, GetType(Integer), iIdVersion)
                    End If

                    Dim iCurrentIdVersion As Integer = iIdVersion
                    If iCurrentIdVersion = 0 Then
                        iCurrentIdVersion = ObtenerVersionVigenteDeRamaenFecha(oRowRama("id_rama"), m_dtFechaFiltroDocTematica)
                    End If
                    If iCurrentIdVersion <> 0 Then
                        ' Instalaciones sections pass -1 as both section type and grouping type.
                        DescargaDocTematicoSiNecesario(oNodoSeccion, oRowRama("id_rama"), -1, -1, iCurrentIdVersion)
                    End If
                End If
            Next
        Catch ex As LogSavedException
            ' This exception was already logged lower down, so it is passed on without logging it
            ' a second time.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds under oNodeExp one node per distinct branch row of the expediente. Beneath each, it
    ''' lists the branch's versions whose fecha_inicial is on or before m_dtFechaFiltroDocTematica.
    ''' Version nodes get only a version id and a node type; DescargaVersionSiEsNecesario, which
    ''' works on the selected version node, fills them in later.
    ''' </summary>
    Private Sub AniadirVersionesEnExpediente(ByVal oNodeExp As TreeNode)
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim dSetTemp As New DataSet
        Try
            Dim oRow As DataRow
            Dim oRow2 As DataRow
            Dim oRowsDocumentos() As DataRow
            Dim oNodoRaiz As TreeNode
            Dim oNodoVersion As TreeNode
            ' Cogemos de m_dSetExpediente las distintas ramas del expediente.
            ' Luego, las vamos añadiendo al arbol.
            Dim dvRamas As New DataView(m_dSetExpediente.Tables("TpRamasExpedientes"))
            dvRamas.Sort = "id_tipo_rama"
            Dim dt As DataTable
            ' ToTable(True, ...) keeps one row per distinct combination of the four columns. A
            ' branch that appears with two different id_version values therefore yields two branch
            ' nodes, while rows that differ only in grouping or section collapse into one.
            dt = dvRamas.ToTable(True, "Nombre_Rama", "id_version", "id_rama", "id_tipo_rama")
            For Each oRow In dt.Rows
                ' As in the branch builder above, Instalaciones branches take their title from
                ' their first document; other branches use Nombre_rama.
                If oRow("id_tipo_rama") = ComponentesDeServidor.Constantes.TiposRamas.Instalaciones Then
                    oRowsDocumentos = m_dSetExpediente.Tables("TpRamasDocumentos").Select("id_rama=" & oRow("id_rama"))
                    oNodoRaiz = oNodeExp.Nodes.Add(oRowsDocumentos(0)("titulo").ToString)
                Else
                    oNodoRaiz = oNodeExp.Nodes.Add(oRow("Nombre_rama"))
                End If

                oNodoRaiz.ForeColor = m_colorNodoDocumento
                AsignarAtributoANodo(oNodoRaiz, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Rama)
                PonIconoSegunNodo(oNodoRaiz)
                AsignarAtributoANodo(oNodoRaiz, "EstructuraIdRama", TipoAtributos.EstructuraIdRama, True, GetType(Integer), oRow("id_rama"))
                AsignarAtributoANodo(oNodoRaiz, "EstructuraIdtipoRama", TipoAtributos.EstructuraIdTipoRama, True, GetType(Integer), oRow("id_tipo_rama"))
                oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
                ' A new Documento component is created for each branch to fetch its versions, and
                ' only Tables(0) of the result is read.
                dSetTemp = oDocumento.DameVersionesDeRama(Nothing, oRow("id_rama"), True, True, 0)
                For Each oRow2 In dSetTemp.Tables(0).Rows
                    ' A version whose fecha_inicial is later than the filter date gets no node.
                    ' One that starts on the filter date itself is kept, because the comparison is
                    ' >=.
                    If m_dtFechaFiltroDocTematica >= oRow2("fecha_inicial") Then
                        oNodoVersion = oNodoRaiz.Nodes.Add(oRow2("Nombre"))
                        ' The id is stored under TipoAtributos.IdVersion, not EstructuraIdVersion,
                        ' and IdVersion is the key DescargaVersionSiEsNecesario reads back.
                        AsignarAtributoANodo(oNodoVersion, "EstructuraIdVersion", TipoAtributos.IdVersion, True, GetType(Integer), oRow2("id_version"))
                        AsignarAtributoANodo(oNodoVersion, "Tiponodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Version)
                        PonIconoSegunNodo(oNodoVersion)
                    End If
                Next

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub



    ''' <summary>
    ''' Acts only when the selected node is a version not yet marked VersionDescargada. It rebuilds
    ''' the branch content by passing the node's branch-type, branch and version ids to the branch
    ''' builder.
    ''' </summary>
    Friend Sub DescargaVersionSiEsNecesario()
        Try
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Version AndAlso ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.VersionDescargada) = False Then
                Dim iIdTipoRama As Integer = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdTipoRama)
                Dim iIdVersion As Integer = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdVersion)
                Dim iIdRama As Integer = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdRama)

                AniadirRamasAgrupacionesSeccionesDeDocumentosEnExpediente(iIdTipoRama, iIdRama, iIdVersion)
                ' Success is judged only by the selected node having gained children. Otherwise
                ' the flag stays unset, so the next call tries again, and the user is asked to
                ' synchronise data.
                If m_frm.treeEstructura.SelectedNode.Nodes.Count > 0 Then
                    AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "VersionDescargada", TipoAtributos.VersionDescargada, True, GetType(Boolean), True)
                    m_frm.treeEstructura.SelectedNode.Expand()
                Else
                    WinMsgForm.ShowError("Datos incompletos de Versión. Sincronice datos")
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds seven status columns to dTableDocumentos in place and fills them for each document from
    ''' the rows of dTableEstados and dTableIncidencias that share its id_Documento. The columns are
    ''' added unconditionally, so a second call on the same table throws on the duplicate column
    ''' names.
    ''' </summary>
    Private Sub AnexarCamposEndTableDocumentosParaExplorador(ByVal dTableDocumentos As DataTable, ByVal dTableEstados As DataTable, ByVal dTableIncidencias As DataTable)
        Try
            '   TENGO QUE ANADIR A LA TABLA DE DOCUMENTOS UN NUEVOS CAMPOS: RETENIDO si dTableEstados tiene  un registro con  
            ' "idEstadoDocumento=7" y el idDocumento del registro de dTableDocumentos
            '   Preparado: idEstadoDocumento = 20
            Dim iIdDocumento As Integer
            dTableDocumentos.Columns.Add("Retenido", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("Preparado", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("Retirado", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("PendienteAprobadoTecnico", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("Baremado", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("DatosEconomicosIntroducidos", Type.GetType("System.Boolean"))
            dTableDocumentos.Columns.Add("Incidencias", Type.GetType("System.Int16"))

            ' Each document runs up to eight separate Select filters over dTableEstados plus one
            ' over dTableIncidencias.
            For i As Integer = 0 To dTableDocumentos.Rows.Count - 1
                iIdDocumento = dTableDocumentos.Rows(i)("id_documento")
                ' Retenido, PendienteAprobadoTecnico, Preparado, Retirado and Incidencias start at
                ' False. Baremado and DatosEconomicosIntroducidos stay DBNull unless their state
                ' is found.
                dTableDocumentos.Rows(i)("Retenido") = False
                dTableDocumentos.Rows(i)("PendienteAprobadoTecnico") = False
                dTableDocumentos.Rows(i)("Preparado") = False
                dTableDocumentos.Rows(i)("Retirado") = False
                ' Incidencias is an Int16 column, so the Boolean written here is converted to a
                ' number when assigned.
                dTableDocumentos.Rows(i)("Incidencias") = False
                ' A document with a state 9 row skips the state 7 and state 6 checks, so Retenido
                ' and PendienteAprobadoTecnico stay False for it.
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 9).GetLength(0) > 0 Then
                Else
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 8).GetLength(0) > 0 Then
                    End If
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 7).GetLength(0) > 0 Then
                        dTableDocumentos.Rows(i)("Retenido") = True
                    End If
                    If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & 6).GetLength(0) > 0 Then
                        dTableDocumentos.Rows(i)("PendienteAprobadoTecnico") = True
                    End If
                End If
                ' The four checks from here on run regardless of state 9. Each one sets its flag
                ' when any row pairs the document with the named state constant.
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & DOCUMENTO_EDITABLE).GetLength(0) > 0 Then
                    dTableDocumentos.Rows(i)("Preparado") = True
                End If
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & CARPETA_TORTAFEN).GetLength(0) > 0 Then
                    dTableDocumentos.Rows(i)("Retirado") = True
                End If
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & OTRO_DOCUMENTO_INDEX).GetLength(0) > 0 Then
                    ' The column was added as Baremado. DataRow lookup by name falls back to a
                    ' case-insensitive match, so this line sets that column.
                    dTableDocumentos.Rows(i)("baremado") = True
                End If
                If dTableEstados.Select("id_Documento=" & iIdDocumento.ToString & " And id_Estado_Documento=" & PLANO_VERIFICADO_KO_INDEX).GetLength(0) > 0 Then
                    dTableDocumentos.Rows(i)("DatosEconomicosIntroducidos") = True
                End If

                ' Open incidents are flagged only when TORNERA is False.
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    ' A document counts as having incidents when any of its dTableIncidencias rows
                    ' has NumIncidenciasAbiertas above 0.
                    If dTableIncidencias.Select("id_Documento=" & iIdDocumento.ToString & " And NumIncidenciasAbiertas>0").GetLength(0) > 0 Then
                        dTableDocumentos.Rows(i)("Incidencias") = True
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns a two-element array: element 0 holds the comma-separated id_Certificado values and
    ''' element 1 holds their count as text. Without a table it fetches the certificates from the
    ''' server for the given expediente and document. With a table it reads only that table and
    ''' makes no server call.
    ''' </summary>
    Private Function sDameCertificadosDeFirmaParaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableCertificadosDeFirma As DataTable) As String()
        Dim sIdsCertificadosDeFirma As String
        Dim iNumeroCertificados As Integer
        Dim aRes(1) As String

        Try
            If dTableCertificadosDeFirma Is Nothing Then
                Dim obCERTIFICADO As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                Dim dSetCertificados As DataSet = obCERTIFICADO.DameCertificadosDeFirmaParaDocumento(iIdExpediente, iIdDocumento)

                ' A missing dataset or table leaves the id string as Nothing and the count at 0.
                If dSetCertificados IsNot Nothing AndAlso dSetCertificados.Tables("CertificadosDeFirmaParaDocumento") IsNot Nothing Then
                    While iNumeroCertificados < dSetCertificados.Tables("CertificadosDeFirmaParaDocumento").Rows.Count
                        If iNumeroCertificados > 0 Then
                            ' A comma goes before every id except the first, so ids 12, 15 and 40
                            ' give "12,15,40" with a count of 3.
                            sIdsCertificadosDeFirma = sIdsCertificadosDeFirma + ","
                        End If

                        sIdsCertificadosDeFirma = sIdsCertificadosDeFirma & dSetCertificados.Tables("CertificadosDeFirmaParaDocumento").Rows(iNumeroCertificados)("id_Certificado")
                        iNumeroCertificados += 1
                    End While
                End If
            Else
                If dTableCertificadosDeFirma IsNot Nothing Then
                    While iNumeroCertificados < dTableCertificadosDeFirma.Rows.Count

                        If iNumeroCertificados > 0 Then
                            sIdsCertificadosDeFirma = sIdsCertificadosDeFirma + ","
                        End If

                        sIdsCertificadosDeFirma = sIdsCertificadosDeFirma & dTableCertificadosDeFirma.Rows(iNumeroCertificados)("id_Certificado")
                        iNumeroCertificados += 1
                    End While
                End If

            End If

            'VALORES DEVUELTOS
            aRes(0) = sIdsCertificadosDeFirma
            ' The Integer count is converted to String implicitly when stored in the array.
            aRes(1) = iNumeroCertificados

            Return aRes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the tree caption as the id, a hyphen and the title; for example, 345 and "Memoria"
    ''' give "345-Memoria".
    ''' </summary>
    Private Function FormatearTituloDocumentoEnArbol(ByVal iIdDocumento As Integer, ByVal sTituloDocumento As String) As String
        Try
            Return (iIdDocumento.ToString + "-" + sTituloDocumento)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Si el documento marcado no está descargado, descargar representación estructural.
    ''' </summary>
    Friend Function DescargaDocSiNecesario() As Boolean
        Dim bEnviadoTecnico As Boolean
        Dim oStopwatch As New Stopwatch
        Dim oEstr As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            Dim selectedNode As TreeNode = m_frm.treeEstructura.SelectedNode
            ' Work is done only for a Documento node not yet marked DocumentoDescargado; for any
            ' other node the function returns False at once.
            If (m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.DocumentoDescargado) = False) Then
                m_frm.Cursor = Cursors.WaitCursor
                ' The first existing child of the document node is removed before the structure is
                ' loaded.
                If selectedNode.Nodes.Count > 0 Then
                    selectedNode.Nodes.RemoveAt(0)
                End If
                Dim iIdDocumento As Integer = m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.IdDocumento)
                ' The downloaded flag is set before the server call. If a later step throws, the
                ' node stays marked and selecting it again does not retry the load.
                AsignarAtributoANodo(selectedNode, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)
                oEstr = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' Each Start and Stop pair times one stage, labelled with the text passed to Stop.
                oStopwatch.Start()
                Dim dsetEstructuraDocumento As DataSet = oEstr.DameEstructura(m_frm.m_iIdExpediente, iIdDocumento, Generic.Resources.ResourcesPool.ActualLanguage)
                oStopwatch.Stop("ESTRUCTURA DOCUMENTAL: SERVIDOR DameEstructura " & iIdDocumento)
                oStopwatch.Start()
                ' When DameEstructura returns no dataset, the signature, visa and structure steps
                ' are all skipped, but the node still counts as downloaded.
                If dsetEstructuraDocumento IsNot Nothing Then
                    AnadirInformacionDeFirmaANodoDocumento(selectedNode, iIdDocumento, dsetEstructuraDocumento.Tables("CertificadosdeFirmaParaDocumento"), m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.IdTipoTituloDocumento))
                    AnadirInformacionDeComunicacionesDeVisadoANodoDocumento(selectedNode, dsetEstructuraDocumento)
                    InsertarEstructuraEnDocumento(dsetEstructuraDocumento, selectedNode)
                End If
                oStopwatch.Stop("InsertarEstructuraEnDocumento " & iIdDocumento)
                oStopwatch.Start()
                ' Empty directories are removed only for nodes with the Visado attribute. Any
                ' error from that removal is swallowed so that loading continues.
                If ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.Visado) Then
                    Try
                        EliminarDirectoriosSinArchivos(selectedNode)
                    Catch ex As Exception

                    End Try
                End If

                ' The basic structure is created automatically only when TORNERA is
                ' set, no language change is running, the form is not in historic mode, and
                ' the node has neither EstructuraCreada nor EnvioCompleto.
                If ComponentesDeServidor.Constantes.TORNERA AndAlso Not m_bEnChangeLanguage Then
                    If (Not m_frm.bModoHistorico) Then
                        If (Not m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraCreada) AndAlso Not m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto)) Then
                            m_MenuCrearEstructuraBasica_Click()
                            m_frm.treeEstructura.EndUpdate()
                            ' During form load, this applies to a title type with exactly two
                            ' active rows (fecha_final null) in
                            ' Tipos_Documentos_Grupos_Documentales and no presentation mode. In
                            ' that case the return value becomes True when the file-manager panel
                            ' is hidden and False when it is shown.
                            If m_bFormLoad AndAlso m_frm.m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select("fecha_final is null and id_tipo_documento=" & m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.IdTipoTituloDocumento)).Length = 2 AndAlso m_frm.ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.ModadalidadPresentacion) Is DBNull.Value Then
                                bEnviadoTecnico = Not m_frm.PanelGestorArchivos.Visible
                            End If

                        End If
                    End If
                End If

                ' Child nodes are expanded through ExpandirNodos unless the document is marked
                ' EnvioCompleto; the document node itself is expanded in both cases.
                If Not ObtenerValorAtributoEnNodo(selectedNode, TipoAtributos.EnvioCompleto) Then
                    ExpandirNodos(selectedNode)
                End If

                selectedNode.Expand()
                oStopwatch.Stop("Final " & iIdDocumento)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The reference to the server component is dropped whether or not an error occurred.
            oEstr = Nothing
        End Try
        ' The result is False unless the load-time condition above set it.
        Return bEnviadoTecnico
    End Function

#End Region

End Class
