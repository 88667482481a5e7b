#Region "Imports"

Imports System.Linq
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log
Imports Generic.Databases
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Data
Imports Generic.WorkFlow

Imports ComponentAce.Compression.ZipForge
Imports ComponentAce.Compression.Archiver

#End Region

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject


#Region "Generar zip (Estructura documental) "

    ''' <summary>
    ''' Genera un zip con la última entrega del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <param name="sRutaDestino">Ruta donde se almacenara el zip generado</param>
    ''' <returns>String vacía si ha terminado sin error</returns>
    ''' <remarks></remarks>
    Public Function GenerarZipEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sRutaDestino As String) As String
        Dim sResultado As String
        Dim dtsEstructura As New DataSet
        Dim oEstructura As New EstructuraDocumental

        Dim sRutaBaseDocumentos As String
        Dim sRutaBaseExpediente As String
        Dim sRutaBase As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager

        Try
            dtsEstructura = oEstructura.DameEstructura(iIdExpediente, iIdDocumento, 2)

            If dtsEstructura.Tables("EstructuraDocumental").Rows.Count > 0 Then
                Dim oExpediente As New Expediente
                sRutaBaseDocumentos = oEstructura.DameRutaBaseEstructuraDocumental()
                sRutaBaseExpediente = System.IO.Path.Combine(sRutaBaseDocumentos, oExpediente.DameExpedienteAlmacen(Nothing, iIdExpediente))

                sRutaBase = sRutaBaseExpediente & "\" & oExpediente.DameExpedienteCodigo(iIdExpediente) & "\" & iIdDocumento.ToString & "\" & _
                    DameUltimaEntrega(iIdExpediente, iIdDocumento)

                If System.IO.Directory.Exists(sRutaBase) Then
                    oZipManager = New Generic.ServiceComponents.ZipManager
                    oZipManager.CreateZipFile(sRutaDestino)
                    oZipManager.AddFolderToZip(sRutaBase, sRutaBaseExpediente, False)
                    oZipManager.CloseCurrentZipFile()
                    oZipManager = Nothing
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dtsEstructura = Nothing
            If oZipManager IsNot Nothing Then oZipManager.CloseCurrentZipFile()
            oZipManager = Nothing
        End Try

        Return sResultado
    End Function

#End Region

#Region "Interfaz pública para el agente"

    ''' <summary>
    ''' Obtiene el listado de documentos.
    ''' </summary>
    ''' <param name="sToken">Token de autentificación</param>
    ''' <returns>Cadena XML con la información de respuesta</returns>
    ''' <history>
    '''     10/10/2012 AutoGeneradoWs
    '''</history>
    Public Function GetListadoDocumentos(ByVal sToken As String) As String

        Try
            If sToken = "TOKEN_PLACEHOLDER" Then

                Dim iAgenteId As Integer = 1
                Dim sFechaInicial As String = "08/06/2010"
                Dim sFechaFinal As String = ""
                Dim iDescargable As Integer = 1
                Dim iDescargado As Integer = 0
                Dim sXmlRespuesta As String = ""

                Dim xmlDoc As System.Xml.XmlDocument

                Dim sListadoDocumentos As String = GetListadoDocumentosAgente(iAgenteId, sFechaInicial, sFechaFinal, iDescargable, iDescargado, sXmlRespuesta)

                ' Se arreglan los campos XML para que estén bien formados
                sListadoDocumentos = sListadoDocumentos.Replace("<info>", "<expedientes>")
                sListadoDocumentos = sListadoDocumentos.Replace("</info>", "</expedientes>")
                sListadoDocumentos = sListadoDocumentos.Replace("FechaEntrada", "fecha_entrada")
                sListadoDocumentos = sListadoDocumentos.Replace("FechaVisado", "fecha_visado")

                ' Ponemos el primer carácter en minúscula
                Dim chars As Char() = sListadoDocumentos.ToCharArray()
                Dim i As Integer

                For i = 0 To chars.Length - 1
                    If chars(i) = "<" Then
                        If chars(i + 1) = "/" Then
                            chars(i + 2) = Char.ToLower(chars(i + 2))
                        Else
                            chars(i + 1) = Char.ToLower(chars(i + 1))
                        End If
                    End If
                Next
                sListadoDocumentos = New String(chars)

                xmlDoc = New XmlDocument()
                xmlDoc.LoadXml(sListadoDocumentos)

                ' Los idExpediente NO LOS DEVOLVEMOS
                Dim parent As XmlElement
                While xmlDoc.GetElementsByTagName("idExpediente").Count > 0
                    parent = CType(xmlDoc.GetElementsByTagName("idExpediente").Item(0).ParentNode(), XmlElement)
                    parent.RemoveChild(xmlDoc.GetElementsByTagName("idExpediente").Item(0))
                End While

                InsertarLogActividad(1, "EstructuraDocumental", "GetListadoDocumentos", "", CrearXmlResponse("0", "", Nothing), New Object() {1})

                Return xmlDoc.OuterXml
            Else
                InsertarLogActividad(1, "EstructuraDocumental", "GetListadoDocumentos", "", CrearXmlResponse("1", "", Nothing), New Object() {1})
                Return ""
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el identificador del zip para la descarga del documento via web.
    ''' </summary>
    ''' <param name="sCodigoExpediente">Codigo del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iTamano">Tamano de documento</param>
    ''' <param name="sToken">Token de autentificación</param>
    ''' <returns>Cadena XML con el identificador de descarga y el numero de llamadas</returns>
    ''' <history>
    '''     20/06/2012 Al SP dbCmdSelectDocumento se le introduce ademas el valor de IdExpediente 
    '''     27/12/2012	Nueva llamada. Reemplaza a la anterior que estaba mal. Le pasan codigo de expediente. 
    '''                     Se ha tenido que romper la llamada a los servicios web para que devuelva una cadena.
    '''</history>
    Public Function GetIdentificadorZipDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal iTamano As Integer, ByVal sToken As String) As String

        Dim sResultado As Boolean
        Dim dtsEstructura As New DataSet
        Dim oEstructura As New EstructuraDocumental

        Dim sRutaBaseRetorno As String
        Dim sRutaXmlTemporal As String
        Dim sRutaZipTemporal As String
        Dim sRutaBaseDocumentos As String
        Dim sRutaBaseExpediente As String

        Dim stream As System.IO.Stream

        Dim dtmNow As Date
        Dim sTime As String
        Dim sFichero As String

        Dim sSeparador() As String
        Dim sIdDescarga As String

        Dim iNumLlamadas As Integer

        Dim xmlDocument As System.Xml.XmlDocument
        Dim xmlRootElement As System.Xml.XmlElement
        Dim sError As String = ""


        Dim oExpediente As Expediente
        Dim iIdExpediente As Integer

        Dim cmdSelect As System.Data.IDbCommand

        Dim ZipReco As Generic.ServiceComponents.ZipManager

        Dim oZipper As ZipForge
        Try
            If sToken = "TOKEN_PLACEHOLDER" Then

                Dim sPropiedadesDocumento As String = GetPropiedadesDocumento(1, sCodigoExpediente, iIdDocumento, "")

                xmlDocument = New System.Xml.XmlDocument
                xmlDocument.LoadXml(sPropiedadesDocumento)
                If xmlDocument.GetElementsByTagName("Existe").Item(0).InnerText = "1" AndAlso xmlDocument.GetElementsByTagName("Descargable").Item(0).InnerText = "1" Then

                    oExpediente = New Expediente
                    iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodigoExpediente)

                    dtsEstructura = oEstructura.DameEstructura(iIdExpediente, iIdDocumento, 2)
                    cmdSelect = dbCmdSelectDocumento(iIdExpediente, iIdDocumento)

                    ' Se obtiene la última versión del documento (Última Entrega)

                    Call Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dtsEstructura, NOMBRE_NODO_DOCUMENTO)

                    If dtsEstructura.Tables("EstructuraDocumental").Rows.Count > 0 Then

                        sRutaBaseRetorno = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")

                        If Not System.IO.Directory.Exists(sRutaBaseRetorno) Then
                            System.IO.Directory.CreateDirectory(sRutaBaseRetorno)
                        End If

                        dtmNow = Now
                        sTime = dtmNow.Year & dtmNow.Month & dtmNow.Day & dtmNow.Hour & dtmNow.Minute & dtmNow.Second & dtmNow.Millisecond
                        ' Hash limitado a 12 caracteres
                        sFichero = Utilities.GeneraHash(sTime & System.Guid.NewGuid().ToString()).Substring(0, 12)
                        sRutaXmlTemporal = System.IO.Path.Combine(sRutaBaseRetorno, sFichero & ".xml")

                        ' Escribimos el fichero XML
                        dtsEstructura.WriteXml(sRutaXmlTemporal, XmlWriteMode.WriteSchema)
                        sRutaBaseDocumentos = System.IO.Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), oExpediente.DameExpedienteAlmacen(Nothing, iIdExpediente))
                        sRutaBaseExpediente = sRutaBaseDocumentos & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString & "\" & _
                            DameUltimaEntrega(iIdExpediente, iIdDocumento)

                        ' Compactamos los ficheros 

                        If System.IO.Directory.Exists(sRutaBaseExpediente) Then
                            sRutaZipTemporal = System.IO.Path.Combine(sRutaBaseRetorno, sFichero & ".zip")

                            oZipper = New ZipForge
                            oZipper.FileName = sRutaZipTemporal

                            oZipper.OpenArchive(FileMode.Create)
                            oZipper.CompressionLevel = CompressionLevel.None
                            oZipper.BaseDir = sRutaBaseRetorno
                            oZipper.AddFiles(sRutaXmlTemporal)
                            oZipper.BaseDir = sRutaBaseDocumentos
                            oZipper.AddFiles(sRutaBaseExpediente.Substring(sRutaBaseDocumentos.Length + 1))
                            oZipper.CloseArchive()

                            Try
                                System.IO.File.Delete(sRutaBaseRetorno & "\" & sFichero & ".xml")
                            Catch ex As Exception

                            End Try

                            ' CALCULO DE LLAMADAS
                            stream = New System.IO.FileStream(sRutaZipTemporal, IO.FileMode.Open)
                            ' TAMANO en MEGABYTES
                            iNumLlamadas = stream.Length \ (iTamano * 1024 * 1024) + 1
                            stream.Close()
                            If stream IsNot Nothing Then stream.Dispose()

                            sResultado = "True"
                        Else
                            sResultado = "False"
                            sError = "Se ha producido un error al generar el zip para la descarga. Póngase en contacto con el departamento de informática del TORTAFEN (900 000 000)"
                        End If

                    Else
                        sResultado = "False"
                        sError = "Se ha producido un error al generar el zip para la descarga. Póngase en contacto con el departamento de informática del TORTAFEN (900 000 000)"
                    End If
                Else
                    sResultado = "False"
                    sError = "El documento no se puede descargar. No existe o no está preparado para ser descargado porque no está autorizado o no está visado"
                End If
                xmlDocument = Nothing
                xmlDocument = New XmlDocument()
                If sResultado = "True" Then

                    xmlRootElement = xmlDocument.CreateElement("info")
                    CrearElementoXML(xmlDocument, xmlRootElement, "resultado", Boolean.TrueString)
                    CrearElementoXML(xmlDocument, xmlRootElement, "id_descarga", sFichero)
                    CrearElementoXML(xmlDocument, xmlRootElement, "num_llamadas", iNumLlamadas)
                    xmlDocument.AppendChild(xmlRootElement)
                    InsertarLogActividad(1, "EstructuraDocumental", "GetIdentificadorZipDocumento", "", CrearXmlResponse("0", "", Nothing), New Object() {1})
                Else
                    xmlRootElement = xmlDocument.CreateElement("info")
                    CrearElementoXML(xmlDocument, xmlRootElement, "resultado", Boolean.FalseString)
                    CrearElementoXML(xmlDocument, xmlRootElement, "error", sError)

                    xmlDocument.AppendChild(xmlRootElement)
                    InsertarLogActividad(1, "EstructuraDocumental", "GetIdentificadorZipDocumento", "", CrearXmlResponse("1", "", Nothing), New Object() {1})

                End If
                Return xmlDocument.OuterXml
            Else
                InsertarLogActividad(1, "EstructuraDocumental", "GetIdentificadorZipDocumento", "", CrearXmlResponse("1", "Token incorrecto", Nothing), New Object() {1})

                xmlDocument = New System.Xml.XmlDocument
                xmlRootElement = xmlDocument.CreateElement("info")
                CrearElementoXML(xmlDocument, xmlRootElement, "resultado", Boolean.FalseString)
                CrearElementoXML(xmlDocument, xmlRootElement, "error", "Token incorrecto")
                xmlDocument.AppendChild(xmlRootElement)
                Return xmlDocument.OuterXml
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
            oEstructura = Nothing
            If oZipper IsNot Nothing Then oZipper.Dispose()
            oZipper = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el documento a descargar via web.
    ''' </summary>
    ''' <param name="sCodigoExpediente">Código Expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sIdDescarga">Identificador de descarga</param>
    ''' <param name="iTamano">Tamano de documento</param>
    ''' <param name="iNumLlamada">Numero de llamada</param>
    ''' <param name="sToken">Token de autentificación</param>
    ''' <returns>Array de bytes que contiene el zip</returns>
    ''' <history>
    '''     20/06/2012 Se devuelve null si no existe el zip
    '''     27/04/2018 El zip generado se almacenar en el temporal de archivos COMPARTIR 3.1 
    '''</history>
    Public Function GetZipDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal sIdDescarga As String, ByVal iTamano As Integer, ByVal iNumLlamada As Integer, ByVal sToken As String) As Byte()
        Try
            If sToken = "TOKEN_PLACEHOLDER" Then
                Dim sFicheroZip As String

                sFicheroZip = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
                ' Los zips generados se guardan en Temporal. Compartir FICHEROS_TEMPORALES_COMPRESION_31
                sFicheroZip = DameRutaZipDescarga(sFicheroZip, sIdDescarga)
                If sFicheroZip <> "" AndAlso System.IO.File.Exists(sFicheroZip) Then
                    Dim byRetorno As Byte()

                    byRetorno = ObtenerBytesSegmentoArchivo(sFicheroZip, iTamano, iNumLlamada)
                    InsertarLogActividad(1, "EstructuraDocumental", "GetZipDocumento", "", CrearXmlResponse("0", "", Nothing), New Object() {1})
                    Return byRetorno
                End If

            End If

            InsertarLogActividad(1, "EstructuraDocumental", "GetZipDocumento", "", CrearXmlResponse("1", "", Nothing), New Object() {1})
            Return Nothing
        Catch exLog As LogSavedException
            LogServer.SaveErrorInLogFile(exLog.Message, "Error descargando zip concello:")
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, "Error descargando zip concello:")
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Confirma si se ha descargado un documento
    ''' </summary>
    ''' <param name="sCodigoExpediente">Codigo del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sIdDescarga">Identificador de la descarga</param>
    ''' <param name="sToken">Token de autentificación</param>
    ''' <returns>True o false segun se haya confirmado o no la descarga</returns>
    ''' <history>
    '''     20/06/2012 Se registra en Log_descargas 
    '''     04/01/2013 Nuevo método para saber si ya ha sido descargado. bDocumentoDescargado 
    '''</history>
    Public Function ConfirmacionDescargaDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal sIdDescarga As String, ByVal sToken As String) As Boolean
        Dim sMensaje As String
        Try

            If sToken = "TOKEN_PLACEHOLDER" Then
                Dim sFicheroZip As String

                ' Los zips generados se guardan en Temporal. Compartir FICHEROS_TEMPORALES_COMPRESION_31
                sFicheroZip = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
                sFicheroZip = DameRutaZipDescarga(sFicheroZip, sIdDescarga)

                If sFicheroZip <> "" AndAlso System.IO.File.Exists(sFicheroZip) Then
                    IO.File.Delete(sFicheroZip)
                End If

                Dim oExp As New Expediente
                Dim iIdExpediente As Integer
                iIdExpediente = oExp.GetIdExpedienteCodigo(sCodigoExpediente)
                InsertarLogActividad(1, "EstructuraDocumental", "ConfirmacionDescargaDocumento", "", CrearXmlResponse("0", "", Nothing), New Object() {1})
                Call bDocumentoDescargado(iIdExpediente, iIdDocumento, 1, sMensaje)
                InsertarLogDescargas(1, iIdExpediente, iIdDocumento, New Object() {1})
                Return True

            Else
                InsertarLogActividad(1, "EstructuraDocumental", "ConfirmacionDescargaDocumento", "", CrearXmlResponse("1", "Token incorrecto", Nothing), New Object() {1})
                Return False
            End If



        Catch exLog As LogSavedException
            Return False
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtiene las bytes del archivo de ruta especificada.
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <param name="iTamano">Tamano (en MB) a devolver</param>
    ''' <param name="iNumLlamada">Numero de llamada de la descarga</param>
    ''' <returns>Array de bytes que contiene el archivo</returns>
    Public Function ObtenerBytesArchivo(ByVal sRutaArchivo As String, ByVal iTamano As Integer, ByVal iNumLlamada As Integer) As Byte()
        Try
            If sRutaArchivo <> "" AndAlso System.IO.File.Exists(sRutaArchivo) Then
                Dim stream As System.IO.FileStream
                Dim byRetorno As Byte()

                Dim iBufferSize As Integer
                Dim iBytesToRead As Integer
                Dim iStartBuffer As Integer
                Dim iMaxBuffer As Integer

                stream = New System.IO.FileStream(sRutaArchivo, IO.FileMode.Open, IO.FileAccess.Read)

                LogServer.SaveErrorInLogFile("fs creado " & iNumLlamada)

                ' TAMANO en MEGABYTES
                iBufferSize = iTamano * 1024 * 1024

                byRetorno = New Byte(stream.Length) {}


                iStartBuffer = (iNumLlamada - 1) * iBufferSize

                ' Se leen los datos hasta el inicio del segmento solicitado
                Call stream.Read(byRetorno, 0, iStartBuffer)

                byRetorno = Nothing
                GC.Collect()

                iMaxBuffer = stream.Length \ iBufferSize + 1

                If iMaxBuffer = iNumLlamada Then
                    iBytesToRead = stream.Length - iStartBuffer
                Else
                    iBytesToRead = iBufferSize
                End If

                Dim byBuffer As Byte()
                byBuffer = New Byte(iBytesToRead - 1) {}
                Call stream.Read(byBuffer, 0, iBytesToRead)

                LogServer.SaveErrorInLogFile("fr read " & byBuffer.Length / (1024 * 1024) & " Mb. " & iNumLlamada)

                stream.Close()
                stream.Dispose()
                stream = Nothing
                GC.Collect()


                Return byBuffer
            Else
                Return Nothing
            End If
        Catch exLog As LogSavedException
            LogServer.SaveErrorInLogFile(exLog.Message, "Error obteniendo bytes")
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, "Error obteniendo bytes")
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Obtiene las bytes del archivo de ruta especificada.
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <param name="iTamano">Tamano (en MB) a devolver</param>
    ''' <param name="iNumLlamada">Numero de llamada de la descarga</param>
    ''' <returns>Array de bytes que contiene el archivo</returns>
    Public Function ObtenerBytesSegmentoArchivo(ByVal sRutaArchivo As String, ByVal iTamano As Integer, ByVal iNumLlamada As Integer) As Byte()
        Try
            If sRutaArchivo <> "" AndAlso System.IO.File.Exists(sRutaArchivo) Then
                Dim stream As System.IO.FileStream

                Dim iBytesALeer As Integer
                Dim iInicioBuffer As Integer
                Dim iMaxBuffer As Integer
                Dim iTamanoFragmentos As Integer

                stream = New System.IO.FileStream(sRutaArchivo, IO.FileMode.Open, IO.FileAccess.Read)
                iTamanoFragmentos = iTamano * 1024 * 1024

                iInicioBuffer = (iNumLlamada - 1) * iTamanoFragmentos

                iMaxBuffer = stream.Length \ iTamanoFragmentos + 1
                If iMaxBuffer = iNumLlamada Then
                    iBytesALeer = stream.Length - iInicioBuffer
                Else
                    iBytesALeer = iTamanoFragmentos
                End If

                Dim byBuffer As Byte()
                byBuffer = New Byte(iBytesALeer - 1) {}

                stream.Position = (iNumLlamada - 1) * iTamanoFragmentos

                Call stream.Read(byBuffer, 0, iBytesALeer)

                stream.Close()
                stream.Dispose()
                stream = Nothing

                Return byBuffer
            Else
                Return Nothing
            End If
        Catch exLog As LogSavedException
            LogServer.SaveErrorInLogFile(exLog.Message, "Error obteniendo bytes")
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, "Error obteniendo bytes")
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Obtiene la ruta del zip de descarga dentro de la carpeta indicada.
    ''' </summary>
    ''' <param name="sRutaBase">Carpeta de los zips generados</param>
    ''' <param name="sIdDescarga">Identificador de descarga</param>
    ''' <returns>Ruta completa del zip, o cadena vacía si queda fuera de la carpeta</returns>
    Private Function DameRutaZipDescarga(ByVal sRutaBase As String, ByVal sIdDescarga As String) As String
        Dim sBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(sRutaBase), ".", sRutaBase))
        Dim sRuta As String = Path.GetFullPath(Path.Combine(sBase, sIdDescarga & ".zip"))
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sBase &= Path.DirectorySeparatorChar
        If sRuta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then Return sRuta
        Return ""
    End Function

    ''' <summary>
    ''' Obtiene el listado de documentos de un agente.
    ''' </summary>
    ''' <param name="iIdAgente">Identificador del agente</param>
    ''' <param name="sFechaInicial">Fecha inicial</param>
    ''' <param name="sFechaFinal">Fecha final</param>
    ''' <param name="iDescargable">Condición de descargable de los documentos a buscar</param>
    ''' <param name="iDescargado">Condición de descargado de los documentos a buscar</param>
    ''' <param name="sXmlResponse">Información de respuesta</param>
    ''' <returns>Cadena con la información XML</returns>
    Public Function GetListadoDocumentosAgente(ByVal iIdAgente As Integer, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iDescargable As Integer, ByVal iDescargado As Integer, ByRef sXmlResponse As String) As String

        Try
            Return GetListadoDocumentosAgente(iIdAgente, sFechaInicial, sFechaFinal, iDescargable, iDescargado, sXmlResponse, -1)
        Catch exLog As LogSavedException
            LogServer.SaveErrorInLogFile(exLog.Message)
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
