' Serves an agent-facing download service for documents. It checks an agent's password, IP and
' access to a document, reports a document's download properties as XML, confirms a download by
' deleting its temporary zip, records members' download authorizations, and writes download and
' activity logs. Replies to callers are built by CrearXmlResponse, with code "0" for success and
' "1" for failure, and the response-parsing overload of InsertarLogActividad reads that code back
' to set its success flag. Overloads that take an expediente code resolve it to an id through
' Expediente.GetIdExpedienteCodigo and then delegate to the id overload. The two methods that
' answer the caller directly turn failures into a False or empty return plus an error response,
' while the others log unexpected errors and throw LogSavedException.
#Region "Imports"

Imports System.Collections
Imports System.Data.OleDb
Imports System.Xml
Imports System.IO

Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Security
Imports System.Web
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log

#End Region

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Métodos 'Públicos'"

#Region "Códigos de Respuesta y Descargas"

    ''' <summary>
    ''' Deletes the temporary zip named after sIdDescarga from the folder configured as
    ''' "CompressionPathConcellos" and answers through sXmlResponse. A download id of "abc" targets
    ''' "&lt;folder&gt;\abc.zip". The agent, expediente and document ids take no part in the lookup.
    ''' </summary>
    Public Function ConfirmacionDescargaDocumento(iIdAgente As Integer, iIdExpediente As Integer, iIdDocumento As Integer, sIdDescarga As String, ByRef sXmlResponse As String) As Boolean

        Try

            Dim sRutaZip As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")
            Dim sFullPath As String

            'Eliminamos el archivo temporal zip del servidor (de nombre) sIdDescarga
            sFullPath = IO.Path.Combine(sRutaZip, sIdDescarga & ".zip")
            ' The file is only deleted when bRutaDentroDeCarpeta accepts the combined path for the
            ' configured folder and the file exists. Otherwise the caller gets code "1" and False,
            ' so repeating a confirmation after the file was removed fails.
            If sFullPath <> "" AndAlso bRutaDentroDeCarpeta(sRutaZip, sFullPath) AndAlso IO.File.Exists(sFullPath) Then
                Try
                    ' A failed delete is ignored, and the call is still answered with code "0" and
                    ' True.
                    IO.File.Delete(sFullPath)
                Catch ex As Exception
                    'Si no se borra, no pasa nada  (lo borrará el proceso que elimina los termporales)
                End Try
            Else
                sXmlResponse = CrearXmlResponse("1", "El archivo indicado con el Id de descarga no existe", Nothing)
                Return False
            End If

            sXmlResponse = CrearXmlResponse("0", "", Nothing)
            Return True

        Catch exLog As LogSavedException
            ' On this path only the return value reports the failure, and sXmlResponse keeps the
            ' value it had on entry.
            Return False
        Catch ex As Exception
            ' Every exception is caught here and turned into False, so this method does not throw
            ' to its caller.
            LogServer.SaveErrorInLogFile(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds an "Info" element that tells whether the document exists, whether it can be
    ''' downloaded, whether this agent has downloaded it and when, which municipality its expediente
    ''' belongs to, and why download is refused. The element is the return value, while sXmlResponse
    ''' carries the call status built by CrearXmlResponse.
    ''' </summary>
    Public Function GetPropiedadesDocumento(iIdAgente As Integer, iIdExpediente As Integer, iIdDocumento As Integer, ByRef sXmlResponse As String) As String

        Dim oExpediente As Expediente = New Expediente()
        Dim oDocumento As Documento = Nothing

        Try

            Dim xml As XmlDocument
            Dim xmlElemento As XmlElement
            Dim sFechaDescarga As String

            xml = New XmlDocument
            xmlElemento = xml.CreateElement("Info")
            sFechaDescarga = ""

            oDocumento = New Documento

            'Comprobamos si el documento existe
            Dim bDocumento As Boolean = oDocumento.bExisteDocumento(iIdExpediente, iIdDocumento)

            'Cuando el documento no existe, no se devuelven las propiedades para descargarlo
            If Not bDocumento Then
                ' For a missing document all nine children are still written, as zeros and empty
                ' strings, so callers always see the same shape. This early return leaves
                ' sXmlResponse unchanged.
                CrearElementoXML(xml, xmlElemento, "Existe", "0")
                CrearElementoXML(xml, xmlElemento, "Descargable", "0")
                CrearElementoXML(xml, xmlElemento, "Descargado", "0")
                CrearElementoXML(xml, xmlElemento, "FechaDescarga", sFechaDescarga)
                CrearElementoXML(xml, xmlElemento, "IdConcello", "0")
                CrearElementoXML(xml, xmlElemento, "Concello", "")
                CrearElementoXML(xml, xmlElemento, "IdMotivoNoDescargable", "")
                CrearElementoXML(xml, xmlElemento, "Descripcion_MotivoNoDescargable_Castellano", "")
                CrearElementoXML(xml, xmlElemento, "Descripcion_MotivoNoDescargable_Gallego", "")
                xml.AppendChild(xmlElemento)
                Return xml.OuterXml
            Else
                CrearElementoXML(xml, xmlElemento, "Existe", "1")
            End If


            'Si el documento existe, comprobamos el resto de campos

            Dim iMotivoNoDescargable As Byte

            'Comprobamos si es descargable (autorizado+pago)
            Dim bEsDescargable As Boolean = bDocumentoDescargable(iIdExpediente, iIdDocumento, iMotivoNoDescargable)

            ' The refusal reason is read from iMotivoNoDescargable after bDocumentoDescargable has
            ' run. It starts at 0, and 0 later becomes empty reason fields.
            If bEsDescargable Then
                CrearElementoXML(xml, xmlElemento, "Descargable", "1")
            Else
                CrearElementoXML(xml, xmlElemento, "Descargable", "0")
            End If

            ' FechaDescarga receives sFechaDescarga as it stands after this call, and it starts as
            ' an empty string.
            If bDocumentoDescargado(iIdExpediente, iIdDocumento, iIdAgente, sFechaDescarga) Then
                CrearElementoXML(xml, xmlElemento, "Descargado", "1")
            Else
                CrearElementoXML(xml, xmlElemento, "Descargado", "0")
            End If

            CrearElementoXML(xml, xmlElemento, "FechaDescarga", sFechaDescarga)

            ' IdConcello and Concello come from the expediente rather than the document, so every
            ' document of one expediente reports the same municipality.
            CrearElementoXML(xml, xmlElemento, "IdConcello", CStr(oExpediente.GetIdAreaMunicipioDeExpediente(iIdExpediente)))

            CrearElementoXML(xml, xmlElemento, "Concello", oExpediente.GetMunicipioDeExpediente(iIdExpediente))

            'Si el documento tiene algún motivo de no ser descargable, lo devolvemos
            CrearElementoXML(xml, xmlElemento, "IdMotivoNoDescargable", CStr(IIf(iMotivoNoDescargable = 0, "", iMotivoNoDescargable.ToString())))
            ' The IIf on the previous line turns reason 0 into an empty id, and a reason of 3
            ' becomes "3". The descriptions use language 1 here and 2 on the next line.
            ' DameMotivosNoDescargable returns "" for any code outside its four cases.
            CrearElementoXML(xml, xmlElemento, "Descripcion_MotivoNoDescargable_Castellano", DameMotivosNoDescargable(iMotivoNoDescargable, 1))
            CrearElementoXML(xml, xmlElemento, "Descripcion_MotivoNoDescargable_Gallego", DameMotivosNoDescargable(iMotivoNoDescargable, 2))

            xml.AppendChild(xmlElemento)

            ' sXmlResponse is set to code "0" only on this path, and the Info element returned
            ' below is the actual payload.
            sXmlResponse = CrearXmlResponse("0", "", Nothing)

            Return xml.OuterXml

        Catch exLog As LogSavedException
            ' Both failure paths return an empty string in place of the Info XML, and put code "1"
            ' with a fixed user-facing message in sXmlResponse.
            sXmlResponse = CrearXmlResponse("1", "Se ha producido un error procesando la solicitud. En caso de repetirse, póngase en contacto con el área de informática del TORTAFEN", Nothing)
            Return ""
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            sXmlResponse = CrearXmlResponse("1", "Se ha producido un error procesando la solicitud. En caso de repetirse, póngase en contacto con el área de informática del TORTAFEN", Nothing)
            Return ""

        Finally

            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Maps a download-refusal code to a fixed message. Language 2 selects the Galician text, and
    ''' any other language value, including 1, gets the Spanish text. Codes outside the four
    ''' EstadosDescarga cases return "".
    ''' </summary>
    Private Function DameMotivosNoDescargable(iRazon As Byte, iIdIdioma As Byte) As String
        Try
            Select Case iRazon
                Case EstadosDescarga.NoTramitado
                    If iIdIdioma = 2 Then
                        Return "Traballo aínda non tramitado no Colexio."
                    Else
                        Return "Traballo aún no tramitado en el Colexio."
                    End If
                Case EstadosDescarga.TecnicoSinAutorizar
                    If iIdIdioma = 2 Then
                        Return "Traballo non autorizado por algún dos técnicos."
                    Else
                        Return "Traballo no autorizado por alguno de los técnicos."
                    End If
                Case EstadosDescarga.NoAutorizado
                    If iIdIdioma = 2 Then
                        Return "Traballo non autorizado."
                    Else
                        Return "Traballo no autorizado."
                    End If
                Case EstadosDescarga.NoAdaptadoProtocolo
                    If iIdIdioma = 2 Then
                        Return "Traballo non estructurado conforme ao protocolo de intercambio."
                    Else
                        Return "Traballo no estructurado conforme al protocolo de intercambio."
                    End If
                Case Else
                    Return ""
            End Select
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Resolves the expediente code to its id and delegates. If the lookup fails, it returns the
    ''' text "False" (CStr(False)) instead of an Info element and leaves sXmlResponse as it was, so
    ''' callers can receive "False" as well as "".
    ''' </summary>
    Public Function GetPropiedadesDocumento(iIdAgente As Integer, sCodExpediente As String, iIdDocumento As Integer, ByRef sXmlResponse As String) As String
        Dim oExpediente As Expediente = Nothing
        Try
            oExpediente = New Expediente
            Dim iIdExpediente As Integer = oExpediente.GetIdExpedienteCodigo(sCodExpediente)
            Return GetPropiedadesDocumento(iIdAgente, iIdExpediente, iIdDocumento, sXmlResponse)
        Catch exLog As LogSavedException
            Return CStr(False)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Return CStr(False)
        Finally
            If Not oExpediente Is Nothing Then
                oExpediente = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Permisos Agente"

    ''' <summary>
    ''' Checks the password only. The empty IP passed on makes the three-argument overload skip its
    ''' IP check.
    ''' </summary>
    Public Function bTienePermisosAgente(iIdAgente As Integer, sPassword As String) As Boolean
        Try
            Return bTienePermisosAgente(iIdAgente, sPassword, "")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Grants access only when the agent exists and its first returned row passes the IP check and
    ''' then the password check. Unknown agents get False, while query errors are logged and
    ''' rethrown as LogSavedException rather than returned as False.
    ''' </summary>
    Public Function bTienePermisosAgente(iIdAgente As Integer, sPassword As String, sIp As String) As Boolean

        Dim oQuery As IDbCommand = Nothing

        Try
            Dim oDatasetAgentes As New DataSet
            oQuery = Consultas.dbCmdSelectAgenteExterno(iIdAgente)
            ' The agent is loaded from DBCentral into a table named "Agente", and only the first
            ' row of that table is examined.
            Database.item("DBCentral").GetDataSetFromQuery(oQuery, oDatasetAgentes, "Agente")
            If Not oDatasetAgentes Is Nothing AndAlso oDatasetAgentes.Tables("Agente").Rows.Count > 0 Then

                'Comprobar la IP
                If sIp <> "" Then
                    If Not String.IsNullOrEmpty(oDatasetAgentes.Tables("Agente").Rows(0)("ips_vinculadas").ToString) AndAlso Array.IndexOf(oDatasetAgentes.Tables("Agente").Rows(0)("ips_vinculadas").ToString.Replace(" ", "").Split(","c), sIp) = -1 Then
                        'No autorizada la IP
                        Return False
                    End If
                End If

                'Comprobar la contraseña
                If oDatasetAgentes.Tables("Agente").Rows(0)("Contraseña") = sPassword Then
                    Return True
                End If
            End If
            Return False

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed whether the check passes, fails or throws.
            If Not oQuery Is Nothing Then
                oQuery.Dispose()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Decides access with a per-agent filter. The agent must exist with Activo equal to "1", and
    ''' the text in its "Query" column is handed to dbCmdSelectHayDocumento along with the
    ''' expediente and document ids.
    ''' </summary>
    Public Function bTienePermisosAgenteDocumento(iIdAgente As Integer, iIdExpediente As Integer, iIdDocumento As Integer) As Boolean
        Try
            Dim oDatasetAgentes As New DataSet
            oDatasetAgentes = getDatosAgente(iIdAgente)
            Dim sQuery As String
            ' An inactive agent, or one with no row in getDatosAgente's result, gets False before
            ' any document query runs.
            If Not oDatasetAgentes Is Nothing AndAlso oDatasetAgentes.Tables("Agente").Rows.Count > 0 AndAlso oDatasetAgentes.Tables("Agente").Rows(0)("Activo") = "1" Then
                sQuery = CStr(oDatasetAgentes.Tables("Agente").Rows(0)("Query"))
            Else
                Return False
            End If

            Dim oQuery As IDbCommand
            oQuery = Consultas.dbCmdSelectHayDocumento(iIdExpediente, iIdDocumento, sQuery)
            ' Access is granted only when the scalar equals exactly 1, and zero or any other count
            ' gives False.
            If Database.item("DBCentral").GetScalarFromQuery(oQuery) = 1 Then
                Return True
            Else
                Return False
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Resolves the code to an id before delegating, and lookup failures follow the same
    ''' log-and-rethrow handling.
    ''' </summary>
    Public Function bTienePermisosAgenteDocumento(iIdAgente As Integer, sCodExpediente As String, iIdDocumento As Integer) As Boolean

        Dim oExpediente As Expediente
        Dim iIdExpediente As Integer

        Try

            oExpediente = New Expediente
            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodExpediente)

            Return bTienePermisosAgenteDocumento(iIdAgente, iIdExpediente, iIdDocumento)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the standard reply: a "Response" root holding CodigoRespuesta and MensajeError, plus
    ''' a ParamResponse list only when oParams is given and the code is "0". Code "0" with params
    ''' {"a","b"} gives two Param children, while code "1" drops the params.
    ''' </summary>
    Public Function CrearXmlResponse(sCodRespuesta As String, Optional sError As String = "", Optional oParams As ArrayList = Nothing) As String
        Try
            Dim xml As XmlDocument
            Dim xmlElemento As XmlElement
            Dim xmlParams As XmlElement
            Dim sParam As String

            xml = New XmlDocument
            xmlElemento = xml.CreateElement("Response")
            CrearElementoXML(xml, xmlElemento, "CodigoRespuesta", sCodRespuesta)
            CrearElementoXML(xml, xmlElemento, "MensajeError", sError)

            If Not oParams Is Nothing AndAlso sCodRespuesta = "0" Then
                xmlParams = xml.CreateElement("ParamResponse")
                ' Each item is converted to String for the loop variable. An item that cannot be
                ' converted throws, and the error is logged and rethrown as LogSavedException.
                For Each sParam In oParams
                    CrearElementoXML(xml, xmlParams, "Param", sParam)
                Next
                xmlElemento.AppendChild(xmlParams)
            End If

            xml.AppendChild(xmlElemento)

            Return xml.OuterXml

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Appends a download record for this agent, expediente and document, numbered one above the
    ''' current maximum order for that combination. With a maximum of 3, the new row gets order 4.
    ''' </summary>
    Public Sub InsertarLogDescargas(iIdAgente As Integer, iIdExpediente As Integer, iIdDocumento As Integer, oAuditValues() As Object)
        Dim oQuery As IDbCommand
        Try
            '1. Buscar el máximo iOrden de la tabla de "Agentes_Descargas" para el Agente, Expediente y Documento
            oQuery = Consultas.dbCmdSelectMaxDescargaDocumento(iIdExpediente, iIdDocumento, iIdAgente)
            Dim iMaximoValor As Integer = CInt(Database.item("DBCentral").GetScalarFromQuery(oQuery))

            'sumar uno
            'insertar un nuevo log
            oQuery = Consultas.dbCmdInsertSEILogDescargas(iIdAgente, iIdExpediente, iIdDocumento, iMaximoValor + 1, oAuditValues)

            Database.item("DBCentral").ExecuteQuery(oQuery)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the expediente code to its id first, and the record itself is written by the id
    ''' overload.
    ''' </summary>
    Public Sub InsertarLogDescargas(iIdAgente As Integer, sCodExpediente As String, iIdDocumento As Integer, oAuditValues() As Object)
        Try
            Dim oExpediente As Expediente = New Expediente
            Dim iIdExpediente As Integer = oExpediente.GetIdExpedienteCodigo(sCodExpediente)
            InsertarLogDescargas(iIdAgente, iIdExpediente, iIdDocumento, oAuditValues)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes one activity row holding the given success flag, the class and method names, and the
    ''' raw request and response XML.
    ''' </summary>
    Public Sub InsertarLogActividad(iIdAgente As Integer, iExito As Integer, sClase As String, sMetodo As String, sXmlRequest As String, sXmlResponse As String, oAuditValues() As Object)
        Dim oQuery As IDbCommand
        Try
            'insertar un nuevo log
            oQuery = Consultas.dbCmdInsertSEILogActividad(iIdAgente, iExito, sClase, sMetodo, sXmlRequest, sXmlResponse, oAuditValues)

            Database.item("DBCentral").ExecuteQuery(oQuery)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Derives the success flag from a response in the CrearXmlResponse format. Code "1" stores 0,
    ''' and any other code, including "0", stores 1.
    ''' </summary>
    Public Sub InsertarLogActividad(iIdAgente As Integer, sClase As String, sMetodo As String, sXmlRequest As String, sXmlResponse As String, oAuditValues() As Object)
        Try
            'Mirar el valor de CodigoRespuesta
            Dim xmlResponse As New XmlDocument
            ' With no resolver, LoadXml does not fetch external resources that the response text
            ' refers to.
            xmlResponse.XmlResolver = Nothing
            xmlResponse.LoadXml(sXmlResponse)
            Dim iExito As Integer

            ' Only the first CodigoRespuesta element counts. If there is none, Item(0) gives
            ' Nothing and reading InnerText throws, so the error is logged, rethrown as
            ' LogSavedException, and no activity row is written.
            If xmlResponse.GetElementsByTagName("CodigoRespuesta").Item(0).InnerText = "1" Then
                iExito = 0
            Else
                iExito = 1
            End If
            InsertarLogActividad(iIdAgente, iExito, sClase, sMetodo, sXmlRequest, sXmlResponse, oAuditValues)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Records one member's yes or no for a document and then updates the document's
    ''' send-to-administration state. A member not among the rows returned by
    ''' dbCmdSelectColegiadosDeDocumento gets False, and nothing is written.
    ''' </summary>
    Public Function AutorizarDescargaDocumento(iIdColegiado As Integer, iIdExpediente As Integer, iIdDocumento As Integer, iAutorizacion As Integer) As Boolean
        Dim oDatasetColDoc As DataSet
        Dim oDatasetAutorizacion As DataSet
        Dim oQuery As IDbCommand
        Try
            'Comprobamos que el colegiado es firmante del documento 
            oDatasetColDoc = New DataSet
            oQuery = Consultas.dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, True)
            Database.item("DBCentral").GetDataSetFromQuery(oQuery, oDatasetColDoc, "Colegiado_Documento")
            ' The member filter is built as "Id_Colegiado_Actual = <id>" and run with
            ' DataTable.Select on the first table of the result.
            If Not oDatasetColDoc Is Nothing AndAlso oDatasetColDoc.Tables(0).Select("Id_Colegiado_Actual = " & iIdColegiado).Length > 0 Then

                'Miramos si el colegiado ha emitido o no autorizacion sobre el documento (Sí o No)
                oDatasetAutorizacion = New DataSet
                oQuery = Consultas.dbCmdSelectSEIAutorizacionesDocumentoColegiado(iIdColegiado, iIdExpediente, iIdDocumento)
                Database.item("DBCentral").GetDataSetFromQuery(oQuery, oDatasetAutorizacion, "SEI_Autorizacion")

                'Si el colegiado ha autorizado, actualizarle su respuesta, sino crearselo
                If Not oDatasetAutorizacion Is Nothing AndAlso oDatasetAutorizacion.Tables(0).Rows.Count > 0 Then

                    ' A row found for this member, expediente and document is updated; otherwise a
                    ' new row is inserted. In both cases the audit value is the member's own id as
                    ' text.
                    oQuery = Consultas.dbCmdUpdateSEIAutorizacionDocumento(iIdColegiado, iIdExpediente, iIdDocumento, iAutorizacion, New Object() {iIdColegiado.ToString})
                    Database.item("DBCentral").ExecuteQuery(oQuery)
                Else
                    oQuery = Consultas.dbCmdInsertSEIAutorizacionDocumento(iIdColegiado, iIdExpediente, iIdDocumento, iAutorizacion, New Object() {iIdColegiado.ToString})
                    Database.item("DBCentral").ExecuteQuery(oQuery)
                End If

                'Actualizar el documento (con el envio a la administración y su estado)
                Dim oDoc As New Documento

                'Si NO ES DELEGACIÓN PREVIA (todos los colegiados autorizados Y ha pagado)
                If iAutorizacion = 1 Then
                    ' A yes marks the document as sent (1) only when bDocumentoDescargaAutorizada
                    ' accepts it. Any value other than 1 marks it as not sent (0) at once, so a
                    ' single refusal from one member clears the state.
                    If bDocumentoDescargaAutorizada(iIdExpediente, iIdDocumento, DateTime.MinValue, False) Then
                        oDoc.ActualizarDocumentoEnvioAdministracion(Nothing, iIdExpediente, iIdDocumento, 1, New Object() {iIdColegiado.ToString})
                    End If
                Else
                    'Si algún colegiado le ha dado a NO
                    oDoc.ActualizarDocumentoEnvioAdministracion(Nothing, iIdExpediente, iIdDocumento, 0, New Object() {iIdColegiado.ToString})
                End If


            Else
                Return False
            End If

            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs the same signer check and insert-or-update as the four-argument overload, but the audit
    ''' value is sUsuario, and the document's send-to-administration state is never touched here.
    ''' </summary>
    Public Function AutorizarDescargaDocumento(iIdColegiado As Integer, iIdExpediente As Integer, iIdDocumento As Integer, iAutorizacion As Integer, sUsuario As String) As Boolean
        Dim oDatasetColDoc As DataSet
        Dim oDatasetAutorizacion As DataSet
        Dim oQuery As IDbCommand
        Try
            'Comprobamos que el colegiado es firmante del documento 
            oDatasetColDoc = New DataSet
            oQuery = Consultas.dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, True)
            Database.item("DBCentral").GetDataSetFromQuery(oQuery, oDatasetColDoc, "Colegiado_Documento")
            If Not oDatasetColDoc Is Nothing AndAlso oDatasetColDoc.Tables(0).Select("Id_Colegiado_Actual = " & iIdColegiado).Length > 0 Then

                'Miramos si el colegiado ha emitido o no autorizacion sobre el documento (Sí o No)
                oDatasetAutorizacion = New DataSet
                oQuery = Consultas.dbCmdSelectSEIAutorizacionesDocumentoColegiado(iIdColegiado, iIdExpediente, iIdDocumento)
                Database.item("DBCentral").GetDataSetFromQuery(oQuery, oDatasetAutorizacion, "SEI_Autorizacion")

                'Si el colegiado ha autorizado, actualizarle su respuesta, sino crearselo
                If Not oDatasetAutorizacion Is Nothing AndAlso oDatasetAutorizacion.Tables(0).Rows.Count > 0 Then
                    oQuery = Consultas.dbCmdUpdateSEIAutorizacionDocumento(iIdColegiado, iIdExpediente, iIdDocumento, iAutorizacion, New Object() {sUsuario})
                    Database.item("DBCentral").ExecuteQuery(oQuery)
                Else
                    oQuery = Consultas.dbCmdInsertSEIAutorizacionDocumento(iIdColegiado, iIdExpediente, iIdDocumento, iAutorizacion, New Object() {sUsuario})
                    Database.item("DBCentral").ExecuteQuery(oQuery)
                End If

            Else
                Return False
            End If

            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Stores a yes for every member returned by GetColegiadosFirmantesDocumento through the
    ''' five-argument overload, so the document's send state is not recalculated. Each call's
    ''' Boolean result is ignored, and True is returned even when the table is empty.
    ''' </summary>
    Public Function AutorizarDescargaDocumentoTodosColegiados(iIdExpediente As Integer, iIdDocumento As Integer, sUsuario As String) As Boolean
        Dim oQuery As IDbCommand
        Try
            Dim oDataTableColegiados As DataTable = GetColegiadosFirmantesDocumento(iIdExpediente, iIdDocumento)
            For Each oDataRow As DataRow In oDataTableColegiados.Rows
                AutorizarDescargaDocumento(CInt(oDataRow("Id_Colegiado_Actual")), iIdExpediente, iIdDocumento, 1, sUsuario)
            Next
            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the Id_Agente of the first agent row found for the entity when that row has Activo
    ''' equal to "1". It returns -1 when no row exists or the agent is inactive.
    ''' </summary>
    Public Function getAgenteActivo(iIdEntidad As Integer) As Integer
        Dim oDatasetAgentes As DataSet
        Dim iResultado As Integer = -1
        Try
            oDatasetAgentes = New DataSet
            oDatasetAgentes = getDatosAgenteEntidad(iIdEntidad)
            If Not oDatasetAgentes Is Nothing AndAlso oDatasetAgentes.Tables("Agente").Rows.Count > 0 AndAlso oDatasetAgentes.Tables("Agente").Rows(0)("Activo") = "1" Then
                iResultado = CInt(oDatasetAgentes.Tables("Agente").Rows(0)("Id_Agente"))
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return iResultado

    End Function

#End Region

End Class
