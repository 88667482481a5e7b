' Builds and refreshes the document nodes of the expediente tree and loads their child content on
' demand. Each document's data is copied from DataSet rows into node attributes with
' AsignarAtributoANodo. PonIconoSegunNodo then runs on the finished node. The
' Descarga...SiNecesario methods read the node's ids from its attributes and check a per-node
' "already loaded" flag. They set that flag, fetch data from a server-side gestor and hand the
' result to an Insertar... helper that adds the child nodes. Every method logs unexpected
' exceptions remotely and rethrows them as LogSavedException, while an incoming LogSavedException
' passes straight through, so one error is logged only once.
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.DBUtility
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports System.Windows.Forms
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Syncfusion.Styles
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica


Partial Public Class UcExploradorExpedientesCode
  Inherits System.Windows.Forms.UserControl

#Region "Declaraciones Imagenes"

#End Region

#Region "Propiedades"

  ''' <summary>
  ''' Adds one child node under oNodo for each row of the "documento" table and returns the last
  ''' node created. If that table has no rows, the loop never assigns oNodoNuevoDoc, so the function
  ''' returns Nothing and oNodo is left unchanged.
  ''' </summary>
  Private Function InsertarDocumentoEnNodo(ByVal sCodExp As String, ByVal dsetDocumentos As DataSet,
                                          ByVal oNodo As TreeNode) As TreeNode
    Try
      Dim oNodoNuevoDoc As TreeNode
      For Each oRow As DataRow In dsetDocumentos.Tables("documento").Rows
        ' The node caption joins the id and the title, so id_doc 152 with titulo "Memoria" is
        ' shown as "152 - Memoria".
        Dim tituloDoc As String = oRow("id_doc").ToString() & " - " & oRow("titulo")
        oNodoNuevoDoc = oNodo.Nodes.Add(tituloDoc)
        AsignarAtributoANodo(oNodoNuevoDoc, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)
        AsignarAtributoANodo(oNodoNuevoDoc, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), oRow("id_doc"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), oRow("id_exp"))
        AsignarAtributoANodo(oNodoNuevoDoc, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
        ' The document key is the expediente code plus the document id, separated by a comma. For
        ' example, sCodExp "E-100" with id_doc 152 gives "E-100,152".
        AsignarAtributoANodo(oNodoNuevoDoc, "DocumentoCodigo", TipoAtributos.DocumentoCodigo, False, GetType(String), sCodExp & "," & oRow("id_doc"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Integer), oRow("id_tipo_trabajo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Integer), oRow("id_tipo_documento_Titulo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "Formato", TipoAtributos.Formato, False, GetType(Integer), oRow("id_tratamiento_formato"))
        AsignarAtributoANodo(oNodoNuevoDoc, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), oRow("envio_completo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "PendienteModificacionTecnica", TipoAtributos.PendienteModificacionTecnica, False, GetType(Boolean), oRow("Documento_Pendiente_Modificacion"))
        AsignarAtributoANodo(oNodoNuevoDoc, "Baremado", TipoAtributos.Baremado, False, GetType(Boolean), oRow("Documento_Baremado"))
        AsignarAtributoANodo(oNodoNuevoDoc, "DatosEconomicosIntroducidos", TipoAtributos.DatosEconomicosIntroducidos, False, GetType(Boolean), oRow("Documento_Datos_Economicos_Confirmados"))
        AsignarAtributoANodo(oNodoNuevoDoc, "FechaEntrada", TipoAtributos.FechaEntrada, True, GetType(String), oRow("fecha_entrada"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdObjetoUnicoWorkflow", TipoAtributos.IdObjetoUnicoWorkflow, True, GetType(Integer), oRow("id_objeto_unico_workflow"))
        ' Only the presence of a visado date is kept, as a Boolean; the date value itself is not
        ' stored on the node.
        If Not (oRow("fecha_visado") Is DBNull.Value) Then
          AsignarAtributoANodo(oNodoNuevoDoc, "Visado", TipoAtributos.Visado, False, GetType(Boolean), True)
        Else
          AsignarAtributoANodo(oNodoNuevoDoc, "Visado", TipoAtributos.Visado, False, GetType(Boolean), False)
        End If
        ' DocumentacionNumero is set only when TORNERA is False.
        If Not TORNERA Then
          AsignarAtributoANodo(oNodoNuevoDoc, "DocumentacionNumero", TipoAtributos.Incidencias, False, GetType(Boolean), oRow("DocumentacionNumero"))
        End If
        ' The open-incidence count is read from the first cell of a separate table, not from the
        ' document row. Every node added in one call therefore gets the same flag and colour. If
        ' that table is missing, the flag is False and the node is black. If the table exists but
        ' has no rows, Rows(0) throws, and the error surfaces as a logged LogSavedException.
        If Not (dsetDocumentos.Tables("NumIncidenciasAbiertasDocumento") Is Nothing) AndAlso _
           dsetDocumentos.Tables("NumIncidenciasAbiertasDocumento").Rows(0)(0) > 0 Then
          AsignarAtributoANodo(oNodoNuevoDoc, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), True)
          oNodoNuevoDoc.ForeColor = Color.Red
        Else
          AsignarAtributoANodo(oNodoNuevoDoc, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), False)
          oNodoNuevoDoc.ForeColor = Color.Black
        End If
        PonIconoSegunNodo(oNodoNuevoDoc)
      Next
      Return oNodoNuevoDoc
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      ' Any other exception is logged remotely here and replaced by a LogSavedException, so
      ' callers up the chain do not log it again.
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    End Try
  End Function


  ''' <summary>
  ''' Rewrites an existing document node in place from the first row of "documento" and returns that
  ''' same node. When the table is empty, the node is left untouched and Nothing is returned.
  ''' FechaEntrada, IdObjetoUnicoWorkflow and DocumentacionNumero are not written here, so they keep
  ''' whatever values the node already had.
  ''' </summary>
  Private Function ActualizarDocumentoEnNodoExpediente(ByVal sCodExp As String, ByVal dsetDocumentos As DataSet,
                                          ByVal oNodoDoc As TreeNode) As TreeNode
    Try
      Dim oNodoNuevoDoc As TreeNode
      ' Only row 0 is used; any further rows in the table are ignored.
      If dsetDocumentos.Tables("documento").Rows.Count > 0 Then
        Dim oRow As DataRow = dsetDocumentos.Tables("documento").Rows(0)
        Dim tituloDoc As String = oRow("id_doc").ToString() & " - " & oRow("titulo")
        ' No new node is created: the caller's node object is modified directly, so its position
        ' in the tree and its children are kept.
        oNodoNuevoDoc = oNodoDoc
        oNodoNuevoDoc.Text = tituloDoc
        AsignarAtributoANodo(oNodoNuevoDoc, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)
        AsignarAtributoANodo(oNodoNuevoDoc, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), oRow("id_doc"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), oRow("id_exp"))
        AsignarAtributoANodo(oNodoNuevoDoc, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False,
                             GetType(String), sCodExp)
        AsignarAtributoANodo(oNodoNuevoDoc, "DocumentoCodigo", TipoAtributos.DocumentoCodigo, False, GetType(String), sCodExp & "," & oRow("id_doc"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Integer), oRow("id_tipo_trabajo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Integer), oRow("id_tipo_documento_Titulo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "Formato", TipoAtributos.Formato, False, GetType(Integer), oRow("id_tratamiento_formato"))
        AsignarAtributoANodo(oNodoNuevoDoc, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), oRow("envio_completo"))
        AsignarAtributoANodo(oNodoNuevoDoc, "PendienteModificacionTecnica", TipoAtributos.PendienteModificacionTecnica, False,
                              GetType(Boolean), oRow("Documento_Pendiente_Modificacion"))
        AsignarAtributoANodo(oNodoNuevoDoc, "Baremado", TipoAtributos.Baremado, False,
                             GetType(Boolean), oRow("Documento_Baremado"))
        AsignarAtributoANodo(oNodoNuevoDoc, "DatosEconomicosIntroducidos", TipoAtributos.DatosEconomicosIntroducidos, False, GetType(Boolean), _
                             oRow("Documento_Datos_Economicos_Confirmados"))

        If Not (oRow("fecha_visado") Is DBNull.Value) Then
          AsignarAtributoANodo(oNodoNuevoDoc, "Visado", TipoAtributos.Visado, False, GetType(Boolean), True)
        Else
          AsignarAtributoANodo(oNodoNuevoDoc, "Visado", TipoAtributos.Visado, False, GetType(Boolean), False)
        End If

        ' Uses the same incidence rule as InsertarDocumentoEnNodo. A count above 0 in the first
        ' cell of NumIncidenciasAbiertasDocumento sets the flag and turns the node red; otherwise
        ' the node is black.
        If Not (dsetDocumentos.Tables("NumIncidenciasAbiertasDocumento") Is Nothing) AndAlso _
           dsetDocumentos.Tables("NumIncidenciasAbiertasDocumento").Rows(0)(0) > 0 Then
          AsignarAtributoANodo(oNodoNuevoDoc, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), True)
          oNodoNuevoDoc.ForeColor = Color.Red
        Else
          AsignarAtributoANodo(oNodoNuevoDoc, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), False)
          oNodoNuevoDoc.ForeColor = Color.Black

        End If
        PonIconoSegunNodo(oNodoNuevoDoc)
      End If

      Return oNodoNuevoDoc
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    End Try
  End Function

  'insertervado visado preparado para retirar pendienteaprobado retirado
  Private Sub InsertarDatosDocumentoEnNodo(ByVal sCodExp As String, ByVal dTableDocs As DataTable,
                                           ByVal oNodoTmp As TreeNode)
    ' Writes document attributes onto the single node oNodoTmp for each row of dTableDocs. Every
    ' row overwrites the same node, so with several rows the last row's values remain. The node's
    ' text is never changed. This table uses different column names from the "documento" table,
    ' such as id_documento, id_expediente and enviocompleto.
    Try

      For Each oRow As DataRow In dTableDocs.Rows
        AsignarAtributoANodo(oNodoTmp, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Documento)
        AsignarAtributoANodo(oNodoTmp, "IdDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), oRow("id_documento"))
        AsignarAtributoANodo(oNodoTmp, "IdExpediente", TipoAtributos.IdExpediente, False, GetType(Integer), oRow("id_expediente"))
        AsignarAtributoANodo(oNodoTmp, "ExpedienteCodigo", TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
        AsignarAtributoANodo(oNodoTmp, "DocumentoCodigo", TipoAtributos.DocumentoCodigo, False, GetType(String), sCodExp & "," & oRow("id_documento"))
        AsignarAtributoANodo(oNodoTmp, "IdTipoTrabajo", TipoAtributos.IdTipoTrabajo, False, GetType(Integer), oRow("id_tipo_trabajo"))
        AsignarAtributoANodo(oNodoTmp, "IdTipoTitulo", TipoAtributos.IdTipoDocumentoTitulo, False, GetType(Integer), oRow("id_tipo_documento_Titulo"))
        AsignarAtributoANodo(oNodoTmp, "Formato", TipoAtributos.Formato, False, GetType(Integer), oRow("id_tratamiento_formato"))
        AsignarAtributoANodo(oNodoTmp, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Integer), oRow("enviocompleto"))
        ' Here PendienteModificacionTecnica comes from the "retenido" column rather than from
        ' Documento_Pendiente_Modificacion.
        AsignarAtributoANodo(oNodoTmp, "PendienteModificacionTecnica", TipoAtributos.PendienteModificacionTecnica, False, GetType(Boolean), oRow("retenido"))
        ' Retirado, PreparadoParaRetirar and PendienteAprobadoTecnico are set only by this method;
        ' the two functions above do not write them.
        AsignarAtributoANodo(oNodoTmp, "Retirado", TipoAtributos.Retirado, False, GetType(Boolean), oRow("retirado"))
        AsignarAtributoANodo(oNodoTmp, "PreparadoParaRetirar", TipoAtributos.PreparadoParaRetirar, False, GetType(Boolean), oRow("preparado"))
        AsignarAtributoANodo(oNodoTmp, "PendienteAprobadoTecnico", TipoAtributos.PendienteAprobadoTecnico, False, GetType(Boolean), oRow("pendienteaprobadotecnico"))
        AsignarAtributoANodo(oNodoTmp, "Baremado", TipoAtributos.Baremado, False, GetType(Boolean), oRow("baremado"))

        AsignarAtributoANodo(oNodoTmp, "DatosEconomicosIntroducidos", TipoAtributos.DatosEconomicosIntroducidos, False, GetType(Boolean),
                             oRow("DatosEconomicosIntroducidos"))

        If Not (oRow("fecha_visado") Is DBNull.Value) Then
          AsignarAtributoANodo(oNodoTmp, "Visado", TipoAtributos.Visado, False, GetType(Boolean), True)
        Else
          AsignarAtributoANodo(oNodoTmp, "Visado", TipoAtributos.Visado, False, GetType(Boolean), False)
        End If
        ' The raw incidencias value from the row is stored on the node, while the colour depends
        ' only on whether that value is greater than zero. For example, 3 gives red, and 0 or
        ' DBNull gives black. AndAlso stops the comparison from running when the value is DBNull.
        AsignarAtributoANodo(oNodoTmp, "incidencias", TipoAtributos.Incidencias, False, GetType(Boolean), oRow("incidencias"))
        If Not oRow("incidencias") Is DBNull.Value AndAlso oRow("incidencias") > 0 Then
          oNodoTmp.ForeColor = Color.Red
        Else
          oNodoTmp.ForeColor = Color.Black

        End If

        PonIconoSegunNodo(oNodoTmp)

      Next
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Loads the manual notices and incidences of a document node the first time this is called for
  ''' that node. The AvisosIncidenciasDescargados flag is set before the fetch. The node therefore
  ''' counts as loaded from then on, even if the fetch or the insertion throws.
  ''' </summary>
  Friend Sub DescargaAvisosIncidenciasSiNecesario(ByVal tNode As TreeNode)
    Dim oGestorAvisos As GestorAvisos
    Try
      Dim oNodo As TreeNode = tNode
      If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.AvisosIncidenciasDescargados) = False Then
        Dim iIdExp As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdExpediente)
        Dim iIdDocumento As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento)
        Dim sExp As String = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ExpedienteCodigo)
        AsignarAtributoANodo(oNodo, "Descargado", TipoAtributos.AvisosIncidenciasDescargados, False, GetType(Boolean), True)
        ' SI el tipoSerie del avis es un aviso manual (3) o una incidencia => carpeta_cacheada (27)
        Dim listaTiposSerieManual() As ETipoSerie = {ETipoSerie.Generico, CARPETA_CACHEADA_INDEX}
        ' The fetch is filtered by the expediente, the document, the current UI language and the
        ' list of serie types built just above.
        oGestorAvisos = New GestorAvisos
        Dim dSetAvisos As DataSet = _
          oGestorAvisos.ObtenerAvisosManualesParaHistorico(iIdExp, iIdDocumento,
                                  ResourcesPool.ActualLanguage, -1, listaTiposSerieManual)
        ' When the service returns Nothing, no children are added, but the node is still expanded.
        If Not dSetAvisos Is Nothing Then
          InsertarAvisosEnDocumento(sExp, iIdDocumento, dSetAvisos, oNodo)
        End If
        oNodo.Expand()
      End If

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    Finally
      ' Runs whether or not the fetch succeeded and only drops the local reference to the gestor.
      oGestorAvisos = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Loads the documentary structure the first time this is called, and only for nodes of type
  ''' EstructuraDocumentalArchivos. Any other node type, or a node already flagged with
  ''' DocumentoDescargado, is left as it is. The flag is written before the server call.
  ''' </summary>
  Friend Sub DescargaEstructuraSiNecesario(ByVal tNode As TreeNode)
    Dim oGestorEstructura As EstructuraDocumental
    Try
      Dim oNodo = tNode
      If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.EstructuraDocumentalArchivos AndAlso
         ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoDescargado) = False Then
        Dim iIdExp As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdExpediente)
        Dim iIdDocumento As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento)
        Dim sExp As String = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ExpedienteCodigo)
        AsignarAtributoANodo(oNodo, "Descargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)
        oGestorEstructura = New EstructuraDocumental
        ' The structure is requested for the node's expediente and document ids in the current UI
        ' language.
        Dim dSetEstructura As DataSet = _
        oGestorEstructura.DameEstructura(iIdExp, iIdDocumento, ResourcesPool.ActualLanguage)
        ' If the result is Nothing, no structure children are added, but the node is still
        ' expanded.
        If Not dSetEstructura Is Nothing Then
          InsertarEstructuraEnDocumento(sExp, iIdExp, iIdDocumento, dSetEstructura, oNodo)
        End If
        oNodo.Expand()
      End If
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    Finally
      oGestorEstructura = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Loads the documentation files of a document node once, guarded by the
  ''' DocumentacionArchivosDescargados flag. The flag is set before the fetch. The fetch uses the
  ''' expediente code, not the numeric expediente id.
  ''' </summary>
  Friend Sub DescargaDocumentacionArchivosSiNecesario(ByVal tNode As TreeNode)
    Dim oGestor As Documento
    Try
      Dim oNodo As TreeNode = tNode
      If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentacionArchivosDescargados) = False Then
        Dim iIdExp As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdExpediente)
        Dim iIdDocumento As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento)
        Dim sExp As String = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ExpedienteCodigo)

        AsignarAtributoANodo(oNodo, "DocumentacionArchivosDescargados", TipoAtributos.DocumentacionArchivosDescargados, False, GetType(Boolean), True)
        oGestor = New Documento
        Dim dSetEstructura As DataSet = _
        oGestor.DameDocumentoDocumentacion(sExp, iIdDocumento)
        InsertarArchivosEnNodoDocumentacion(sExp, iIdDocumento, dSetEstructura, oNodo)
        oNodo.Expand()
      End If
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    Finally
      oGestor = Nothing
    End Try
  End Sub

#End Region

#Region "Proc. almacenadas locales"

  ''' <summary>
  ''' Adds one child notice node under oNodo for each row of the first table in dSetAvisos. Each
  ''' child is tagged with the expediente code and document id passed in, so handlers of the notice
  ''' node do not need to walk up to the parent document.
  ''' </summary>
  Private Sub InsertarAvisosEnDocumento(ByVal sExp As String, iIdDocumento As Integer,
                                      ByVal dSetAvisos As DataSet, ByVal oNodo As TreeNode)

    Dim oNodoAux As TreeNode


    Try
      For Each oRow As DataRow In dSetAvisos.Tables(0).Rows
        oNodoAux = New TreeNode
        ' The caption is the notice date as dd/MM/yy, a dash, the serie type with "Economica" and
        ' "Documento" removed, a space and the recipient's name. For example, a tipo_serie of
        ' "IncidenciaDocumento" becomes "Incidencia". The Replace calls run on the raw column
        ' value, so a DBNull tipo_serie raises an exception.
        oNodoAux.Text = CDate(oRow("fecha_aviso")).ToString("dd/MM/yy") & "-" &
          oRow("tipo_serie").replace("Economica", "").replace("Documento", "") & " " & oRow("nombre_entidad")
        AsignarAtributoANodo(oNodoAux, "TipoDeNodo", TipoAtributos.TipoNodo, False, GetType(TipoNodo), TipoNodo.Aviso)
        AsignarAtributoANodo(oNodoAux, "IdAviso", TipoAtributos.IdAviso, False, GetType(Boolean), oRow("id_aviso"))
        AsignarAtributoANodo(oNodoAux, "Destinatario", TipoAtributos.Destinatario, False, GetType(Boolean), oRow("nombre_entidad"))
        AsignarAtributoANodo(oNodoAux, "Serie", TipoAtributos.sSerie, False, GetType(Boolean), oRow("tipo_serie"))
        AsignarAtributoANodo(oNodoAux, "Canal", TipoAtributos.sCanal, False, GetType(Boolean), oRow("tipo_canal"))
        AsignarAtributoANodo(oNodoAux, "iCanal", TipoAtributos.iCanal, False, GetType(Boolean), oRow("Id_tipo_canal"))
        AsignarAtributoANodo(oNodoAux, "mensaje", TipoAtributos.Mensaje, False, GetType(Boolean), oRow("mensaje"))
        AsignarAtributoANodo(oNodoAux, "CodigoExpediente", TipoAtributos.ExpedienteCodigo, False, GetType(Boolean), sExp)
        AsignarAtributoANodo(oNodoAux, "idDocumento", TipoAtributos.IdDocumento, False, GetType(Boolean), iIdDocumento)
        ' The child is attached to the parent before PonIconoSegunNodo is called on it.
        oNodo.Nodes.Add(oNodoAux)
        PonIconoSegunNodo(oNodoAux)
      Next

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    End Try
  End Sub


  ''' <summary>
  ''' Records whether the document already has a structure, then builds the structure children.
  ''' EstructuraCreada is True only when the structure table has more than one row. With 0 rows, the
  ''' flag is False and nothing is added. With exactly 1 row, the flag is False but
  ''' InsertarEstructuraEnNodo still runs. With 3 rows, the flag is True and the nodes are inserted.
  ''' </summary>
  Private Sub InsertarEstructuraEnDocumento(ByVal sExp As String, iIdExpediente As Integer, iIdDocumento As Integer,
                                      ByVal dSetEstructura As DataSet, ByVal oNodo As TreeNode)


    Dim bTieneEstructura As Boolean
    Try

      bTieneEstructura = dSetEstructura.Tables("EstructuraDocumental").Rows.Count > 1
      AsignarAtributoANodo(oNodo, "EstructuraCreada", TipoAtributos.EstructuraCreada, False, GetType(Boolean), bTieneEstructura)

      If dSetEstructura.Tables("EstructuraDocumental").Rows.Count > 0 Then
        InsertarEstructuraEnNodo(sExp, iIdExpediente, iIdDocumento, dSetEstructura, oNodo)
      End If
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException
    End Try
  End Sub

#End Region

End Class
