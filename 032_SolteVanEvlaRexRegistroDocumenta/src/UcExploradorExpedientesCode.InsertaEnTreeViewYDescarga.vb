' Builds the expediente and document nodes of the explorer's TreeView controls and loads their
' children on demand. Each node carries typed attributes written with AsignarAtributoANodo and
' read back with ObtenerValorAtributoEnNodo, so later steps need only the node to find its IDs and
' codes. The TipoNodo attribute picks the loader in DescargaInfosiEsNecesario. The
' DocumentoDescargado attribute is what DescargaDocSiNecesario and
' DescargaDocGestionVisadoSiNecesario check before they fetch a node's data. Expediente nodes get
' their documents either at once from a supplied DataSet or later from the server-side Expediente
' component; in gestión visado mode, document rows become flat nodes in TreeViewDocs.
Imports Generic
Imports Generic.Resources.ResourcesPool
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Entidades
Imports Fc = SolteVan.EvlaRex.RegistroDocumental.GestionFicheroCompartido
Imports Disp = SolteVan.EvlaRex.RegistroDocumental.GestionDispositivoTokenLocal
Imports Re = SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.Entidades
Imports usr = SolteVan.ComponentesDeServidor.Seguridad.Usuario
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion.Impresion
Imports SolteVan.EvlaRex.Avisos
Imports System.Windows.Forms

Partial Public Class UcExploradorExpedientesCode

#Region "Constantes Tanto de relación con sql como con GestionPresentacion.Documentos"

       'Constantes I3

#End Region

#Region "Funciones para actualizar los datos de los documentos"


       ''' -----------------------------------------------------------------------------------
       ''' Procedimiento: 	ActualizaDatosDeDocumentoEnExpediente()
       '''	Descripción: Actualiza un documento en el expediente
       ''' 
       ''' Parametros:		
       '''					oTreeNodeDoc
       '''					sCodExp
       '''					dSetDocumentos
       ''' Devuelve:		oTreeNode
       ''' Creación: 	06/11/06
       ''' -----------------------------------------------------------------------------------
       Private Function ActualizaDatosDeDocumentoEnExpediente(ByVal oTreeNodeDoc As TreeNode, _
                                                                   ByVal sCodExp As String, _
                                                                   ByVal dSetDocumentos As DataSet) _
                                                                   As TreeNode
           Try
               ' With no DataSet the node is returned unchanged: nothing is updated or downloaded,
               ' and no attribute is set.
               If Not dSetDocumentos Is Nothing Then

                   ' The node returned by this call replaces the argument, and it is the node the
                   ' following steps act on and the one this function returns.
                   oTreeNodeDoc = ActualizarDocumentoEnNodoExpediente(sCodExp, dSetDocumentos, oTreeNodeDoc)

                   ' The download check runs before the flag below is set, so it still sees the
                   ' node's earlier DocumentoDescargado value.
                   DescargaInfoDocSiNecesario(oTreeNodeDoc)

                   ' Stores True under the DocumentoDescargado attribute, so the loaders that test
                   ' that attribute for False will not fetch this node again.
                   AsignarAtributoANodo(oTreeNodeDoc, "Descargado", UcExploradorExpedientes.TipoAtributos.DocumentoDescargado, False, GetType(System.Boolean), True)
               End If

               Return oTreeNodeDoc
           Catch exLog As Log.LogSavedException
               ' Exceptions that are already logged pass through unchanged, so an error raised
               ' deep in nested calls is written to the remote log only once.
               Throw exLog
           Catch ex As Exception
               ' Any other exception is logged remotely first and then replaced by a
               ' LogSavedException; callers get only that marker and not the original exception.
               ' Every method here follows the same pattern.
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Function


#End Region

#Region "Funciones de inserción/creación de nodos en el control TreeView"

       '--------------------------------------------------------------------------------
       '
       ' Nombre:
       '   InsertaExpedienteEnTreeView
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   16/06/2004 Creada.
       '   
       '--------------------------------------------------------------------------------
       Friend Function InsertaExpedienteEnTreeView(ByVal iIdExpediente As Integer, _
                                       ByVal sCodExp As String, _
                                       ByVal sCodExpArchivo As String, _
                                       ByVal sTextoAcompañaCodigo As String) As TreeNode
           Try
               ' Passes an empty study code and no DataSet, so no children are inserted and the
               ' text becomes sCodExp plus a space and the accompanying text, if that text is not
               ' empty.
               Return InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, "", sCodExpArchivo, Nothing, sTextoAcompañaCodigo)
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Function

       Friend Function InsertaExpedienteEnTreeView(ByVal iIdExpediente As Integer, _
                                      ByVal sCodExp As String, _
                                      ByVal sCodExpArchivo As String) As TreeNode
           Try
               ' Passes neither a study code, an accompanying text nor a DataSet, so the node text
               ' is just sCodExp and the node has no children.
               Return InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, "", sCodExpArchivo, Nothing, "")
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Function

       Friend Function InsertaExpedienteEnTreeView(ByVal iIdExpediente As Integer, _
                                         ByVal sCodExp As String, _
                                         ByVal sCodExpArchivo As String, _
                                         ByVal dSetExpediente As DataSet) As TreeNode
           Try
               ' With a DataSet, the node text is rebuilt from the dataset's expediente row, and
               ' documents are inserted when it has a "documentos" table.
               Return InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, "", sCodExpArchivo, dSetExpediente, "")
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Function


       Friend Function InsertaExpedienteEnTreeView(ByVal iIdExpediente As Integer, _
                                          ByVal sCodExp As String, _
                                          ByVal sCodExpEstudio As String, _
                                          ByVal sCodExpArchivo As String, _
                                          ByVal dSetExpediente As DataSet, _
                                          ByVal sTextoAcompañaCodigo As String) As TreeNode
           Dim tNodeExp As TreeNode
           Try
               tNodeExp = New TreeNode
               ' Trim removes the two separating spaces when there is no study code, e.g. "A1" & "
               ' " & "" gives "A1".
               tNodeExp.Text = (sCodExp & "  " & sCodExpEstudio).Trim
               ' A node whose code equals the localized "TextNuevoExpediente" text gets the menu
               ' colour and bold font, and its text becomes the code plus four spaces, which drops
               ' any study code.
               If sCodExp = GetString("TextNuevoExpediente") Then
                   tNodeExp.ForeColor = m_oColorLabelsMenu
                   tNodeExp.NodeFont = m_FontBold
                   tNodeExp.Text = sCodExp + "    "
               End If
               'Aniadimos el atributo de TipoNodo
               AsignarAtributoANodo(tNodeExp, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, _
                                      GetType(UcExploradorExpedientes.TipoNodo), UcExploradorExpedientes.TipoNodo.Expediente)
               'Guardamos también el ID de expediente en el nodo

               AsignarAtributoANodo(tNodeExp, "Id_Expediente", UcExploradorExpedientes.TipoAtributos.IdExpediente, False, _
                                   GetType(System.Int32), iIdExpediente)

               ' The codes are stored on the node so DescargaDocSiNecesario can later reload the
               ' expediente's documents from the node alone.
               AsignarAtributoANodo(tNodeExp, "ExpedienteCodigo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, _
                   GetType(System.String), sCodExp)
               AsignarAtributoANodo(tNodeExp, "ExpedienteCodigoArchivo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoArchivo, False, _
                   GetType(System.String), sCodExpArchivo)
               AsignarAtributoANodo(tNodeExp, "ExpedienteCodigoEstudio", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoEstudio, False, _
                   GetType(System.String), sCodExpEstudio)
               ' The node is appended at the end of the root nodes before its final text and
               ' children are set.
               m_frm.TreeView.Nodes.Add(tNodeExp)

               ' Text precedence: without a DataSet, a non-empty accompanying text replaces the
               ' text (and drops the study code); with a DataSet, AnadeTextoInformacionExpediente
               ' rebuilds it and sTextoAcompañaCodigo is not used.
               If dSetExpediente Is Nothing Then
                   If sTextoAcompañaCodigo <> "" Then
                       tNodeExp.Text = sCodExp + " " + sTextoAcompañaCodigo
                   End If
               Else
                   AnadeTextoInformacionExpediente(tNodeExp, iIdExpediente, dSetExpediente)
               End If

               ' Children are inserted only when the dataset has a "documentos" table; otherwise
               ' the node stays empty.
               If Not dSetExpediente Is Nothing AndAlso Not dSetExpediente.Tables("documentos") Is Nothing Then
                   ' Outside TORNERA mode, Utilidades.CompruebaSiMostrarDocumentosAnulados is
                   ' applied to the documents table before it is inserted.
                   If Not ComponentesDeServidor.Constantes.TORNERA Then
                       Utilidades.CompruebaSiMostrarDocumentosAnulados(dSetExpediente.Tables("documentos"))
                   End If
                   'Dejemos la fecha mínima del Explorador siempre a la fecha de entrada mas antigua
                   If dSetExpediente.Tables("expediente").Rows.Count > 0 AndAlso _
                           dSetExpediente.Tables("Expediente").Rows(0).Item("Fecha_Entrada") <= m_frm.WinDateTimePickerFechaEntradaI.Value Then

                       m_frm.WinDateTimePickerFechaEntradaI.Value = CDate(dSetExpediente.Tables("Expediente").Rows(0).Item("Fecha_Entrada"))

                   End If

                   ' The "direcciones" table is passed as found, so it is Nothing when the dataset
                   ' lacks it.
                   InsertaDocumentosEnExpediente(tNodeExp, _
                                                  iIdExpediente, _
                                                  sCodExp, _
                                                  sCodExpArchivo, _
                                                  dSetExpediente.Tables("documentos"), _
                                                  dSetExpediente.Tables("direcciones"))

               End If
               ' The icon is set last, after the type attribute and children are in place.
               PonIconoSegunNodo(tNodeExp)

           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
           ' Returns the node already added to the tree, so callers can select or expand it.
           Return tNodeExp
       End Function

#End Region

#Region "Funciones de control/actualización de datos"

       '--------------------------------------------------------------------------------
       '
       ' Nombre: CreaNodoNuevoDocumentoGestionVisadoEnTreeView
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   11/07/2005 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Function CreaNodoNuevoDocumentoGestionVisadoEnTreeView(ByVal dRowActual As DataRow) As TreeNode
           ' Builds one document node from a document row: code, display text, state attributes,
           ' colour and icon.
           Dim oTNNuevoDoc As TreeNode
           Dim sCodExp As String

           Try
               oTNNuevoDoc = New TreeNode
               ' Outside TORNERA the expediente code comes from the expediente_codigo column.
               If Not ComponentesDeServidor.Constantes.TORNERA Then
                   sCodExp = dRowActual.Item("expediente_codigo")
                   Dim sCodExpArchivo As String = dRowActual.Item("expediente_codigo_archivo").ToString()


               Else
                   ' In TORNERA mode the code is the trimmed part of documento_codigo before the
                   ' first comma, e.g. "EX-7 ,3" gives "EX-7"; without a comma IndexOf returns -1,
                   ' Substring throws, and the error surfaces as a LogSavedException.
                   If dRowActual.Item("id_Expediente") > 0 Then
                       sCodExp = dRowActual.Item("documento_codigo").ToString.Substring(0, dRowActual.Item("documento_codigo").ToString.IndexOf(",")).Trim
                   Else
                       sCodExp = dRowActual.Item("documento_codigo").ToString.Substring(0, dRowActual.Item("documento_codigo").ToString.IndexOf(",")).Trim
                   End If
               End If


               ' Outside TORNERA the text leads with dates: entry date, then the correction date
               ' if there is one, then "code,id" and the extra info, all dates as dd/MM/yy.
               If Not ComponentesDeServidor.Constantes.TORNERA Then

                   If Not dRowActual.Item("Fecha_correccion") Is DBNull.Value Then

                       oTNNuevoDoc.Text = CDate(dRowActual.Item("fecha_entrada")).ToString("dd/MM/yy") + " - " + CDate(dRowActual.Item("fecha_correccion")).ToString("dd/MM/yy") + " - " + sCodExp + "," _
                           + dRowActual.Item("id_documento").ToString() & ConstruyeInfoAdicionalDeDocumentoParaGestionVisado(dRowActual)
                   Else
                       oTNNuevoDoc.Text = CDate(dRowActual.Item("fecha_entrada")).ToString("dd/MM/yy") + " - " + sCodExp + "," _
                           + dRowActual.Item("id_documento").ToString() & ConstruyeInfoAdicionalDeDocumentoParaGestionVisado(dRowActual)

                   End If
               Else
                   ' In TORNERA mode the text leads with "code,id". With a correction date, both
                   ' dates follow; without one, the extra info comes before the entry date.
                   If Not dRowActual.Item("Fecha_correccion") Is DBNull.Value Then

                       oTNNuevoDoc.Text = sCodExp + "," & _
                           dRowActual.Item("id_documento").ToString() & " - " & CDate(dRowActual.Item("fecha_entrada")).ToString("dd/MM/yy") & " - " & CDate(dRowActual.Item("fecha_correccion")).ToString("dd/MM/yy") _
                           & ConstruyeInfoAdicionalDeDocumentoParaGestionVisado(dRowActual)
                   Else
                       oTNNuevoDoc.Text = sCodExp + "," & _
                       dRowActual.Item("id_documento").ToString() _
                       & ConstruyeInfoAdicionalDeDocumentoParaGestionVisado(dRowActual) & " - " & CDate(dRowActual.Item("fecha_entrada")).ToString("dd/MM/yy")

                   End If
               End If

               ' These attributes are what the download and state logic later read back from the
               ' node instead of the row.
               AsignarAtributoANodo(oTNNuevoDoc, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, _
                       GetType(UcExploradorExpedientes.TipoNodo), UcExploradorExpedientes.TipoNodo.Documento)

               AsignarAtributoANodo(oTNNuevoDoc, "IdDocumento", UcExploradorExpedientes.TipoAtributos.IdDocumento, False, _
                       GetType(System.Int32), dRowActual.Item("id_documento"))

               AsignarAtributoANodo(oTNNuevoDoc, "IdExpediente", UcExploradorExpedientes.TipoAtributos.IdExpediente, False, _
                       GetType(System.Int32), dRowActual.Item("id_expediente"))

               AsignarAtributoANodo(oTNNuevoDoc, "ExpedienteCodigo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, _
                      GetType(System.String), sCodExp)

               ' DocumentoCodigo is rebuilt as "code,id", the same form used in the node text.
               AsignarAtributoANodo(oTNNuevoDoc, "DocumentoCodigo", UcExploradorExpedientes.TipoAtributos.DocumentoCodigo, False, _
                     GetType(System.String), sCodExp & "," & dRowActual.Item("id_documento"))
               ' EnvioCompleto is the only attribute here set with True as the fourth argument.
               AsignarAtributoANodo(oTNNuevoDoc, "EnvioCompleto", UcExploradorExpedientes.TipoAtributos.EnvioCompleto, True, _
                       GetType(Int32), dRowActual.Item("enviocompleto"))
               AsignarAtributoANodo(oTNNuevoDoc, "PreparadoParaRetirar", UcExploradorExpedientes.TipoAtributos.PreparadoParaRetirar, False, _
                       GetType(System.Boolean), dRowActual.Item("preparado"))


               ' Visado is True exactly when the row has a fecha_visado value, whatever that value
               ' is.
               If Not dRowActual.Item("fecha_visado") Is DBNull.Value Then
                   AsignarAtributoANodo(oTNNuevoDoc, "Visado", UcExploradorExpedientes.TipoAtributos.Visado, False, _
                                           GetType(System.Boolean), True)
               Else
                   AsignarAtributoANodo(oTNNuevoDoc, "Visado", UcExploradorExpedientes.TipoAtributos.Visado, False, _
                                          GetType(System.Boolean), False)
               End If

               ' Stores an empty string when there is no correction date and the date's string
               ' form otherwise.
               AsignarAtributoANodo(oTNNuevoDoc, "FechaCorrecion", UcExploradorExpedientes.TipoAtributos.FechaCorrecion, False, _
                       GetType(System.Boolean), IIf(dRowActual.Item("Fecha_correccion") Is DBNull.Value, "", dRowActual.Item("Fecha_correccion").ToString()))

               AsignarAtributoANodo(oTNNuevoDoc, "FechaEntrada", UcExploradorExpedientes.TipoAtributos.FechaEntrada, False, _
                   GetType(Date), dRowActual.Item("Fecha_entrada"))

               ' Outside TORNERA, a document with a positive incidencias count is drawn red; a
               ' DBNull or zero count gives black. AndAlso keeps the DBNull from reaching the
               ' numeric comparison.
               If Not ComponentesDeServidor.Constantes.TORNERA Then

                   If dRowActual.Item("incidencias") IsNot DBNull.Value AndAlso dRowActual.Item("incidencias") > 0 Then
                       oTNNuevoDoc.ForeColor = System.Drawing.Color.Red
                   Else
                       oTNNuevoDoc.ForeColor = System.Drawing.Color.Black
                   End If
               Else


                   ' In TORNERA mode the preparado state overwrites the PreparadoParaRetirar value
                   ' set above and sets Retirado to match, so the two flags are set as opposites.
                   ' Any other state keeps the earlier value and sets no Retirado attribute.
                   If dRowActual.Item("preparado") IsNot DBNull.Value Then

                       If dRowActual.Item("preparado") = Re.Constantes.EstadosDocumento.PreparadoParaRetirar Then

                           AsignarAtributoANodo(oTNNuevoDoc, "PreparadoParaRetirar", UcExploradorExpedientes.TipoAtributos.PreparadoParaRetirar, False, _
                                GetType(System.Boolean), True)

                           AsignarAtributoANodo(oTNNuevoDoc, "Retirado", UcExploradorExpedientes.TipoAtributos.Retirado, False, _
                                GetType(System.Boolean), False)


                       ElseIf dRowActual.Item("preparado") = Re.Constantes.EstadosDocumento.Retirado Then
                           AsignarAtributoANodo(oTNNuevoDoc, "Retirado", UcExploradorExpedientes.TipoAtributos.Retirado, False, _
                               GetType(System.Boolean), True)
                           AsignarAtributoANodo(oTNNuevoDoc, "PreparadoParaRetirar", UcExploradorExpedientes.TipoAtributos.PreparadoParaRetirar, False, _
                              GetType(System.Boolean), False)

                       End If
                   End If

                   ' In TORNERA mode incidencias holds a document state, not a count; only the two
                   ' pending states listed below set an attribute, and any other value sets none.
                   If dRowActual.Item("incidencias") IsNot DBNull.Value Then

                       If dRowActual.Item("incidencias") = Re.Constantes.EstadosDocumento.PendienteAprobadoTecnico Then

                           AsignarAtributoANodo(oTNNuevoDoc, "PreparadoParaRetirar", UcExploradorExpedientes.TipoAtributos.PendienteAprobadoTecnico, False, _
                                GetType(System.Boolean), True)

                       ElseIf dRowActual.Item("incidencias") = Re.Constantes.EstadosDocumento.PendienteModificacionTecnica Then
                           AsignarAtributoANodo(oTNNuevoDoc, "PendienteModificacionTecnica", UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica, False, _
                               GetType(System.Boolean), True)

                       End If
                   End If

               End If
               ' The icon is chosen only after every state attribute has been set.
               PonIconoSegunNodo(oTNNuevoDoc)


           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
           Return oTNNuevoDoc
       End Function

       '--------------------------------------------------------------------------------
       '
       ' Nombre: InsertaNuevosDocumentosGestionVisadoEnTreeView
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   11/07/2005 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Function InsertaNuevosDocumentosGestionVisadoEnTreeView(ByVal dTableDocs As DataTable) As TreeNode
           Dim oTreeNuevoDoc As TreeNode
           Try
               ' One node per row is appended to the root of TreeViewDocs, in row order, and
               ' existing nodes are not cleared.
               For Each DRowActual As DataRow In dTableDocs.Rows
                   oTreeNuevoDoc = CreaNodoNuevoDocumentoGestionVisadoEnTreeView(DRowActual)
                   m_frm.TreeViewDocs.Nodes.Add(oTreeNuevoDoc)
               Next
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
           ' Returns the last node created; for an empty table the loop never runs and Nothing is
           ' returned.
           Return oTreeNuevoDoc
       End Function


#End Region

#Region "Funciones de control de estado de los nodos"

       '--------------------------------------------------------------------------------
       '
       ' Nombre: DescargaInfosiEsNecesario
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   09/09/2005 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Sub DescargaInfosiEsNecesario(ByVal tNode As TreeNode)
           Try
               ' Dispatches on the node type. Expediente nodes load their documents. Incidencias,
               ' DatosEconomicos and Avisos share one loader, and Documentacion has its own; these
               ' four load only outside TORNERA. Any other type does nothing.
               If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente Then
                   DescargaDocSiNecesario(tNode)
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento Then

                   ' In gestión visado mode a document node first loads its own data from the
                   ' server, and only then is DescargaInfoDocSiNecesario called.
                   If m_frm.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then
                       DescargaDocGestionVisadoSiNecesario(tNode)
                   End If
                   DescargaInfoDocSiNecesario(tNode)
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumentalArchivos Then
                   DescargaEstructuraSiNecesario(tNode)
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                   If Not ComponentesDeServidor.Constantes.TORNERA Then
                       DescargaAvisosIncidenciasSiNecesario(tNode)
                   End If
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                   If Not ComponentesDeServidor.Constantes.TORNERA Then
                       DescargaAvisosIncidenciasSiNecesario(tNode)
                   End If
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Avisos Then
                   If Not ComponentesDeServidor.Constantes.TORNERA Then
                       DescargaAvisosIncidenciasSiNecesario(tNode)
                   End If
               ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documentacion Then
                   If Not ComponentesDeServidor.Constantes.TORNERA Then
                       DescargaDocumentacionArchivosSiNecesario(tNode)
                   End If
               End If
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Sub

#Region "Descarga de nodos"

       '--------------------------------------------------------------------------------
       '
       ' Nombre: DescargaDocSiNecesario
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   19/03/2004 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Sub DescargaDocSiNecesario(ByVal tNode As TreeNode)
           Try
               ' The single-argument form always expands the node after loading.
               DescargaDocSiNecesario(tNode, True)
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           End Try
       End Sub

       '--------------------------------------------------------------------------------
       '
       ' Nombre: DescargaDocSiNecesario
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   19/03/2004 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Sub DescargaDocSiNecesario(ByVal tNode As TreeNode, _
                                           ByVal bExpand As Boolean)

           Dim tNodeActual As TreeNode
           Dim iIdDocumento As Integer
           Dim expedienteNuevo As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
           Dim idExpediente As Integer
           Dim tNodeNew As TreeNode
           Dim sCodExp As String
           Dim sCodExpArchivo As String
           Dim dSetResultado As DataSet

           Try

               ' The ID and codes are read from the node's attributes, which
               ' InsertaExpedienteEnTreeView stored when it created the node.
               tNodeActual = tNode
               idExpediente = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.IdExpediente)
               sCodExp = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
               sCodExpArchivo = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoArchivo)

               ' Loads only for expediente nodes that are not yet marked as downloaded and whose
               ' ID is not -1; anything else returns without a server call.
               If ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente _
                   AndAlso ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.DocumentoDescargado) = False _
                   AndAlso ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.IdExpediente) <> -1 Then

                   iIdDocumento = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.IdDocumento)

                   expedienteNuevo = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
                   dSetResultado = New DataSet
                   ' One server call returns the expediente, its documents and its addresses as
                   ' tables of a single DataSet.
                   dSetResultado = expedienteNuevo.GetDocumentosYDireccionDeExpediente(idExpediente)
                   ' Clearing first means a reload replaces the children instead of adding
                   ' duplicates.
                   tNodeActual.Nodes.Clear()
                   ' The node text is rebuilt from the fresh expediente row before the documents
                   ' are inserted.
                   AnadeTextoInformacionExpediente(tNodeActual, idExpediente, dSetResultado)
                   InsertaDocumentosEnExpediente(tNodeActual, idExpediente, sCodExp, sCodExpArchivo, dSetResultado.Tables("documentos"), dSetResultado.Tables("Direcciones"))
                   ' Passing False lets callers fill the node without expanding it.
                   If bExpand Then
                       tNodeActual.Expand()
                   End If
               End If
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           Finally
               ' Clears the references whether the load succeeded or not.
               expedienteNuevo = Nothing
               dSetResultado = Nothing
           End Try
       End Sub

       ''' -----------------------------------------------------------------------------------
       ''' Procedimiento: 	AnadeTextoInformacionExpediente()
       '''	Descripción:
       ''' 
       ''' Parametros:		
       '''					tNode
       '''					iIdExpediente
       '''					dSetDocumentosDireccionesExpediente
       ''' Creación: 	17/01/07
       ''' -----------------------------------------------------------------------------------
       Private Sub AnadeTextoInformacionExpediente(ByVal tNode As TreeNode, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal dSetDocumentosDireccionesExpediente As DataSet)
           Try


               ' With no DataSet the text stays unchanged; otherwise the "expediente" table must
               ' exist with at least one row, or the error surfaces as a LogSavedException. The
               ' text is expediente_codigo plus the text DameTextoAcompañaCodigoExpediente builds
               ' from the same DataSet.
               If Not dSetDocumentosDireccionesExpediente Is Nothing Then
                   tNode.Text = dSetDocumentosDireccionesExpediente.Tables("expediente").Rows(0).Item("expediente_codigo") & _
                       DameTextoAcompañaCodigoExpediente(dSetDocumentosDireccionesExpediente)
               End If

           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           Finally
           End Try

       End Sub
       '--------------------------------------------------------------------------------
       '
       ' Nombre: DescargaDocGestionVisadoSiNecesario
       '   
       ' Descripción:
       '
       ' Parámetros:
       '
       ' Valor devuelto:	---
       '   
       ' Precondiciones:	---
       '   
       ' Postcondiciones:	---
       '   
       ' Historial:	
       '   19/03/2004 Creada.
       '   
       '--------------------------------------------------------------------------------
       Private Sub DescargaDocGestionVisadoSiNecesario(ByVal tNode As TreeNode)

           Dim tNodeActual As TreeNode
           Dim iIdDocumento As Integer
           Dim dSetDocs As DataSet
           Dim expedienteNuevo As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
           Dim idExpediente As Integer
           Dim tNodeNew As TreeNode

           Try

               tNodeActual = tNode
               idExpediente = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.IdExpediente)
               Dim sCodExp As String = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)

               ' Loads only document nodes not yet marked as downloaded; the expediente ID and
               ' code come from the node's own attributes.
               If ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento _
                   AndAlso ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.DocumentoDescargado) = False Then

                   iIdDocumento = ObtenerValorAtributoEnNodo(tNodeActual, UcExploradorExpedientes.TipoAtributos.IdDocumento)

                   expedienteNuevo = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
                   dSetDocs = New DataSet
                   ' The table is copied because a DataTable can belong to only one DataSet, and
                   ' Tables.Add throws if it already belongs to another.
                   dSetDocs.Tables.Add(expedienteNuevo.GetDocumentoDeExpediente(idExpediente, iIdDocumento).Copy())
                   ' The fetched document row is handed to InsertarDatosDocumentoEnNodo together
                   ' with the expediente code read from the node.
                   InsertarDatosDocumentoEnNodo(sCodExp, dSetDocs.Tables(0), tNodeActual)
                   ' Unlike DescargaDocSiNecesario, this loader always expands the node.
                   tNodeActual.Expand()

               End If
           Catch exLog As Log.LogSavedException
               Throw exLog
           Catch ex As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Log.LogSavedException
           Finally
               expedienteNuevo = Nothing
           End Try
       End Sub

#End Region

#End Region

   End Class
