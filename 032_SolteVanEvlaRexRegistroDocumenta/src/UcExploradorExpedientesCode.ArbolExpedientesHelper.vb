' Builds the document levels of a WinForms TreeView of expedientes. Each node carries its data as
' attributes, written by AsignarAtributoANodo and read back by ObtenerValorAtributoEnNodo.
' InsertarDocumentosEnNodo turns each row of a documents table into a document node under a given
' parent, copying ids, types and state flags into it. DescargaInfoDocSiNecesario later reads those
' attributes back from a document node and hands them to InsertarDocumentoInfoEnNodo, which adds
' the section children; a document's sections are therefore built only when that method runs on
' it, not when the list is loaded. The TORNERA constant decides whether the notices and
' documentation sections, and the DocumentacionNumero attribute they rely on, exist. Unexpected
' exceptions are logged remotely and rethrown as LogSavedException, while an incoming
' LogSavedException passes through, so one error is logged once.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases.AccessLayer.Interfaces
Imports Generic.Databases.AccessLayer
Imports Generic.Security.Interfaces
Imports Generic.Security.Objects
Imports System.Data.SqlClient
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Gui.Forms
Imports SolteVan
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Windows
Imports Generic.Resources
Imports System.Data
Imports Syncfusion.Windows.Forms.Grid
Imports System.Text
Imports SolteVan.EvlaRex.Utilities
Imports Gui.Forms.FormUtils
Imports System.Drawing.Color
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Utilidades
Imports SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
Imports SolteVan.ComponentesDeServidor.Workflows2

Partial Class UcExploradorExpedientesCode


#Region "Declaraciones"
#End Region


#Region "ArbolExpedientes Helper"
    ''' <summary>
    ''' Adds the sections of a document node at most once. The node qualifies only when its TipoNodo
    ''' is Documento, its DocumentoDescargado flag is False and its IdDocumento is above zero. Any
    ''' other node, including section nodes and documents with id 0, is left untouched and is not
    ''' expanded.
    ''' </summary>
    Private Sub DescargaInfoDocSiNecesario(tNode As TreeNode)
        Try
            With tNode
                If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo) = TipoNodo.Documento AndAlso _
                              ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentoDescargado) = False AndAlso ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento) > 0 Then

                    ' The flag is set before any section is added, so a second call on the same
                    ' node finds it True and adds nothing. Without it, every call would append
                    ' another full set of sections.
                    AsignarAtributoANodo(tNode, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)

                    Dim iIdExpediente As Integer = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente))
                    Dim iIdDocumento As Integer = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento))
                    Dim iFormato As TiposFormatos = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Formato), TiposFormatos)
                    Dim iIdTipoTrabajo As TiposTrabajos = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdTipoTrabajo), TiposTrabajos)
                    ' -99 stands for a document with no title type. It is used when the attribute
                    ' holds DBNull, as it does when the source row's id_tipo_documento_Titulo was
                    ' null.
                    Dim iIdTipoTitulo As Integer = -99
                    If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value = False Then iIdTipoTitulo = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdTipoDocumentoTitulo)
                    Dim iEnvioCompleto As Byte = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EnvioCompleto), Byte)
                    Dim iExpedientecodigo As String = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ExpedienteCodigo), String)
                    Dim iDelegacionTramite As Integer = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDelegacionTramite))

                    ' A date that cannot be put into a DateTime, such as DBNull from a null
                    ' fecha_entrada, falls back to Date.MinValue instead of aborting the whole
                    ' section build.
                    Dim dtFechaEntrada As DateTime
                    Try
                        dtFechaEntrada = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.FechaEntrada)
                    Catch ex As Exception
                        dtFechaEntrada = Date.MinValue
                    End Try
                    Dim bVisado As Boolean = CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado))
                    Dim iIdObjetoUnicoWorkflow As Integer = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow))

                    ' Only the values read above reach the sections; the document's state flags
                    ' such as Retirado or Baremado stay on the document node. Incidencias and
                    ' DocumentacionNumero are read from tNode inside the callee.
                    InsertarDocumentoInfoEnNodo(tNode, iIdExpediente, iIdDocumento, iExpedientecodigo, iFormato, iIdTipoTrabajo, iIdTipoTitulo, iDelegacionTramite, dtFechaEntrada, bVisado, iIdObjetoUnicoWorkflow)


                    ' Expandir el doc
                    tNode.Expand()
                End If
            End With

        Catch ex As LogSavedException
            ' A LogSavedException was already logged further down, so it is passed up without
            ' another remote log entry.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the remote log first and then replaced by a
            ' LogSavedException, which callers treat as an already-logged error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Adds the section nodes under a document node in a fixed order: technical data, economic
    ''' concepts, incidents, notices, documentation and files. Each section stores its own copy of
    ''' the document's ids and types, so these values can be read from the section node without
    ''' going to its parent. Notices and documentation exist only outside TORNERA.
    ''' </summary>
    Private Sub InsertarDocumentoInfoEnNodo(tNode As TreeNode, iIdExpediente As Integer, iIdDocumento As Integer, sCodExp As String, iFormato As TiposFormatos, iIdTipoTrabajo As Integer, iIdTipoDocumentoTitulo As Integer, iIdDelegacionTramite As Integer, dtFechaEntrada As DateTime, bVisado As Boolean, iIdObjetoUnicoWorkflow As Integer)
        Try
            With tNode
                ' 1) Datos técnicos
                Dim tNodoAux As TreeNode
                ' Sections appear among the children in the order of these Add calls, so inserting
                ' a new section in between changes the position of the later ones.
                tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextDatosTecnicos"))
                tNodoAux.ForeColor = m_oColorLabelsMenu
                Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.DatosTecnicos)
                Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), iIdDelegacionTramite)
                Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)
                Call AsignarAtributoANodo(tNodoAux, "FechaEntrada", TipoAtributos.FechaEntrada, False, GetType(DateTime), dtFechaEntrada)
                ' Visado is stored only on this technical data section; none of the other sections
                ' gets a Visado attribute.
                Call AsignarAtributoANodo(tNodoAux, "Visado", TipoAtributos.Visado, False, GetType(Boolean), bVisado)
                Call AsignarAtributoANodo(tNodoAux, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, False, GetType(Integer), iIdObjetoUnicoWorkflow)

                PonIconoSegunNodo(tNodoAux)

                ' 2) Conceptos Económicos
                tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextConceptosEconomicos"))
                tNodoAux.ForeColor = m_oColorLabelsMenu
                Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.DatosEconomicos)
                Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(Integer), sCodExp)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), iIdDelegacionTramite)
                Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)
                Call AsignarAtributoANodo(tNodoAux, "FechaEntrada", TipoAtributos.FechaEntrada, False, GetType(DateTime), dtFechaEntrada)
                Call AsignarAtributoANodo(tNodoAux, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, False, GetType(Integer), iIdObjetoUnicoWorkflow)

                PonIconoSegunNodo(tNodoAux)

                ' 3) Incidencias
                tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextIncidencias"))
                Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Incidencias)
                Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Boolean), iIdDelegacionTramite)
                Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)
                Call AsignarAtributoANodo(tNodoAux, "FechaEntrada", TipoAtributos.FechaEntrada, False, GetType(DateTime), dtFechaEntrada)
                Call AsignarAtributoANodo(tNodoAux, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, False, GetType(Integer), iIdObjetoUnicoWorkflow)
                ' The colour comes from the document node tNode, not from the new section, using
                ' the Incidencias value stored by InsertarDocumentosEnNodo. For example, 2
                ' incidents make this label red, and 0 gives the menu colour.
                If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Incidencias) > 0 Then
                    tNodoAux.ForeColor = System.Drawing.Color.Red
                Else
                    tNodoAux.ForeColor = m_oColorLabelsMenu
                End If

                PonIconoSegunNodo(tNodoAux)

                ' 4) Avisos
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' Skipped under TORNERA, so in that mode the document has no notices section.
                    tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextAvisos"))
                    tNodoAux.ForeColor = m_oColorLabelsMenu
                    Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Avisos)
                    Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                    Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                    Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), iIdDelegacionTramite)
                    Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)
                    Call AsignarAtributoANodo(tNodoAux, "FechaEntrada", TipoAtributos.FechaEntrada, False, GetType(DateTime), dtFechaEntrada)
                    Call AsignarAtributoANodo(tNodoAux, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, False, GetType(Integer), iIdObjetoUnicoWorkflow)

                    PonIconoSegunNodo(tNodoAux)
                End If

                ' Documentation section, also only outside TORNERA. Unlike the first four
                ' sections, it and the files section store no FechaEntrada or
                ' IdObjetoUnicoWorkflow.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextDocumentacion"))
                    Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documentacion)
                    Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                    Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                    Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                    Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), iIdDelegacionTramite)
                    Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)

                    PonIconoSegunNodo(tNodoAux)
                    ' The count is the document node's DocumentacionNumero, which
                    ' InsertarDocumentosEnNodo stores only outside TORNERA, the same condition as
                    ' this branch. A failure while reading or formatting it is swallowed, so the
                    ' section keeps whatever text and colour it had reached and the files section
                    ' is still added.
                    Try
                        ' Compared as text against "0". A count of 3 turns the label into "<label>
                        ' (3)" in red, while 0 keeps the plain resource label in the menu colour.
                        If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentacionNumero) = "0" Then
                            tNodoAux.Text &= " (" & ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentacionNumero) & ")"
                            tNodoAux.ForeColor = Color.Red
                        Else
                            ' Rewrites the same resource text the node was added with, so the
                            ' label carries no count suffix.
                            tNodoAux.Text = ResourcesPool.GetString("TextDocumentacion")
                            tNodoAux.ForeColor = m_oColorLabelsMenu
                        End If

                    Catch ex As Exception

                    End Try

                End If

                ' 5) Archivos
                tNodoAux = .Nodes.Add(ResourcesPool.GetString("TextEstructuraDocumentalArchivos"))
                ' Files section, added in every mode as the last child. Like documentation, it
                ' stores no date, Visado or workflow id.
                tNodoAux.ForeColor = m_oColorLabelsMenu
                Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.EstructuraDocumentalArchivos)
                Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), iIdDocumento)
                Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Boolean), iIdTipoTrabajo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Boolean), iIdTipoDocumentoTitulo)
                Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), iIdDelegacionTramite)
                Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Boolean), iFormato)

                PonIconoSegunNodo(tNodoAux)
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Same logging rule as in DescargaInfoDocSiNecesario. A failure midway leaves the
            ' sections already added in the tree.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Adds one document node per row of dTableDocs under oNodo, with no section children yet.
    ''' DescargaInfoDocSiNecesario adds those later, relying on the TipoNodo Documento and
    ''' IdDocumento set here. Every column read below must exist; a missing one raises an exception
    ''' that is logged and rethrown as LogSavedException, leaving the rows already added in the
    ''' tree. An empty table adds nothing.
    ''' </summary>
    Private Sub InsertarDocumentosEnNodo(sCodExp As String, dTableDocs As DataTable, oNodo As TreeNode)
        Try

            ' Tratamiento especial (ocultación) para documentos renunciados o desestimados
            If Not ComponentesDeServidor.Constantes.TORNERA Then Utilidades.CompruebaSiMostrarDocumentosAnulados(dTableDocs)
            ' Outside TORNERA the table has been through
            ' CompruebaSiMostrarDocumentosAnulados before any row is read. Under TORNERA
            ' it is used as received.
            Dim dRowDoc As DataRow, tNodoAux As TreeNode, sText As String

            ' Rows are read in table order, so the document nodes appear in the order the table
            ' delivers them.
            For Each dRowDoc In dTableDocs.Rows
                ' The label is the id, a dash and the title; id 57 with title "Plano" gives "57 -
                ' Plano".
                sText = dRowDoc.Item("id_documento").ToString & " - " & dRowDoc.Item("titulo")

                tNodoAux = oNodo.Nodes.Add(sText)

                Call AsignarAtributoANodo(tNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)
                Call AsignarAtributoANodo(tNodoAux, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), dRowDoc.Item("id_documento"))
                Call AsignarAtributoANodo(tNodoAux, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), dRowDoc.Item("id_expediente"))
                Call AsignarAtributoANodo(tNodoAux, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
                ' Combined code of expediente and document; expediente "EX-12" and document 57
                ' give "EX-12,57".
                Call AsignarAtributoANodo(tNodoAux, "DocumentoCodigo", TipoAtributos.DocumentoCodigo, False, GetType(String), sCodExp & "," & dRowDoc.Item("id_documento"))
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Integer), dRowDoc.Item("id_tipo_trabajo"))
                Call AsignarAtributoANodo(tNodoAux, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Integer), dRowDoc.Item("id_tipo_documento_Titulo"))
                Call AsignarAtributoANodo(tNodoAux, "Formato", TipoAtributos.Formato, False, GetType(Integer), dRowDoc.Item("id_tratamiento_formato"))
                Call AsignarAtributoANodo(tNodoAux, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), dRowDoc.Item("enviocompleto"))
                Call AsignarAtributoANodo(tNodoAux, "PendienteModificacionTecnica", TipoAtributos.PendienteModificacionTecnica, False, GetType(Boolean), dRowDoc.Item("retenido"))
                Call AsignarAtributoANodo(tNodoAux, "Retirado", TipoAtributos.Retirado, False, GetType(Boolean), dRowDoc.Item("retirado"))
                Call AsignarAtributoANodo(tNodoAux, "PreparadoParaRetirar", TipoAtributos.PreparadoParaRetirar, False, GetType(Boolean), dRowDoc.Item("preparado"))
                Call AsignarAtributoANodo(tNodoAux, "PendienteAprobadoTecnico", TipoAtributos.PendienteAprobadoTecnico, False, GetType(Boolean), dRowDoc.Item("pendienteaprobadotecnico"))
                Call AsignarAtributoANodo(tNodoAux, "Baremado", TipoAtributos.Baremado, False, GetType(Boolean), dRowDoc.Item("baremado"))
                Call AsignarAtributoANodo(tNodoAux, "DatosEconomicosIntroducidos", TipoAtributos.DatosEconomicosIntroducidos, False, GetType(Boolean), dRowDoc.Item("DatosEconomicosIntroducidos"))
                Call AsignarAtributoANodo(tNodoAux, "IdTipoDelegacionTramite", TipoAtributos.IdDelegacionTramite, False, GetType(Integer), dRowDoc.Item("id_delegacion_tramite"))
                Call AsignarAtributoANodo(tNodoAux, "FechaEntrada", TipoAtributos.FechaEntrada, False, GetType(DateTime), dRowDoc.Item("fecha_entrada"))
                Call AsignarAtributoANodo(tNodoAux, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, False, GetType(Integer), dRowDoc.Item("id_objeto_unico_workflow"))


                ' Visado depends only on whether fecha_visado is filled: any date gives True, and
                ' a null gives False.
                If dRowDoc.Item("fecha_visado") Is DBNull.Value = False Then
                    Call AsignarAtributoANodo(tNodoAux, "Visado", TipoAtributos.Visado, False, GetType(Boolean), True)
                Else

                    Call AsignarAtributoANodo(tNodoAux, "Visado", TipoAtributos.Visado, False, GetType(Boolean), False)
                End If
                Call AsignarAtributoANodo(tNodoAux, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), dRowDoc.Item("incidencias"))
                ' Stored only outside TORNERA, which is the same condition under which
                ' the documentation section that reads it is created.
                If Not ComponentesDeServidor.Constantes.TORNERA Then Call AsignarAtributoANodo(tNodoAux, "DocumentacionNumero", TipoAtributos.DocumentacionNumero, False, GetType(Boolean), dRowDoc.Item("DocumentacionNumero"))

                ' AndAlso stops at a null incidencias, so DBNull is never compared with 0. A null
                ' or 0 paints the document black, and any positive count paints it red.
                If Not dRowDoc.Item("incidencias") Is DBNull.Value AndAlso dRowDoc.Item("incidencias") > 0 Then
                    tNodoAux.ForeColor = System.Drawing.Color.Red
                Else
                    tNodoAux.ForeColor = System.Drawing.Color.Black
                End If

                PonIconoSegunNodo(tNodoAux)
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
