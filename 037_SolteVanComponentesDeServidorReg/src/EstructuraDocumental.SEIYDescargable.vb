' Builds the signer status XML for a document, decides whether a document may be downloaded, loads
' an agent's documents with their signers and authorizations, and wraps a few inserts and updates
' of document structures. Every query runs through Database.Item("DBCentral") using commands built
' by Consultas, and every method uses the same error pattern: a LogSavedException passes through
' unchanged, and any other exception is written to the log file and replaced by a new
' LogSavedException, so each error is logged once. Download checks go from the public
' bDocumentoDescargable through the private overload, which tests the document's state and then
' calls bDocumentoDescargaAutorizada. That method reads the signers and their authorizations.
' getDatosDocumentosAgente returns documents, signers and authorizations together in one DataSet,
' and the table-based bDocumentoDescargaAutorizada overload filters that shape by id_expediente
' and id_documento.
Imports System.Xml
Imports Generic.Databases

Imports SolteVan.ComponentesDeServidor.ConstantesComunes
Imports System.Data.SqlClient
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class EstructuraDocumental
   Inherits MarshalByRefObject

   ''' <summary>
   ''' Devuelve el XML de propiedades del documento con los colegiados firmantes y sus autorizaciones.
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   ''' 
   ''' Nota: Revisado el día 22-11-2019
   ''' </summary>
   ''' <param name="iIdAgente">Id del agente autorizado</param>
   ''' <param name="iIdExpediente">Código del expediente en el registro</param>
   ''' <param name="iIdDocumento">Número de documento en el expediente</param>
   Public Function getSEIEstadoDocumento(ByVal iIdAgente As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
      ' Returns the properties XML with a Colegiados element added under its first Info element.
      ' If the properties XML has no Info element, Item(0) is Nothing, and the AppendChild near
      ' the end throws; that error is logged and rethrown as LogSavedException.
      Try
         Dim sEstado As String = String.Empty
         ' sEstado is passed in empty; whatever GetPropiedadesDocumento does with it is not used
         ' here.
         Dim sXml As String = GetPropiedadesDocumento(iIdAgente, iIdExpediente, iIdDocumento, sEstado)

         Dim xml As New XmlDocument
         xml.LoadXml(sXml)
         Dim dtColegiados As DataTable
         ' The signer table holds both the listed signers and the members of any society, so it is
         ' filtered twice: first to signers, then per society to its members.
         dtColegiados = GetColegiadosFirmantesDocumento(iIdExpediente, iIdDocumento)
         Dim dView As DataView
         dView = dtColegiados.DefaultView
         ' Only rows with a positive type are top-level signers; society members carry
         ' Id_Tipo_Colegiado = -1 and are listed under their society instead.
         dView.RowFilter = "Id_Tipo_Colegiado > 0"

         Dim xmlColegiados As XmlElement = xml.CreateElement("Colegiados")
         Dim xmlColegiado As XmlElement
         Dim xmlColegiadoSociedad As XmlElement

         Dim i As Integer
         Dim j As Integer
         For i = 0 To dView.Count - 1
            xmlColegiado = xml.CreateElement("Colegiado")

            ' Each value passes through CrearElementoXML as text, so a signer becomes
            ' <Colegiado><NumCol/><NombreCol/><TipoCol/><NumSoc/><Autorizacion/>…</Colegiado>.
            CrearElementoXML(xml, xmlColegiado, "NumCol", dView(i)("Id_Colegiado_Actual"))
            CrearElementoXML(xml, xmlColegiado, "NombreCol", dView(i)("Nombre"))
            CrearElementoXML(xml, xmlColegiado, "TipoCol", CStr(dView(i)("Id_Tipo_Colegiado")))
            CrearElementoXML(xml, xmlColegiado, "NumSoc", dView(i)("Id_Sociedad"))

            Dim dSetAutorColegiado As New DataSet
            Dim dbcmdAutorColegiado As IDbCommand
            ' One authorization query runs per signer, so the number of queries grows with the
            ' number of signers and society members.
            dbcmdAutorColegiado = Consultas.dbCmdSelectSEIAutorizacionesDocumentoColegiado(dView(i)("Id_Colegiado_Actual"), iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdAutorColegiado, dSetAutorColegiado, "SEI_Autorizacion")
            ' Autorizacion is "1" only when the query returns a row and its first row's
            ' Autorizacion equals "1". No row, or any other value, gives "0".
            If Not dSetAutorColegiado Is Nothing AndAlso _
               dSetAutorColegiado.Tables(0).Rows.Count > 0 AndAlso _
               dSetAutorColegiado.Tables(0).Rows(0)("Autorizacion") = "1" Then
               CrearElementoXML(xml, xmlColegiado, "Autorizacion", "1")
            Else
               CrearElementoXML(xml, xmlColegiado, "Autorizacion", "0")
            End If
            ' A type above 1 is treated as a society. Its members are the rows with Firma = 1,
            ' type -1 and Id_Sociedad equal to this signer's Id_Colegiado_Actual.
            If CType(dView(i)("Id_Tipo_Colegiado"), Integer) > 1 Then
               Dim dviewSociedades As DataView
               ' A new DataView is used here, so the filter on dView, which the outer loop still
               ' walks, stays intact.
               dviewSociedades = New DataView(dtColegiados)
               dviewSociedades.RowFilter = "Firma = 1 AND Id_Tipo_Colegiado = -1 AND Id_Sociedad = " & dView(i)("Id_Colegiado_Actual")

               For j = 0 To dviewSociedades.Count - 1
                  xmlColegiadoSociedad = xml.CreateElement("ColegiadoSociedad")
                  CrearElementoXML(xml, xmlColegiadoSociedad, "NumCol", dviewSociedades(j)("Id_Colegiado_Actual"))
                  CrearElementoXML(xml, xmlColegiadoSociedad, "NombreCol", dviewSociedades(j)("Nombre"))

                  dSetAutorColegiado = New DataSet
                  dbcmdAutorColegiado = Consultas.dbCmdSelectSEIAutorizacionesDocumentoColegiado(dviewSociedades(j)("Id_Colegiado_Actual"), iIdExpediente, iIdDocumento)
                  Database.Item("DBCentral").GetDataSetFromQuery(dbcmdAutorColegiado, dSetAutorColegiado, "SEI_Autorizacion")
                  If Not dSetAutorColegiado Is Nothing AndAlso _
                     dSetAutorColegiado.Tables(0).Rows.Count > 0 AndAlso _
                     dSetAutorColegiado.Tables(0).Rows(0)("Autorizacion") = "1" Then
                     CrearElementoXML(xml, xmlColegiadoSociedad, "Autorizacion", "1")
                  Else
                     CrearElementoXML(xml, xmlColegiadoSociedad, "Autorizacion", "0")
                  End If

                  ' Each member's element goes inside its society's Colegiado element, after the
                  ' society's own Autorizacion.
                  xmlColegiado.AppendChild(xmlColegiadoSociedad)
               Next

            End If
            xmlColegiados.AppendChild(xmlColegiado)
         Next

         ' The xmlColegiado variable is reused here to hold the Info node that receives the whole
         ' Colegiados list.
         xmlColegiado = xml.GetElementsByTagName("Info").Item(0)
         xmlColegiado.AppendChild(xmlColegiados)

         Return xml.OuterXml

      Catch exLogged As LogSavedException
         ' Rethrowing the already-logged exception keeps the error from being logged a second
         ' time.
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         ' The original exception is recorded only in the log; the caller sees a plain
         ' LogSavedException.
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Retorna los colegiados firmantes del Documento 
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   ''' 
   ''' Nota: Revisado el día 22-11-2019
   ''' </summary>
   ''' <param name="iIdExpediente">Identificador del expediente</param>
   ''' <param name="iIdDocumento">Identificador del documento</param>
   ''' <returns>Datatable con la coleccion de colegiados</returns>
   Private Function GetColegiadosFirmantesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
      ' Returns the first table of the query result, named "Colegiados". The True argument is
      ' passed unchanged to the command builder.
      Try
         Dim dSet As New DataSet
         Dim dbcmd As IDbCommand

         ' Callers filter the returned table's DefaultView, so that filter stays on the table for
         ' as long as it is held.
         dbcmd = Consultas.dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, True)

         Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "Colegiados")
         Return dSet.Tables(0)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Devuelve los colegiados y sociedades de los documentos
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   ''' 
   ''' Nota: Revisado el día 22-11-2019
   ''' </summary>
   ''' <param name="sFiltroDocumentos">Filtro sobre los documentos</param>
   ''' <returns>Datatable con la coleccion de colegiados</returns>
   Private Function GetColegiadosDeDocumentos(ByVal sFiltroDocumentos As String) As DataTable
      ' sFiltroDocumentos is a ready-made boolean expression over the documents alias, such as the
      ' one getDatosDocumentosAgente builds. It is handed unchanged to the command builder.
      Try
         Dim dSet As New DataSet
         Dim dbcmd As IDbCommand

         dbcmd = Consultas.dbCmdSelectColegiadosSociedadesDeDocumentos(sFiltroDocumentos)

         Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "Colegiados")
         Return dSet.Tables(0)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Devuelve las autorizaciones de los documentos
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   ''' 
   ''' Nota: Revisado el día 22-11-2019
   ''' </summary>
   ''' <param name="sFiltroDocumentos">Filtro sobre las autorizaciones</param>
   ''' <returns>Datatable con la coleccion de autorizaciones</returns>
   Private Function GetAutorizacionesAdministracionDeDocumentos(ByVal sFiltroDocumentos As String) As DataTable
      ' Takes the unqualified id_expediente/id_documento expression that getDatosDocumentosAgente
      ' builds, and returns the first table, named "Autorizaciones".
      Try
         Dim dSet As New DataSet
         Dim dbcmd As IDbCommand

         dbcmd = Consultas.dbCmdSelectAutorizacionesDeDocumentos(sFiltroDocumentos)
         Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "Autorizaciones")
         Return dSet.Tables(0)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Devuelve las autorizaciones de un Documento
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   '''
   ''' Nota: Revisado el día 22-11-2019
   ''' </summary>
   ''' <param name="iIdExpediente">Identificador del expediente</param>
   ''' <param name="iIdDocumento">Identificador del documento</param>
   ''' <returns>Datatable con la coleccion de autorizaciones</returns>
   Private Function GetAutorizacionesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
      ' Returns every authorization row of one document. bDocumentoDescargaAutorizada reads
      ' Autorizacion, Id_Colegiado and Ultima_Modificacion_Fecha from it.
      Try
         Dim dSet As New DataSet
         Dim dbcmd As IDbCommand

         dbcmd = Consultas.dbCmdSelectAutorizacionesDocumento(iIdExpediente, iIdDocumento)

         Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "Autorizaciones")

         Return dSet.Tables(0)

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Devuelve los colegiados que han descargado un documento y es a través de la administración
   ''' </summary>
   Public Function GetColegiadosDocumentosDescargadosAdministracion() As DataSet
      ' Returns the whole DataSet, whose single table is named "Colegiados", rather than just the
      ' table as the private helpers do.
      Try
         Dim dSet As New DataSet
         Dim dbcmd As IDbCommand

         dbcmd = Consultas.dbCmdSelectColegiadosDocumentosDescargadosAdministracionParaAviso()

         Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "Colegiados")

         Return dSet

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Runs one update, passing the audit values, that records the download notification for the
   ''' given document. It does not open a transaction of its own.
   ''' </summary>
   Public Sub ActualizarNotificadoDescargaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object)
      Try
         Dim dbcmd As IDbCommand

         dbcmd = Consultas.dbCmdUpdateSEINotificadoDescargaDocumento(iIdExpediente, iIdDocumento, oAuditValues)

         Database.Item("DBCentral").ExecuteQuery(dbcmd)

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      Finally

      End Try
   End Sub
   ''' <summary>
   ''' Public entry that takes the expediente's code instead of its id, converts it through
   ''' Expediente.GetIdExpedienteCodigo, and returns only the yes/no result. The reason code from
   ''' the private overload is dropped.
   ''' </summary>
   Public Function bDocumentoDescargable(ByVal sCodExpediente As String, _
                                         ByVal iIdDocumento As Integer) As Boolean
      Try
         Dim oExpediente As New Expediente(), iIdExpediente As Integer

         iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodExpediente)

         Dim iRazonNoDescargable As Byte = 0
         Return Me.bDocumentoDescargable(iIdExpediente, iIdDocumento, iRazonNoDescargable)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Comprueba que un documento es descargable. 
   ''' Las siguientes condiciones deben cumplirse: 
   '''    - El documento debe estar visado y en el estado Preparado para retirar
   '''    - La modalidad de presentación debe ser inferior a 1
   '''    - La descarga debe estar autorizada. Esto se comprueba a través de la función bDocumentoDescargaAutorizada 
   ''' </summary>
   ''' <param name="iIdExpediente">Identificador del expediente</param>
   ''' <param name="iIdDocumento">Identificador del documento</param>
   ''' <param name="iRazonNoDescargable">Motivo por el que no es descargable (0 si lo es)</param>
   Private Function bDocumentoDescargable(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         Optional ByRef iRazonNoDescargable As Byte = 0) As Boolean
      ' Reason codes written to iRazonNoDescargable: 0 downloadable; 1 not visado or not in the
      ' PreparadoParaRetirar state; 4 Modalidad_Presentacion of 1 or more; 3 not authorized and no
      ' técnico authorized; 2 not authorized although at least one técnico is.
      Dim bDescargable As Boolean = True
      Try
         Dim oDocumento As New Documento(), dtDocumento As DataTable

         ' Rows(0) requires ComprobarVisado to return at least one row. With an empty table the
         ' indexer throws, and the error ends up as a LogSavedException.
         dtDocumento = oDocumento.ComprobarVisado(iIdExpediente, iIdDocumento)

         ' AndAlso skips the state query when Fecha_Visado is null, so an unvisado document gets
         ' reason 1 without a second query.
         If Not dtDocumento.Rows(0)("Fecha_Visado") Is DBNull.Value AndAlso _
            oDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PreparadoParaRetirar) Then

            ' The presentation mode is checked before the authorizations, so a document with mode
            ' 1 or more gets reason 4 even if every signer has authorized.
            If oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "Modalidad_Presentacion") >= 1 Then
               bDescargable = False
               iRazonNoDescargable = 4
            Else
               Dim fechaAutorizacion As DateTime
               Dim bHayAlgunTecnicoAutorizado As Boolean
               ' fechaAutorizacion is only received here and never used.
               ' bHayAlgunTecnicoAutorizado is what separates reason 2 from reason 3.
               If bDocumentoDescargaAutorizada(iIdExpediente, iIdDocumento, fechaAutorizacion, bHayAlgunTecnicoAutorizado) Then
                  bDescargable = True
                  iRazonNoDescargable = 0
               Else
                  bDescargable = False
                  iRazonNoDescargable = 3
                  If bHayAlgunTecnicoAutorizado Then iRazonNoDescargable = 2
               End If
            End If
         Else
            bDescargable = False
            iRazonNoDescargable = 1
         End If
         Return bDescargable
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Decides whether all signers of one document have authorized its download, reading the signers
   ''' and authorizations from the database. It also returns the date of the first authorization row
   ''' and whether anyone at all authorized.
   ''' </summary>
   Public Function bDocumentoDescargaAutorizada(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                Optional ByRef dFechaAutorizacion As DateTime = Nothing, _
                                                Optional ByRef bHayAlgunTecnicoAutorizado As Boolean = False) As Boolean
      Dim dTableColegiadosFirmantesDoc As DataTable, dTableDocumentosAutorizaciones As DataTable
      Dim dViewColegiadosFirmantesDoc As DataView
      Dim bEsDescargable As Boolean = True
      Dim i As Integer
      Dim j As Integer
      Dim dView As DataView
      Try
         ' When the PermitirDescargaDocumentosNoAutorizados setting equals 1, the method returns
         ' True before any query. In that case neither ByRef output is assigned, so
         ' bHayAlgunTecnicoAutorizado keeps the caller's value.
         If System.Configuration.ConfigurationSettings.AppSettings.Get("PermitirDescargaDocumentosNoAutorizados") = 1 Then
            Return True
         End If

         dTableColegiadosFirmantesDoc = GetColegiadosFirmantesDocumento(iIdExpediente, iIdDocumento)
         Dim dViewTecnicosAutorizados, dViewSociedadesAutorizadas As DataView
         dViewColegiadosFirmantesDoc = dTableColegiadosFirmantesDoc.DefaultView
         ' Limits the outer loop to top-level signers; society members (type -1) are reached only
         ' through their society below.
         dViewColegiadosFirmantesDoc.RowFilter = "id_tipo_colegiado>0"


         ' With no authorization rows at all, the result is False and dFechaAutorizacion is left
         ' untouched.
         dTableDocumentosAutorizaciones = GetAutorizacionesDocumento(iIdExpediente, iIdDocumento)
         If Not dTableDocumentosAutorizaciones Is Nothing AndAlso dTableDocumentosAutorizaciones.Rows.Count > 0 Then
            ' The date comes from whichever row the query returns first, not from a search for the
            ' latest one.
            dFechaAutorizacion = dTableDocumentosAutorizaciones.Rows(0).Item("Ultima_Modificacion_Fecha")
            'Se revisa: si el colegiado NO ha tomado NI decisión ,y además ES un Tecnico
            For i = 0 To dViewColegiadosFirmantesDoc.Count - 1
               ' The same DefaultView of the authorization table is refiltered for each signer and
               ' each society member. Each Count is read right after its own filter is set, so the
               ' nested reuse gives consistent counts.
               dViewTecnicosAutorizados = dTableDocumentosAutorizaciones.DefaultView
               dViewTecnicosAutorizados.RowFilter = "Autorizacion = 1 And " & _
                                                    "Id_Colegiado = " & dViewColegiadosFirmantesDoc(i)("Id_Colegiado_Actual")

               ' An individual signer (type 1) without an Autorizacion = 1 row makes the document
               ' non-downloadable. A society without such a row falls back to its members'
               ' authorizations.
               If dViewTecnicosAutorizados.Count = 0 Then
                  'Si no ha habido decisión y es directiva
                  If CType(dViewColegiadosFirmantesDoc(i)("Id_Tipo_Colegiado"), Integer) > 1 Then
                     'Se mira si este colegiado directivo es una SOCIEDAD.
                     'Si lo fuera, las autorizaciones que importan son las de sus empleados
                     dView = New DataView(dTableColegiadosFirmantesDoc)
                     'Para cada técnico de la sociedad, se mira si ha tomado decisión
                     dView.RowFilter = "Firma = 1 And " & _
                                       "Id_Tipo_Colegiado = -1 And " & _
                                       "Id_Sociedad = " & dViewColegiadosFirmantesDoc(i)("Id_Colegiado_Actual")

                     ' There is no early exit, so every member is visited and
                     ' bHayAlgunTecnicoAutorizado ends up True if any one was authorized. Example:
                     ' an authorized member and an unauthorized one give False with the flag True,
                     ' which the caller turns into reason 2. A society with no signing members
                     ' changes nothing.
                     For j = 0 To dView.Count - 1
                        dViewSociedadesAutorizadas = dTableDocumentosAutorizaciones.DefaultView
                        dViewSociedadesAutorizadas.RowFilter = "Autorizacion = 1 And " & _
                                                               "Id_Colegiado = " & dView(j)("Id_Colegiado_Actual")
                        If dViewSociedadesAutorizadas.Count = 0 Then
                           bEsDescargable = False
                        Else
                           bHayAlgunTecnicoAutorizado = True
                        End If
                     Next
                  Else
                     'Se condiciona bEsDescargable cuando SI es un técnico que no está autorizado  
                     bEsDescargable = False
                  End If
               Else
                  ' The loop keeps going after a failure for the same reason, so the flag reflects
                  ' every signer.
                  bHayAlgunTecnicoAutorizado = True
               End If
            Next
         Else
            bEsDescargable = False
         End If

         Return bEsDescargable

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try

   End Function
   ''' <summary>
   ''' Table-based variant for checking many documents without a query each: both tables may hold
   ''' rows for several documents and are narrowed to this expediente and documento. It gives no
   ''' date or flag back, and it stops at the first missing authorization.
   ''' </summary>
   Public Function bDocumentoDescargaAutorizada(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal dTableDocumentosColegiados As DataTable, _
                                                ByVal dtableDocumentosAutorizaciones As DataTable) As Boolean
      Dim bEsDescargable As Boolean = True
      Dim i As Integer
      Dim j As Integer
      Dim dView As DataView
      Dim dViewDocumentosColegiados As DataView
      Dim dViewDocumentosAutorizacion As DataView
      Try
         ' The configuration switch has the same effect as in the other overload: when it equals
         ' 1, the result is True without any check.
         If System.Configuration.ConfigurationSettings.AppSettings.Get("PermitirDescargaDocumentosNoAutorizados") = 1 Then
            Return True
         End If

         ' The emptiness test runs on the full authorization table before the document filter. If
         ' rows exist only for other documents, the loop still runs against an empty filtered
         ' table, and any signer or member it reaches fails.
         If Not dtableDocumentosAutorizaciones Is Nothing AndAlso dtableDocumentosAutorizaciones.Rows.Count > 0 Then

            dViewDocumentosColegiados = New DataView(dTableDocumentosColegiados)
            dViewDocumentosColegiados.RowFilter = "id_expediente=" & iIdExpediente.ToString() & _
                                                  " And id_documento=" & iIdDocumento.ToString()
            ' ToTable copies the matching rows into new tables, and the ByVal parameters are
            ' pointed at them. The caller's tables and their DefaultViews are never filtered here.
            dTableDocumentosColegiados = dViewDocumentosColegiados.ToTable.Copy()

            dViewDocumentosAutorizacion = New DataView(dtableDocumentosAutorizaciones)
            dViewDocumentosAutorizacion.RowFilter = "id_expediente=" & iIdExpediente.ToString() & _
                                                    " And id_documento=" & iIdDocumento.ToString()
            dtableDocumentosAutorizaciones = dViewDocumentosAutorizacion.ToTable.Copy()

            'Se revisa si el colegiado NO ha tomado NI decisión y además ES un Tecnico
            For i = 0 To dTableDocumentosColegiados.Rows.Count - 1
               ' Reusing the DefaultView is consistent because its RowFilter is set again before
               ' each Count.
               dView = dtableDocumentosAutorizaciones.DefaultView
               dView.RowFilter = "Autorizacion = 1 And " & _
                                 "Id_Colegiado = " & dTableDocumentosColegiados.Rows(i)("Id_Colegiado_Actual")
               If dView.Count = 0 Then
                  If CType(dTableDocumentosColegiados.Rows(i)("Id_Tipo_Colegiado"), Integer) > 1 Then
                     'Se mira si este colegiado directivo es una SOCIEDAD.
                     'Si lo fuera, las autorizaciones que importan son las de sus empleados
                     dViewDocumentosColegiados = dTableDocumentosColegiados.DefaultView
                     'Para cada técnico de la sociedad, se mira si ha tomado decisión
                     dViewDocumentosColegiados.RowFilter = "Firma = 1 And " & _
                                                           "Id_Tipo_Colegiado = -1 And " & _
                                                           "Id_Sociedad = " & dTableDocumentosColegiados.Rows(i)("Id_Colegiado_Actual")

                     For j = 0 To dViewDocumentosColegiados.Count - 1
                        dView = dtableDocumentosAutorizaciones.DefaultView
                        dView.RowFilter = "Autorizacion = 1 And " & _
                                          "Id_Colegiado = " & dViewDocumentosColegiados(j)("Id_Colegiado_Actual")

                        ' The first member without an Autorizacion = 1 row ends both loops: Exit
                        ' For leaves the member loop, and the check after it leaves the signer
                        ' loop.
                        If dView.Count = 0 Then
                           bEsDescargable = False
                           Exit For
                        End If
                     Next
                     If Not bEsDescargable Then Exit For
                  Else
                     'Si es un técnico que no está autorizado, deja de ser descargable 
                     bEsDescargable = False
                     Exit For
                  End If
               End If
            Next
         Else
            ' With no authorization rows at all, the document is never downloadable here.
            bEsDescargable = False
         End If
         Return bEsDescargable
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Reports whether the agent has downloaded the document. When a row exists, sFechaDescarga
   ''' receives the first row's Fecha_Descarga converted to a string; otherwise it is left unchanged
   ''' and the result is False.
   ''' </summary>
   Friend Function bDocumentoDescargado(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByVal iIdAgente As Integer, _
                                      ByRef sFechaDescarga As String) As Boolean
      Dim dbcmdSelectDescargasDocumento As IDbCommand
      Try
         dbcmdSelectDescargasDocumento = Consultas.dbCmdSelectDescargasDocumento(iIdExpediente, iIdDocumento, iIdAgente)
         Dim dSet As DataSet

         dSet = New DataSet
         Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDescargasDocumento, dSet, "Descargas")

         If Not (dSet Is Nothing) AndAlso dSet.Tables(0).Rows.Count > 0 Then
            sFechaDescarga = dSet.Tables(0).Rows(0)("Fecha_Descarga")
            Return True
         Else
            Return False
         End If

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Returns the external agent's data in a DataSet with one table named "Agente".
   ''' </summary>
   Private Function getDatosAgente(ByVal iIdAgente As Integer) As DataSet
      Try
         Dim dsetAgente As New DataSet
         Dim dbCmd As IDbCommand

         dbCmd = Consultas.dbCmdSelectAgenteExterno(iIdAgente)
         Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetAgente, "Agente")

         Return dsetAgente

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Same as getDatosAgente, but the agent is looked up by entity id; the table is also named
   ''' "Agente".
   ''' </summary>
   Private Function getDatosAgenteEntidad(ByVal iIdEntidad As Integer) As DataSet
      Try
         Dim dsetAgente As New DataSet
         Dim dbCmd As IDbCommand

         dbCmd = Consultas.dbCmdSelectAgenteExternoEntidad(iIdEntidad)
         Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetAgente, "Agente")

         Return dsetAgente

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function
   ''' <summary>
   ''' Returns a DataSet with three tables: the agent's documents in the date range, optionally
   ''' narrowed to one concello; the signers and society members of those documents; and their
   ''' authorizations. All three are built from the same document list.
   ''' </summary>
   Public Function getDatosDocumentosAgente(ByVal sFechaInicial As String, _
                                            ByVal sFechaFinal As String, _
                                            ByVal sQuery As String, _
                                            ByVal iIdConcello As Integer, _
                                            ByVal iIdAgente As Integer) As DataSet
      Dim dsDocumentosAgente As DataSet
      Dim dbCmdSelectDocumentosAgente As IDbCommand
      Dim oDocumento As New Documento, dRow As DataRow
      Dim sWh As String, sWhAut As String

      Try

         'Recuperamos los documentos
         dsDocumentosAgente = New DataSet
         ' sQuery, the two date strings and the agent id go to the command builder unchanged.
         dbCmdSelectDocumentosAgente = Consultas.dbCmdSelectDocumentosAgente(sFechaInicial, sFechaFinal, sQuery, iIdAgente)
         Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosAgente, dsDocumentosAgente, "Documentos")

         'A los dataset construido antes de que aparezcan las revisiones, en el caso que sean modificación o datos posteriores, se les quita el campo con la información de los tipos de modificaciones, con este código es restablece la situación.
         oDocumento.ConstruyeCampoTituloConPrefijosTiposModificaciones(dsDocumentosAgente.Tables("Documentos"))
         dsDocumentosAgente.Tables("Documentos").Columns("Titulo").ColumnName = "titulo_documento"
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("nuevo_documento")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("modificaciones")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("sustancial")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("afectan_edificacion")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("no_afectan_edificacion")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("documentacion_adicional")
         dsDocumentosAgente.Tables("Documentos").Columns.Remove("id_tipo_autorizacion_municipal")
         ' AcceptChanges marks the reshaped rows as unchanged, so the returned table holds no
         ' pending row edits.
         dsDocumentosAgente.Tables("Documentos").AcceptChanges()

         ' Zero or a negative id means no concello filter.
         If iIdConcello > 0 Then
            Dim dview As New DataView(dsDocumentosAgente.Tables("Documentos"))
            dview.RowFilter = "id_concello=" & iIdConcello.ToString
            ' Tables.Remove finds "Documentos" even though the case differs. The ToTable result
            ' keeps the source table's name, so Tables("Documentos") still resolves after the
            ' swap.
            dsDocumentosAgente.Tables.Remove("documentos")
            dsDocumentosAgente.Tables.Add(dview.ToTable.Copy())
         End If

         'Agrego el dataset de Colegiados y sociedades de los documentos
         'y el DataSet de condición de autorización
         sWh = "((documentos.id_expediente=0) "
         ' The "id_expediente=0" seed keeps both expressions valid when there are no documents.
         ' Each document then adds one Or term, so sWh filters on the documents alias and sWhAut
         ' on bare columns.
         sWhAut = "((id_expediente=0)"
         ' Example: documents (10,1) and (10,2) give sWhAut = "((id_expediente=0) Or
         ' (id_expediente =10 And id_documento=1) Or (id_expediente =10 And id_documento=2))". The
         ' expression grows by one term per document.
         For Each dRow In dsDocumentosAgente.Tables("Documentos").Rows
            sWh = sWh & " Or (documentos.id_expediente =" & dRow("id_expediente") & _
                  " And documentos.id_documento=" & dRow("id_documento") & ")"

            sWhAut = sWhAut & " Or (id_expediente =" & dRow("id_expediente") & " And id_documento=" & dRow("id_documento") & ")"
         Next
         sWh = sWh & ")"
         sWhAut = sWhAut & ")"
         ' Copy is needed because a DataTable can belong to only one DataSet, and the helper's
         ' table still belongs to the helper's DataSet. The added tables keep the names
         ' "Colegiados" and "Autorizaciones".
         dsDocumentosAgente.Tables.Add(GetColegiadosDeDocumentos(sWh).Copy)
         dsDocumentosAgente.Tables.Add(GetAutorizacionesAdministracionDeDocumentos(sWhAut).Copy)
         Return dsDocumentosAgente


      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Appends a child element named sElemento to xmlRaiz. InnerText stores the value as escaped
   ''' text, so characters such as &lt; or &amp; in names cannot change the XML structure.
   ''' </summary>
   Private Sub CrearElementoXML(ByRef xml As XmlDocument, ByRef xmlRaiz As XmlElement, ByVal sElemento As String, ByVal sValor As String)
      Try

         Dim nodo As XmlElement
         nodo = xml.CreateElement(sElemento)

         nodo.InnerText = sValor
         xmlRaiz.AppendChild(nodo)

      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Sub

   ''' <summary>
   ''' Devuelve el identificador de la nueva estructura introducida
   ''' 
   ''' UBICACION: Aplicacion que usa los soltevan. 
   '''  
   ''' Nota: Revisado el día 12-11-2020
   ''' </summary>
   Public Function InsertarUnaEstructura(ByVal dbTrans As IDbTransaction, _
                                         ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal sIdPadre As String, _
                                         ByVal sIdDocumentacion As String, _
                                         ByVal iIdTipoEstructura As Integer, _
                                         ByVal sTitulo As String, _
                                         ByVal iEnvioCompleto As Integer, _
                                         ByVal oAuditValues() As Object) As Integer
      ' Delegates to m_oEstructuraDocBBDD inside the caller's transaction, passing Nothing for the
      ' argument after sIdDocumentacion, and returns the id that call produces.
      Try
         Return m_oEstructuraDocBBDD.InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, _
                                                   sIdPadre, sIdDocumentacion, Nothing, _
                                                   iIdTipoEstructura, sTitulo, iEnvioCompleto, oAuditValues)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Function

   ''' <summary>
   ''' Updates the trace data of one structure (import origin, original structure id and order)
   ''' together with the audit values.
   ''' </summary>
   Public Function UpdateEstructuraDocumentalInformacionTraza(ByVal dbtrans As System.Data.IDbTransaction, _
                                                   ByVal iIdEstructura As Integer, _
                                                   ByVal iImportadaVersionProcedencia As Integer, _
                                                   ByVal iIdEstructuraOriginal As Integer, _
                                                   ByVal iOrden As Integer, _
                                                   ByVal oAuditValues() As Object) As Integer
      Dim iRet As Integer
      Try
         Dim dbCmd As IDbCommand
         dbCmd = Consultas.dbCmdUpdateEstructuraDocumentalInformacionTraza(iIdEstructura, iImportadaVersionProcedencia, iIdEstructuraOriginal, iOrden, oAuditValues)
         ' Binding the command to dbtrans makes this update commit or roll back with the rest of
         ' the caller's transaction.
         dbCmd.Transaction = dbtrans
         Database.Item("DBCentral").ExecuteQuery(dbCmd)
      Catch exLogged As LogSavedException
         Throw exLogged
      Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
         Throw New LogSavedException()
      End Try
      Return iRet
   End Function
End Class
