Imports Generic

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports Generic.Configuration
Imports Generic.Security
Imports Generic.Resources
Imports Gui.Forms
Imports Gui.Forms.WinMsgForm

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad


Public Class IntercambioDatos

#Region "ATRIBUTOS"
    Private m_oIntercambioDatos As ComponentesDeServidor.RegistroDocumental.IntercambioDatos
    Private m_bReemplazarTodos As Boolean
    Private m_bIgnorarTodos As Boolean

    Private m_oArrayConsultas As ArrayList

    'Variables para guardar los datos comunes de los documentos
    Private m_iIdCertificado As Integer = 0

    ' Variables para guardar los códigos antiguo y nuevo del expediente
    Private m_sAntiguoCodigoExpediente As String
    Private m_sNuevoCodigoExpediente As String

    'Hashtables para mantener las relaciones de los id nuevos
    Private m_oHashIdEntidadesExpedientes As Hashtable
    Private m_oHashIdWorkflow As Hashtable
    Private m_oHashIdAvisables As Hashtable
    Private m_oHashEstructuras As Hashtable
    Private m_oHashSuperficies As Hashtable
    Private m_oHashSuperficiesExpedientes As Hashtable
    Private m_oHashArchivos As Hashtable
    Private m_oHashDomicilios As Hashtable
    Private m_oHashIncidencias As Hashtable
    Private m_oHashOrdenes As Hashtable
    Private m_oHashElementosFirmados As Hashtable
    Private m_oHashCertificados As Hashtable
    Private m_oHashAgrupaciones As Hashtable
    Private m_oHashConsultas As Hashtable


#End Region

#Region "CONSTANTES"

    'Claves para obtener los valores en el XML de configuración

    'Ruta de almacenamiento de los archivos en el servidor remoto (Siempre relativo)
    Private Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"

    'Ruta de la carpeta temporal de ficheros
    Const KEY_RUTA_FICHEROS_TEMPORALES As String = "CarpetaTemporales"

    'Ruta del certificado de la TORTAFEN
    Const KEY_RUTA_CERTIFICADO_TORTAFEN As String = "RutaCertificadoTORTAFEN"


    Private Const KEY_TEXT_ERROR_INSERCION As String = "TextErrorImportacion"
    Private Const KEY_TEXT_ERR_IMPORTACION_NO_DIR As String = "TextErrorImportacionNoDirectorio"
    Private Const KEY_DATOS_EXISTENTES As String = "TextDatosExistentes"
    Private Const KEY_DATOS_NUEVOS As String = "TextDatosNuevos"
    Private Const KEY_TEXT_CANCELAR As String = "TextCancelar"
    Private Const KEY_TEXT_IGNORAR As String = "TextIgnorar"
    Private Const KEY_TEXT_REEMPLAZAR As String = "TextReemplazar"
    Private Const KEY_TEXT_REEMPLAZAR_TODOS As String = "TextReemplazarTodos"
    Private Const KEY_TEXT_IGNORAR_TODOS As String = "TextIgnorarTodos"
    Private Const KEY_TEXT_IMPORTACION_OK As String = "TextImportacionOK"
    Private Const KEY_TEXT_IMPORTACION_FALTA_FIRMA As String = "TextFaltaFirma"
    Private Const KEY_TEXT_EXPORTACION_SIN_FIRMA As String = "TextExportacionSinFirma"
    Private Const KEY_TEXT_PREGUNTA_IMPORTAR_SIN_FIRMA As String = "TextPreguntaImportarSinFirma"
    Private Const KEY_TEXT_DATOS_CORRUPTOS As String = "TextDatosFirmadosIncorrectos"
    Private Const KEY_TEXT_EXPORTACION_OK_CON_ERRORES As String = "TextExportacionOKPeroConErrores"
    Private Const KEY_TEXT_EXPORTACION_OK As String = "TextExportacionOK"
    Private Const KEY_TEXT_EXPORTACION_KO As String = "TextExportacionKO"
    Private Const KEY_TEXT_ARQUITECTO_NO_EXISTE As String = "TextArquitectoNoExiste"
    Private Const KEY_TEXT_IMPORTA_DOCUMENTO_NO_ENVIO_COMPLETO As String = "TextImportarDocumentoNoEnvioCompleto"


    Private Const ID_ENTIDAD As String = "id_entidad"
    Private Const ID_EXPEDIENTE As String = "id_expediente"
    Private Const ID_EXPEDIENTE_RELACIONADO As String = "id_expediente_rel"
    Private Const ID_ENCARGANTE As String = "id_encargante"
    Private Const ID_REPRESENTANTE As String = "id_representante"
    Private Const ID_OBJETO_DOMICILIO As String = "id_objeto_con_domicilio"
    Private Const ID_COLEGIADO As String = "id_colegiado"
    Private Const NUMERO_SERIE As String = "numero_serie"
    Private Const ID_CERTIFICADO As String = "id_certificado"
    Private Const NIF As String = "nif"
    Private Const RUTA As String = "ruta"
    Private Const ID_DOMICILIO As String = "id_domicilio"
    Private Const ID_ORDEN As String = "id_orden"
    Private Const ID_INCIDENCIA As String = "id_incidencia"
    Private Const ID_OBJETO_WORKFLOW As String = "id_objeto_unico_workflow"
    Private Const ID_OBJETO_AVISABLE As String = "id_objeto_unico_avisable"
    Private Const ID_ESTRUCTURA_DOCUMENTAL As String = "id_estructura"
    Private Const ID_ESTRUCTURA_PADRE As String = "id_estructura_padre"
    Private Const ID_ARCHIVO As String = "id_archivo"
    Private Const ID_ELEMENTO_FIRMADO As String = "id_elemento_firmado"
    Private Const ID_SUPERFICIE As String = "id_superficie"
    Private Const ID_AGRUPACION As String = "id_agrupacion"

    Private Const EXPEDIENTE_CODIGO As String = "expediente_codigo"
    Private Const NODO_EXPEDIENTE As String = "expediente"


#End Region

#Region "CONSTRUCTOR"
    ' ***************************************************************
    ' * Constructor: New
    ' * Crea las hash donde se van a guardar los id antiguos y nuevos
    ' * y las que evitan recorrer nodos ya recorridos
    ' * Get: <ninguno>
    ' * Set: <ninguno>
    ' * Devuelve: Un objeto
    ' ***************************************************************
    Public Sub New()
        Try
            m_oIntercambioDatos = New ComponentesDeServidor.RegistroDocumental.IntercambioDatos
            m_oArrayConsultas = New ArrayList

            m_oHashIdEntidadesExpedientes = New Hashtable
            m_oHashIdAvisables = New Hashtable
            m_oHashIdWorkflow = New Hashtable
            m_oHashDomicilios = New Hashtable
            m_oHashEstructuras = New Hashtable
            m_oHashSuperficies = New Hashtable
            m_oHashSuperficiesExpedientes = New Hashtable
            m_oHashArchivos = New Hashtable
            m_oHashIncidencias = New Hashtable
            m_oHashOrdenes = New Hashtable
            m_oHashElementosFirmados = New Hashtable
            m_oHashCertificados = New Hashtable
            m_oHashAgrupaciones = New Hashtable
            m_oHashConsultas = New Hashtable

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "MÉTODOS PÚBLICOS"
#Region "EXPORTACION"

    ' *************************************************************************************
    ' * Nombre: ExportarExpediente
    ' * Descripción: Se llama desde el objeto de presentación para que se sacen los datos del 
    ' *              expediente reuniendo el expediente en sí, los archivos que cuelgan de él
    ' *              y todos sus datos firmados.
    ' *              También genera el fichero de configuración con el que se rehidratan los datos
    ' *              en la bbdd
    ' *************************************************************************************
    Public Sub ExportarExpediente(ByVal iIdExpediente As Integer)
        Dim bTodoOk As Boolean
        Dim oFileStream As System.IO.FileStream
        Dim oStreamWriter As System.IO.StreamWriter

        Try

            bTodoOk = True
            Dim fFichero As SaveFileDialog = New SaveFileDialog
            fFichero.RestoreDirectory = True
            fFichero.Filter = "Ficheros de exportación TORTAFEN (*.tortafen)|*.tortafen|Todos los archivos (*.*)|*.*"
            If fFichero.ShowDialog = DialogResult.OK Then

                ' Saco los datos del expediente
                Dim sDatosExpediente As String = m_oIntercambioDatos.ExportarExpediente(CInt(EstadoDeUsuario.IdEntidadUsuario), iIdExpediente, True)
                oFileStream = New System.IO.FileStream(fFichero.FileName, System.IO.FileMode.Create)
                oStreamWriter = New System.IO.StreamWriter(oFileStream, System.Text.Encoding.Unicode)
                oStreamWriter.Write(sDatosExpediente)
                oStreamWriter.Flush()
                oStreamWriter.Close()

                ' SI EXISTE ALGÚN DOCUMENTO CON ARCHIVOS CON TRATAMIENTO DIGITAL
                If bHayDocsConTratamientoDigital(fFichero.FileName) Then

                    ' Si tenía el certificado para poder firmar, lo firmo y saco los archivos
                    Dim iIdCertificadoFirma As Integer
                    Dim cCerFirmaFinal As String
                    Dim oFirmador As New FirmaDigital
                    Dim sDescripcionCert As String

                    ' Si es estudio, uso el certificado de la entidad del usuario conectado
                    If TORNERA Then
                        oFirmador.DameInformacionDeFirma(CInt(EstadoDeUsuario.IdEntidadUsuario), iIdCertificadoFirma, cCerFirmaFinal, sDescripcionCert)
                    Else
                        oFirmador.DameInformacionDeFirma(0, iIdCertificadoFirma, cCerFirmaFinal, sDescripcionCert)
                    End If

                    ' Le pongo la firma al expediente
                    Dim oSigner As New Signature
                    Dim sFirmaFinal As String = oSigner.SignFile(cCerFirmaFinal, fFichero.FileName)
                    Dim sDirectorioFicheros As String = fFichero.FileName & "_ficheros"

                    'Saco los archivos en el directorio correspondiente
                    Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                    Dim dSetArchivos As DataSet = oEstructura.DameArchivosExpediente(iIdExpediente)
                    bTodoOk = DescargarArchivos(dSetArchivos, sDirectorioFicheros)

                    'Saco en fichero el certificado y la firma
                    oFileStream = New System.IO.FileStream(sDirectorioFicheros & "\" & IOUtils.GetFileNameFromPath(fFichero.FileName) & ".sgn", System.IO.FileMode.Create)
                    Dim oBinaryWriter As New System.IO.BinaryWriter(oFileStream)
                    oBinaryWriter.Write(cCerFirmaFinal)
                    oBinaryWriter.Write(sFirmaFinal)
                    oBinaryWriter.Flush()
                    oBinaryWriter.Close()

                    ' Al final si todo OK, poner a no visualizar la exportación
                    If TORNERA Then
                        Dim oExpediente As New ComponentesDeServidor.RegistroDocumental.Expediente
                        oExpediente.UpdateActualizacionExpediente(iIdExpediente, Now, True)
                    End If

                Else
                    ShowMsg(ResourcesPool.GetString(KEY_TEXT_EXPORTACION_SIN_FIRMA))
                End If

                If bTodoOk Then
                    ShowMsg(ResourcesPool.GetString(KEY_TEXT_EXPORTACION_OK))
                Else
                    ShowMsg(ResourcesPool.GetString(KEY_TEXT_EXPORTACION_OK_CON_ERRORES))
                End If

            End If
        Catch exSaved As LogSavedException
            bTodoOk = False
            Throw exSaved
        Catch ex As Exception
            bTodoOk = False
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oStreamWriter Is Nothing Then oStreamWriter.Close()
            If Not oFileStream Is Nothing Then oFileStream.Close()
        End Try
    End Sub

    ' *************************************************************************************
    ' * Nombre: DescargarArchivos
    ' * Descripción: Saca los archivos en el directorio correspondiente
    ' *************************************************************************************
    Private Function DescargarArchivos(ByVal dSetArchivos As DataSet, ByVal sRutaEstructuraExp As String) As Boolean
        Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

        Try
            Dim i As Integer
            Dim cSubidasCorrectas As Boolean
            Dim sRutaArchivo As String
            Dim oCliente As New SolteVan.EvlaRex.Seguridad.ClienteFicherosSeguro
            cSubidasCorrectas = False

            Dim sRutaBaseEstructura As String = oEstructura.DameRutaBaseEstructuraDocumental

            'Creo la carpeta que contendrá todos los archivos que cuelgan del expediente
            System.IO.Directory.CreateDirectory(sRutaEstructuraExp)

            For i = 0 To dSetArchivos.Tables("Archivos").Rows.Count - 1
                If dSetArchivos.Tables("archivos").Rows(i).Item("fecha_final") Is System.DBNull.Value Then
                    'Saco las rutas para saber dónde está el archivo a subir
                    sRutaArchivo = dSetArchivos.Tables("Archivos").Rows(i).Item("Ruta")

                    Try
                        oCliente.ReceiveFile(sRutaEstructuraExp & "\" & sRutaArchivo, sRutaBaseEstructura & "\" & sRutaArchivo)
                    Catch ex As Exception
                        ' Si el archivo no existe, no hago nada, y solamente indico que hubo errores
                        cSubidasCorrectas = True
                    End Try

                End If
            Next

            'Si alguna subida es incorrecta lo indico en la cadena de respuesta
            Return Not cSubidasCorrectas

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region
#Region "IMPORTACION"
    ' *************************************************************************************
    ' * Nombre: ImportarExpediente
    ' * Descripción: Cuando se quiere importar un expediente, esta función se encarga de obtener los datos
    ' *              del oPath especificado y guardarlos en  la BBDD
    ' *************************************************************************************
    Public Sub ImportarExpediente()
        Dim bTodoOk As Boolean
        Dim oFileStream As System.IO.FileStream
        Dim oStreamReader As System.IO.StreamReader
        Dim oFirmador As FirmaDigital
        Dim oFirma As Generic.Security.Signature
        Dim oCliente As SolteVan.EvlaRex.Seguridad.ClienteFicherosSeguro

        Try
            Dim oBinaryReader As System.IO.BinaryReader
            Dim oFicheroTrabajo As OpenFileDialog = New OpenFileDialog()
            oFicheroTrabajo.RestoreDirectory = True
            oFicheroTrabajo.Filter = "Ficheros de exportación TORTAFEN (*.tortafen)|*.tortafen|Todos los archivos (*.*)|*.*"
            If oFicheroTrabajo.ShowDialog = DialogResult.OK Then
                Dim sNumeroSerieFirma As String
                Dim iIdExpedienteImportado As Integer
                Dim dFechaActualizacion As DateTime

                ' SI EXISTE ALGÚN DOCUMENTO CON ARCHIVOS CON TRATAMIENTO DIGITAL
                If bHayDocsConTratamientoDigital(oFicheroTrabajo.FileName) Then

                    ' Obtengo los ficheros que cuelgan del expediente y vienen en el directorio
                    Dim sDirectorioFicheros As String = oFicheroTrabajo.FileName & "_ficheros"
                    If Not System.IO.Directory.Exists(sDirectorioFicheros) Then
                        WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXT_ERR_IMPORTACION_NO_DIR))
                        Exit Sub
                    End If

                    Dim sCertificadoFirma As String
                    oFirmador = New FirmaDigital
                    oFirma = New Generic.Security.Signature

                    If System.IO.File.Exists(sDirectorioFicheros & "\" & IOUtils.GetFileNameFromPath(oFicheroTrabajo.FileName) & ".sgn") Then
                        oFileStream = New System.IO.FileStream(sDirectorioFicheros & "\" & IOUtils.GetFileNameFromPath(oFicheroTrabajo.FileName) & ".sgn", System.IO.FileMode.Open)
                        oBinaryReader = New System.IO.BinaryReader(oFileStream)

                        sNumeroSerieFirma = oBinaryReader.ReadString
                        sCertificadoFirma = oBinaryReader.ReadString
                        oBinaryReader.Close()
                        oFileStream.Close()

                        Dim sRutaCertificado As String
                        sRutaCertificado = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificados") & "\" & oFirmador.DameRutaCertificadoDeNumeroSerie(sNumeroSerieFirma)
                        Log.Client.LogClient.SaveEventInRemoteLogFile("Ruta certificado: " + sRutaCertificado)

                        If oFirmador.ExisteCertificadoConEsteNumSerie(sNumeroSerieFirma) Then
                            If oFirma.VerifySignatureFile(sRutaCertificado, sCertificadoFirma, oFicheroTrabajo.FileName) Then
                                Log.Client.LogClient.SaveEventInRemoteLogFile("Existe el certificado de la firma en la bbdd")
                                oFileStream = New System.IO.FileStream(oFicheroTrabajo.FileName, IO.FileMode.Open)
                                oStreamReader = New System.IO.StreamReader(oFileStream, System.Text.Encoding.Unicode)

                                Dim sBufferXml As String = oStreamReader.ReadToEnd()
                                Dim obuffer As New System.Xml.XmlDocument
                                obuffer.XmlResolver = Nothing
                                obuffer.LoadXml(sBufferXml)

                                bTodoOk = ImportarDatosExpediente(obuffer, New Object() {EstadoDeUsuario.UsuarioConectado})
                                Log.Client.LogClient.SaveEventInRemoteLogFile("bTodoOk = " & bTodoOk)

                                'obtengo la lista de ficheros a traspasar mediante el fichero de configuración
                                Dim oListaFicheros As New ArrayList        'Almacena la lista de ficheros a subir relativos a obasePath a traspasar 
                                Dim oListaCarpetas() As String             'Array de carpetas en las que está cada archivo del documento
                                Dim sIDDocumento, sDirectorioArchivos As String

                                'PASO 1:
                                'Obtengo la lista de ficheros a subir a traspasar

                                oListaCarpetas = System.IO.Directory.GetDirectories(sDirectorioFicheros & "\" & obuffer.SelectSingleNode("ExportacionDatos/Expediente/DatosExpediente/Expediente").Attributes("Expediente_Codigo").Value)
                                For Each sDirectorioArchivos In oListaCarpetas
                                    sIDDocumento = IOUtils.GetLastFolder(sDirectorioArchivos)
                                    If TORNERA OrElse obuffer.SelectSingleNode("ExportacionDatos/Expediente/Documentos/Documento/DatosDocumento[@Id_Documento='" & sIDDocumento & "']").Attributes("EnvioCompleto").Value = "1" Then
                                        ObtenerListaFicheros(sDirectorioFicheros, sDirectorioArchivos, oListaFicheros, New String() {sDirectorioFicheros & "\" & IOUtils.GetFileNameFromPath(oFicheroTrabajo.FileName) & ".sgn"})
                                    End If
                                Next

                                oCliente = New SolteVan.EvlaRex.Seguridad.ClienteFicherosSeguro
                                Dim oEstructura As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                                Dim sRutaBase As String = oEstructura.DameRutaBaseEstructuraDocumental

                                oEstructura = Nothing

                                Dim i As Integer
                                Dim sRutaArchivo As String
                                Dim sServerFolderPath As String

                                Dim oArrayRutasArchivo As New ArrayList

                                If Not bTodoOk Then oListaFicheros.Clear()

                                For i = 0 To oListaFicheros.Count - 1

                                    sRutaArchivo = ModificaRutaSiEsNuevoExpediente(oListaFicheros(i))
                                    sRutaArchivo = sRutaArchivo.Substring(0, sRutaArchivo.LastIndexOf("\") + 1)

                                    LogClient.SaveEventInRemoteLogFile("sRutaFicheroActual = " & sRutaArchivo)

                                    oCliente.RutaCertificadoTORTAFEN = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_CERTIFICADO_TORTAFEN)
                                    LogClient.SaveEventInRemoteLogFile("Ruta certificado TORTAFEN = " & oCliente.RutaCertificadoTORTAFEN)

                                    sServerFolderPath = sRutaBase & sRutaArchivo
                                    oCliente.ServerFolderPath = sServerFolderPath

                                    oCliente.RutaFicherosTemporales = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_FICHEROS_TEMPORALES)
                                    LogClient.SaveEventInRemoteLogFile("Llamando a SecureSendFile: " & sDirectorioFicheros & oListaFicheros(i))
                                    oArrayRutasArchivo.Add(sDirectorioFicheros & oListaFicheros(i))

                                    ' Si es el comienzo del estudio de la TORTAFEN, copio los archivos sin validación de firma
                                    If TORNERA Then
                                        System.IO.Directory.CreateDirectory(sServerFolderPath)
                                        System.IO.File.Copy(sDirectorioFicheros & oListaFicheros(i), sRutaBase & oListaFicheros(i), True)
                                    Else
                                        oCliente.SecureSendFile(CInt(EstadoDeUsuario.IdEntidadUsuario), sDirectorioFicheros & oListaFicheros(i))
                                    End If
                                Next

                                If bTodoOk Then
                                    ' Inserto los documentos en workflow de manera automática
                                    InsertarDocsEnWorkflow()

                                    ' Al final si todo OK, poner a no visualizar la exportación
                                    If TORNERA Then
                                        Dim oExpediente As New ComponentesDeServidor.RegistroDocumental.Expediente

                                        ' Actualizo la fecha de actualización
                                        iIdExpedienteImportado = CInt(obuffer.SelectSingleNode("ExportacionDatos/Expediente/DatosExpediente/Expediente").Attributes("Id_Expediente").Value)
                                        dFechaActualizacion = CDate(obuffer.SelectSingleNode("ExportacionDatos").Attributes("fecha").Value)

                                        If oExpediente.UpdateActualizacionExpediente(iIdExpedienteImportado, dFechaActualizacion, False) = 0 Then
                                            oExpediente.InsertarActualizacionExpediente(iIdExpedienteImportado, dFechaActualizacion, False, Nothing)
                                        End If
                                    End If

                                    ShowMsg(ResourcesPool.GetString(KEY_TEXT_IMPORTACION_OK))
                                End If
                            Else
                                ShowError(ResourcesPool.GetString(KEY_TEXT_DATOS_CORRUPTOS))
                            End If
                        Else
                            ShowError(ResourcesPool.GetString(KEY_TEXT_DATOS_CORRUPTOS))
                        End If
                    Else
                        ShowError(ResourcesPool.GetString(KEY_TEXT_IMPORTACION_FALTA_FIRMA))
                    End If
                Else ' <-- si no hay documentos con tratamiento digital
                    If ShowQuestion(ResourcesPool.GetString(KEY_TEXT_PREGUNTA_IMPORTAR_SIN_FIRMA), MessageBoxButtons.OKCancel) = DialogResult.OK Then
                        oFileStream = New System.IO.FileStream(oFicheroTrabajo.FileName, IO.FileMode.Open)
                        oStreamReader = New System.IO.StreamReader(oFileStream, System.Text.Encoding.Unicode)

                        Dim sBufferXml As String = oStreamReader.ReadToEnd()
                        Dim obuffer As New System.Xml.XmlDocument
                        obuffer.XmlResolver = Nothing
                        obuffer.LoadXml(sBufferXml)

                        bTodoOk = ImportarDatosExpediente(obuffer, New Object() {EstadoDeUsuario.UsuarioConectado})
                        Log.Client.LogClient.SaveEventInRemoteLogFile("bTodoOk = " & bTodoOk)

                        If bTodoOk Then
                            ' Inserto los documentos en workflow de manera automática
                            InsertarDocsEnWorkflow()
                            ShowMsg(ResourcesPool.GetString(KEY_TEXT_IMPORTACION_OK))
                        Else
                            ShowError(ResourcesPool.GetString(KEY_TEXT_DATOS_CORRUPTOS))
                        End If
                    Else
                        ShowError(ResourcesPool.GetString(KEY_TEXT_IMPORTACION_FALTA_FIRMA))
                    End If
                End If
            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oStreamReader Is Nothing Then oStreamReader.Close()
            If Not oFileStream Is Nothing Then oFileStream.Close()

            oFirmador = Nothing
            oFirma = Nothing
            oCliente = Nothing

        End Try
    End Sub

    ' *************************************************************************************
    ' * Nombre: BorrarArchivosImportados
    ' * Descripción: Llama a BorrarFicherosPorFallo() con los datos adecuados
    ' *************************************************************************************
    Private Function BorrarArchivosImportados(ByVal sServerFolderPath As String, ByVal sFicherosASubirConRutaDeServidor As ArrayList)
        Dim oIntercambioDatosComServ As ComponentesDeServidor.RegistroDocumental.IntercambioDatos
        Try
            oIntercambioDatosComServ = New ComponentesDeServidor.RegistroDocumental.IntercambioDatos()
            oIntercambioDatosComServ.BorrarFicherosPorFallo(sServerFolderPath, sFicherosASubirConRutaDeServidor)
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oIntercambioDatosComServ = Nothing
        End Try
    End Function


    ' *************************************************************************************
    ' * Nombre: ObtenerListaFicheros
    ' * Descripción: Recupera recursivamente la cartera de archivos a exportar o importar. No sirve para las subidas normales relaccionadas 
    ' *              con los expedientes. Llama a un método recursivo.
    ' *************************************************************************************
    Private Function ObtenerListaFicheros(ByVal sRutaInicial As String, ByVal sRutaActual As String, ByVal oArrayLista As ArrayList, ByVal oArrayFicherosAExcluir() As String)

        Dim sArchivos() As String
        Dim sDirectorios() As String
        Dim i As Integer

        Try

            sArchivos = System.IO.Directory.GetFiles(sRutaActual)
            For i = sArchivos.GetLowerBound(0) To sArchivos.GetUpperBound(0)
                If System.Array.IndexOf(oArrayFicherosAExcluir, sArchivos(i)) = -1 Then
                    oArrayLista.Add(sArchivos(i).Replace(sRutaInicial, ""))
                End If
            Next
            sDirectorios = System.IO.Directory.GetDirectories(sRutaActual)
            For i = sDirectorios.GetLowerBound(0) To sDirectorios.GetUpperBound(0)
                ObtenerListaFicheros(sRutaInicial, sDirectorios(i), oArrayLista, oArrayFicherosAExcluir)
            Next

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ' *************************************************************************************
    ' * Nombre: ImportarDatosExpediente
    ' * Descripción: Cuando se quiere importar un expediente, esta función se encarga de obtener los datos
    ' *              del oPath especificado y guardarlos en  la BBDD
    ' *              Si todos los datos se han extraído y guardado correctamente en BBDD la función devuelve
    ' *              un true en las variables bTodoOk del hilo principal.
    ' * Get: Un objeto Xml con los datos a insertar/actualizar
    ' * Set: <ninguno>
    ' * Devuelve: Un booleano, informando de si la carga ha sido correcta
    ' *************************************************************************************
    Public Function ImportarDatosExpediente(ByVal xmlDocExpediente As System.Xml.XmlDocument, ByVal oAuditValues() As Object) As Boolean

        Try
            m_oArrayConsultas.Clear()

            If TORNERA Then m_bReemplazarTodos = True


            ' Recorro recursivamente los datos del XML
            Return RecorrerArbol(xmlDocExpediente, oAuditValues)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    '   *************************************************************************************
    '   * Nombre: RecorrerArbol
    '   * Descripción: A partir del nodo entrante se recorre del árbo
    '   * Get: Un objeto XmlNode con raiz el nodo a recorrer y sus hijos
    '   * Set: Una variable booleana empieza como true, pero puede cambiar durante el recorrido, si alguna llamada afecta
    '   *  en la continuación de la obtención de datos para la BBDD
    '   *************************************************************************************
    Private Function RecorrerArbol(ByVal xmlDoc As System.Xml.XmlDocument, ByVal oAuditValues() As Object) As Boolean
        Dim bTodoOK As Boolean
        Dim iIdExpediente As Integer
        Dim sCodigoExp As String
        Dim iExpedienteEstudio As Integer
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            bTodoOK = True

            ' Breve comprobación para mirar si es estudio, por si hay documentos cuyo envío completo aún no ha llegado
            ' a esta entidad para importar.
            If TORNERA Then
                Dim xmlNodoExpediente As System.Xml.XmlNode
                xmlNodoExpediente = xmlDoc.SelectSingleNode("ExportacionDatos/Expediente/DatosExpediente/Expediente")
                iIdExpediente = CInt(xmlNodoExpediente.Attributes("Id_Expediente").Value)
                sCodigoExp = xmlNodoExpediente.Attributes("Expediente_Codigo_Estudio").Value
            End If

            For i As Integer = 0 To xmlDoc.ChildNodes.Count - 1
                RecorrerNodo(xmlDoc.ChildNodes(i), bTodoOK, oAuditValues)
            Next

            If bTodoOK Then
                bTodoOK = m_oIntercambioDatos.ImportarExpediente(iIdExpediente, sCodigoExp, m_oArrayConsultas)
            End If


            If TORNERA Then

                oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
                If iIdExpediente > 0 Then
                    ' Miro qué expediente real es el actual
                    iExpedienteEstudio = oExpediente.GetIdExpedienteCodigoEstudio(Nothing, sCodigoExp)

                    If iExpedienteEstudio < 0 Then
                        oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
                        oDocumento.ActualizarIdExpedienteDocumentosNoExportados(xmlDoc, iExpedienteEstudio, iIdExpediente)
                        oExpediente.BorrarExpediente(iExpedienteEstudio)
                    End If
                End If
            End If


        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return bTodoOK
    End Function

    ' *************************************************************************************
    ' * Nombre: RecorrerNodo
    ' * Descripción: Se encarga de recorrer todo el XML con los datos de los ficheros buscando la insercion en la BNDD
    ' *************************************************************************************
    Private Sub RecorrerNodo(ByVal xmlNodePadre As System.Xml.XmlNode, ByRef bContinuar As Boolean, ByVal oAuditValues() As Object)
        Dim sInfoTabla As New System.Text.StringBuilder
        Dim dSetDatosAComparar As DataSet
        Dim iNumHijosNoNodos As Integer
        Dim iIndexNodoHijo As Integer
        Dim sDatosHashConsulta As String
        Dim bValidado As Boolean = True

        Dim oNodoAInsertar, oNodoHijo, oNodoCopiaVacia As System.Xml.XmlNode
        Dim bDocAValidar = True

        Try
            If bContinuar Then
                If Not xmlNodePadre Is Nothing Then

                    If Not TORNERA AndAlso xmlNodePadre.Name = "Documento" AndAlso xmlNodePadre.SelectSingleNode("DatosDocumento").Attributes("EnvioCompleto").Value = "0" Then
                        bDocAValidar = False
                        ShowMsg(ResourcesPool.GetString(KEY_TEXT_IMPORTA_DOCUMENTO_NO_ENVIO_COMPLETO) & xmlNodePadre.SelectSingleNode("DatosDocumento").Attributes("Titulo").Value)
                    End If

                    If bDocAValidar Then
                        If Not xmlNodePadre.LastChild Is Nothing AndAlso xmlNodePadre.LastChild.Name = "DatosAdicionales" Then
                            iNumHijosNoNodos = 2
                            RecorrerNodo(xmlNodePadre.LastChild, bContinuar, oAuditValues)
                        Else
                            iNumHijosNoNodos = 1
                        End If

                        For iIndexNodoHijo = 0 To xmlNodePadre.ChildNodes.Count - iNumHijosNoNodos
                            oNodoHijo = xmlNodePadre.ChildNodes(iIndexNodoHijo)
                            oNodoAInsertar = oNodoHijo.CloneNode(False)

                            If Not oNodoAInsertar.Attributes("info_tabla") Is Nothing Then
                                'Para manejar los ids de las entidades tener en cuenta:
                                'Entidad, Expediente, Representa, Encarga

                                ' Gestión de contadores negativos. Y de expediente importado si es TORTAFEN ESTUDIO
                                If TORNERA Then
                                    If oNodoAInsertar.Name.ToLower = NODO_EXPEDIENTE.ToLower Then
                                        oNodoCopiaVacia = ComprobarNodoExpedienteParaTorneRa(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "DatosEntidad".ToLower Then
                                        oNodoCopiaVacia = ModificarNodoSiExisteNif(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "Domicilio".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "Orden".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "Incidencia".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "DatosEstructura".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "DatosSuperficie".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "DatosSuperficieExpediente".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar, 2)
                                    ElseIf oNodoAInsertar.Name.ToLower = "Archivo".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "EstructuraArchivo".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    ElseIf oNodoAInsertar.Name.ToLower = "ElementoFirmado".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoAInsertar)
                                    Else
                                        oNodoCopiaVacia = ReemplazarValoresExistentes(oNodoAInsertar)
                                    End If

                                    oNodoCopiaVacia = ReemplazarCertificadoYRutas(oNodoCopiaVacia)
                                    bValidado = ValidarDatosParaGenerarConsulta(oNodoCopiaVacia)
                                Else ' TORTAFEN Gestión

                                    ' Si es un nodo arquitecto
                                    If oNodoAInsertar.Name.ToLower = "DatosArquitecto".ToLower Then
                                        bContinuar = ComprobarArquitecto(oNodoAInsertar)
                                        If Not bContinuar Then
                                            ShowError(ResourcesPool.GetString(KEY_TEXT_ARQUITECTO_NO_EXISTE))
                                            Exit Sub
                                        End If
                                    End If

                                    ' Si es el nodo de comienzo del expediente, hay que cambiarle el código
                                    If oNodoAInsertar.Name.ToLower = NODO_EXPEDIENTE.ToLower Then
                                        oNodoAInsertar = ComprobarNodoExpedienteParaEvlaRex(oNodoAInsertar)
                                    End If

                                    If oNodoAInsertar.Name.ToLower = "DatosEntidad".ToLower Then
                                        oNodoAInsertar = ModificarNodoSiExisteNif(oNodoAInsertar)
                                    End If

                                    oNodoCopiaVacia = ReemplazarValoresExistentes(oNodoAInsertar)
                                    oNodoCopiaVacia = ReemplazarCertificadoYRutas(oNodoCopiaVacia)

                                    ' Si es un nodo de una superficie mapeada con expediente, hay que tratar sólo el nodo
                                    ' para expedientes
                                    If oNodoCopiaVacia.Name.ToLower = "DatosSuperficieExpediente".ToLower Then
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoCopiaVacia, 2)
                                    Else
                                        oNodoCopiaVacia = ReemplazarValoresNegativos(oNodoCopiaVacia)
                                    End If

                                End If


                                If bValidado Then
                                    dSetDatosAComparar = m_oIntercambioDatos.DameDatosDeNodoEnBBDD(oNodoCopiaVacia.OuterXml)
                                    ' Si hay filas en el dSet -> hay un dato existente -> hay que ver si dejarlo o no
                                    ' dependiendo de lo que diga el usuario
                                    If dSetDatosAComparar.Tables(0).Rows.Count > 0 Then
                                        If Not m_bIgnorarTodos Then
                                            ' Genero el contenido del infobox
                                            If m_bReemplazarTodos Then
                                                m_oArrayConsultas.Add(m_oIntercambioDatos.GeneraConsultaActualizacion(oNodoCopiaVacia.OuterXml))
                                            Else
                                                sInfoTabla.Append(ResourcesPool.GetString(KEY_TEXT_ERROR_INSERCION))
                                                sInfoTabla.Append(Environment.NewLine & Environment.NewLine)
                                                sInfoTabla.Append(ResourcesPool.GetString(KEY_DATOS_EXISTENTES))
                                                sInfoTabla.Append(Environment.NewLine)
                                                sInfoTabla.Append(DatosExistentesEnBBDD(dSetDatosAComparar))
                                                sInfoTabla.Append(ResourcesPool.GetString(KEY_DATOS_NUEVOS))
                                                sInfoTabla.Append(Environment.NewLine)
                                                sInfoTabla.Append(DatosNodoXML(oNodoAInsertar))

                                                Dim sMensaje As String = sInfoTabla.ToString
                                                Dim sButtons(4) As String
                                                sButtons(0) = ResourcesPool.GetString(KEY_TEXT_REEMPLAZAR)
                                                sButtons(1) = ResourcesPool.GetString(KEY_TEXT_IGNORAR)
                                                sButtons(2) = ResourcesPool.GetString(KEY_TEXT_REEMPLAZAR_TODOS)
                                                sButtons(3) = ResourcesPool.GetString(KEY_TEXT_IGNORAR_TODOS)
                                                sButtons(4) = ResourcesPool.GetString(KEY_TEXT_CANCELAR)

                                                Dim oDialogresult As DialogResult = WinMsgForm.ShowQuestionCustomButtons(sMensaje, sButtons)

                                                Select Case oDialogresult
                                                    Case DialogResult.OK
                                                        m_oArrayConsultas.Add(m_oIntercambioDatos.GeneraConsultaActualizacion(oNodoCopiaVacia.OuterXml))
                                                    Case DialogResult.Cancel
                                                        'Se mantiene el existente
                                                    Case DialogResult.Abort
                                                        m_oArrayConsultas.Add(m_oIntercambioDatos.GeneraConsultaActualizacion(oNodoCopiaVacia.OuterXml))
                                                        m_bReemplazarTodos = True
                                                    Case DialogResult.Retry
                                                        m_bIgnorarTodos = True
                                                    Case DialogResult.Ignore
                                                        'Entonces no continuo, se sale de la importación
                                                        bContinuar = False
                                                End Select

                                                sInfoTabla.Clear()
                                            End If
                                        End If
                                    Else 'Si no hay filas en la consulta montamos una insert y las añadimos al arrayList para    la transacción
                                        sDatosHashConsulta = ObtenerHashDeConsulta(oNodoCopiaVacia.OuterXml)
                                        If Not m_oHashConsultas.ContainsKey(sDatosHashConsulta) Then
                                            m_oHashConsultas.Add(sDatosHashConsulta, Nothing)
                                            m_oArrayConsultas.Add(m_oIntercambioDatos.GeneraConsultaInsercion(oNodoCopiaVacia.OuterXml))
                                        End If
                                    End If
                                End If
                            End If

                            RecorrerNodo(oNodoHijo, bContinuar, oAuditValues)

                        Next

                    End If
                End If
            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Function DatosNodoXML(ByVal xmlNodeDatos As System.Xml.XmlNode) As String
        Dim sbDatos As New System.Text.StringBuilder

        Try
            For iAtributo As Integer = 1 To xmlNodeDatos.Attributes.Count - 1
                sbDatos.Append(xmlNodeDatos.Attributes(iAtributo).Name)
                sbDatos.Append("=")
                sbDatos.Append(xmlNodeDatos.Attributes(iAtributo).Value)
                sbDatos.Append("; ")
            Next
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sbDatos.ToString
    End Function

    ' *************************************************************************************
    ' * Nombre: DatosExistentesEnBBDD
    ' * Descripción: Obtiene los valores existentes en la BBDD, que están en dsetDatos
    ' * Get: dsetDatos. Contiene las columnas y el registro de la BBDD
    ' * Set: <ninguno>
    ' * Devuelve: Un string formateado con los valores
    ' *************************************************************************************
    Private Function DatosExistentesEnBBDD(ByVal dSetDatos As DataSet) As String
        Dim sbDatos As New System.Text.StringBuilder

        Try
            If dSetDatos.Tables(0).Rows.Count > 0 Then
                For iColumna As Integer = 0 To dSetDatos.Tables(0).Columns.Count - 1
                    sbDatos.Append(dSetDatos.Tables(0).Columns(iColumna).ColumnName)
                    sbDatos.Append("=")
                    sbDatos.Append(dSetDatos.Tables(0).Rows(0).Item(iColumna))
                    sbDatos.Append("; ")
                Next
            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sbDatos.ToString
    End Function

    ' *************************************************************************************
    ' * Nombre: ObtenerHashDeCampo
    ' * Descripción: Devuelve el hashtable correspondiente segun el nombre del campo
    ' * Get: sNombreNodo. Cadena con el nombre del Nodo al que se le quiere asignar un hash table para manejar los valores no   existentes
    ' * Set: <ninguno>
    ' * Devuelve: Un hashtable, que es la colección de valores para un determinado nodo
    ' *************************************************************************************
    Private Function ObtenerHashDeCampo(ByVal sNombreCampo As String, Optional ByVal iNumHash As Integer = 1) As Hashtable

        Dim sNomNodo As String
        Try
            sNomNodo = sNombreCampo.ToLower
            Select Case sNomNodo
                Case ID_EXPEDIENTE, ID_EXPEDIENTE_RELACIONADO, ID_ENTIDAD, ID_ENCARGANTE, ID_REPRESENTANTE, ID_OBJETO_DOMICILIO
                    Return m_oHashIdEntidadesExpedientes

                Case ID_DOMICILIO
                    Return m_oHashDomicilios

                Case ID_ARCHIVO
                    Return m_oHashArchivos

                Case ID_ESTRUCTURA_DOCUMENTAL, ID_ESTRUCTURA_PADRE
                    Return m_oHashEstructuras

                Case ID_INCIDENCIA
                    Return m_oHashIncidencias

                Case ID_ORDEN
                    Return m_oHashOrdenes

                Case ID_OBJETO_AVISABLE
                    Return m_oHashIdAvisables

                Case ID_OBJETO_WORKFLOW
                    Return m_oHashIdWorkflow

                Case ID_ELEMENTO_FIRMADO
                    Return m_oHashElementosFirmados

                Case ID_SUPERFICIE
                    If iNumHash = 1 Then
                        Return m_oHashSuperficies
                    ElseIf iNumHash = 2 Then
                        Return m_oHashSuperficiesExpedientes
                    Else
                        Return Nothing
                    End If

                Case ID_AGRUPACION
                    Return m_oHashAgrupaciones

                Case Else
                    ' Si no se encuentra devuelvo Nothing
                    Return Nothing
            End Select

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ReemplazarValoresNegativos
    ' * Descripción: Reemplaza los id que son nuevos y son negativos para manejarlos como contadores
    ' * Get: oNodo. Nodo al que hay que cambiarle los ID temporales por los reales
    ' *      iNumHash. Para saber que hash manejar
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con los ids cambiados
    ' *************************************************************************************
    Private Function ReemplazarValoresNegativos(ByVal xmlNodeOrigen As System.Xml.XmlNode, Optional ByVal iNumHash As Integer = 1) As System.Xml.XmlNode
        Dim iValor As Integer
        Dim lIdVariable As Long
        Dim hasNumeros As Hashtable
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim xmlNodeSalida As System.Xml.XmlNode

        Try
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)

            For Each oAtributoActual In xmlNodeOrigen.Attributes
                hasNumeros = ObtenerHashDeCampo(oAtributoActual.Name, iNumHash)
                If Not hasNumeros Is Nothing Then
                    If IsNumeric(oAtributoActual.Value) Then
                        lIdVariable = CLng(oAtributoActual.Value)
                        If lIdVariable < 0 Then
                            If hasNumeros.Contains(lIdVariable) Then
                                iValor = CInt(hasNumeros(lIdVariable))
                            Else
                                ' Devuelvo un incremento en el id para temporales
                                iValor = m_oIntercambioDatos.DameNuevoId(oAtributoActual.Name, iNumHash)
                                hasNumeros.Add(lIdVariable, iValor)
                            End If
                            xmlNodeSalida.Attributes(oAtributoActual.Name).Value = CStr(iValor)
                        End If
                    End If
                End If
            Next

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ReemplazarValoresExistentes
    ' * Descripción: Reemplaza los id que ya tenían un X positivo (importación) o negativo(exportación)
    ' *              y deben ser cambiados por sus correlativos
    ' * Get: oNodo. Nodo al que hay que cambiarle los ID ya existentes por los nuevos
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con los ids cambiados
    ' *************************************************************************************
    Private Function ReemplazarValoresExistentes(ByVal xmlNodeOrigen As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim lIdVariable As Long
        Dim iIdNuevo As Integer
        Dim iValor As Object
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim xmlNodeSalida As System.Xml.XmlNode

        Try
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)

            For Each oAtributoActual In xmlNodeSalida.Attributes
                Select Case oAtributoActual.Name.ToLower
                    Case ID_EXPEDIENTE, ID_EXPEDIENTE_RELACIONADO, ID_ENTIDAD, ID_ENCARGANTE, ID_REPRESENTANTE, ID_OBJETO_DOMICILIO
                        If Not IsNumeric(oAtributoActual.Value) Then Continue For
                        lIdVariable = CLng(oAtributoActual.Value)

                        iValor = m_oHashIdEntidadesExpedientes(lIdVariable)

                        If iValor Is Nothing Then
                            Continue For
                        Else
                            oAtributoActual.Value = CStr(iValor)
                        End If
                    Case Else
                        Continue For
                End Select
            Next

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ReemplazarCertificadoYRutas
    ' * Descripción: Reemplaza los id de los certificados y las rutas que imposibilitan la navegación en el directorio objetivo
    ' * Get: oNodo. Nodo al que hay que cambiarle los ID ya existentes por los nuevos
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con los ids cambiados
    ' *************************************************************************************
    Private Function ReemplazarCertificadoYRutas(ByVal xmlNodeOrigen As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim bNodoFirmado As Boolean
        Dim lIdVariable As Long
        Dim iIdNuevo As Integer
        Dim iValor As Object
        Dim oFirmador As FirmaDigital
        Dim oHash As Hashtable
        Dim sNumSerieCertificado As String
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim xmlNodeSalida As System.Xml.XmlNode
        Dim sNomNodo As String

        Try
            bNodoFirmado = False
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)

            For Each oAtributoActual In xmlNodeSalida.Attributes

                sNomNodo = oAtributoActual.Name.ToLower
                If sNomNodo = ID_CERTIFICADO Then

                    'Si tiene certificado lo busco por el numero de serie
                    If xmlNodeOrigen.Name.ToLower = "ElementoFirmado".ToLower Then ' ES UN NODO FIRMADO
                        If Not xmlNodeSalida.Attributes(NUMERO_SERIE) Is Nothing Then
                            'si el nodo tiene certificado lo busco
                            oFirmador = New FirmaDigital
                            oAtributoActual.Value = oFirmador.DameIdCertificadoDeNumeroSerie(xmlNodeOrigen.Attributes(NUMERO_SERIE).Value)
                            bNodoFirmado = True
                        End If
                    End If

                ElseIf sNomNodo = RUTA Then
                    ' Si es la ruta, ver pq es nuevo expediente si lo fuera
                    oAtributoActual.Value = ModificaRutaSiEsNuevoExpediente(oAtributoActual.Value)
                End If

            Next

            'Si es un nodo firmado elimino el numero de serie del certificado para presentar mejor info de error en la importación (menos confuso)
            If bNodoFirmado Then xmlNodeSalida.Attributes.RemoveNamedItem(NUMERO_SERIE)

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ComprobarNodoExpedienteParaEvlaRex
    ' * Descripción: Comprueba si el expediente ya existe en la BBDD, si existe salta, si no genera una consulta para 
    ' * insertar los datos del expediente y asignarles la clave que ya se ha creado (si el codigo es igual)
    ' * Get: oNodo. Nodo al que hay que cambiarle los ID ya existentes por los nuevos
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con los ids cambiados
    ' *************************************************************************************
    Private Function ComprobarNodoExpedienteParaEvlaRex(ByVal xmlNodeOrigen As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente
        Dim bAEliminar As Boolean
        Dim sNuevoCodExpediente As String
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim xmlNodeSalida As System.Xml.XmlNode

        Try
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)
            bAEliminar = False

            For Each oAtributoActual In xmlNodeSalida.Attributes
                If oAtributoActual.Name.ToLower = ID_EXPEDIENTE Then
                    If CInt(oAtributoActual.Value) < 0 Then
                        bAEliminar = True
                    End If
                    Exit For
                End If
            Next


            If bAEliminar Then
                'Si el expediente es nuevo, le asigno un nuevo código
                oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
                For Each oAtributoActual In xmlNodeSalida.Attributes

                    If oAtributoActual.Name.ToLower = EXPEDIENTE_CODIGO Then
                        sNuevoCodExpediente = oExpediente.GetCodigoNuevoExpediente(Nothing, EstadoDeUsuario.CodigoDelegacion, True)
                        m_sAntiguoCodigoExpediente = oAtributoActual.Value
                        oAtributoActual.Value = sNuevoCodExpediente
                        m_sNuevoCodigoExpediente = sNuevoCodExpediente
                        Exit For
                    End If
                Next
            End If

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ComprobarNodoExpedienteParaTorneRa
    ' * Descripción: Modifica el nodo del expediente para tratarlo para importar en el estudio de la TORTAFEN
    ' * Get: oNodo. Nodo al que hay que cambiarle los ID ya existentes por los nuevos
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con los ids cambiados
    ' *************************************************************************************
    Private Function ComprobarNodoExpedienteParaTorneRa(ByVal xmlNodeOrigen As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim xmlNodeSalida As System.Xml.XmlNode
        Dim iContador As Integer
        Dim iResultado As Integer = 0
        Dim lIdExpeCodAnterior As Long
        Dim sCodNuevo, sCodConContador As String
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim oCodigoExped As System.Xml.XmlAttribute
        Dim sCodigo As String
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)

            For Each oAtributoActual In xmlNodeSalida.Attributes
                If oAtributoActual.Name.ToLower = EXPEDIENTE_CODIGO Then
                    oCodigoExped = oAtributoActual
                    sCodigo = oAtributoActual.Value
                    Exit For
                End If
            Next

            For Each oAtributoActual In xmlNodeSalida.Attributes
                If oAtributoActual.Name.ToLower = ID_EXPEDIENTE Then
                    lIdExpeCodAnterior = CLng(oAtributoActual.Value)

                    'Buscar si hay expediente con el cod actual, si no hay, con que cuente este registro
                    'si hay, con un positivo
                    If lIdExpeCodAnterior > 0 Then
                        If Not m_oHashIdEntidadesExpedientes.ContainsKey(lIdExpeCodAnterior) Then
                            m_oHashIdEntidadesExpedientes.Add(lIdExpeCodAnterior, lIdExpeCodAnterior)
                        End If
                    Else
                        iContador = 1
                        sCodNuevo = sCodigo
                        'Comprobar se existe expediente con ese código. Si no existe, utilizarlo. Si existe, componer con el número entre paréntesis el nuevo código y repetir
                        'Comprobarlo hasta que no exista el código
                        Do
                            oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
                            sCodConContador = sCodigo
                            iResultado = oExpediente.ExisteExpedienteFromCodigo(sCodConContador, True)

                            ' No obtengo nuevo codigo del GetNuevoExpediente, porque por expediente cortado no tiene sentido que lo cambie y cree expediente en el estudio sin tener su entidad
                            ' de recepción
                            iContador += 1
                            sCodigo = sCodNuevo + " (" + iContador.ToString + ")"
                        Loop While iResultado <> -1

                        'Si existe el expediente le cambio el codigo al nodo del expediente al que no existe, para que se dé de alta en lugar de cortarlo
                        oCodigoExped.Value = sCodConContador
                        'Como no existe expediente con ese código, calculo su id correspondiente
                        iResultado = m_oIntercambioDatos.DameNuevoId(ID_EXPEDIENTE, 1)

                        'Guardar en la hash la relación entre el id antiguo y el nuevo
                        If Not m_oHashIdEntidadesExpedientes.ContainsKey(lIdExpeCodAnterior) Then
                            m_oHashIdEntidadesExpedientes.Add(lIdExpeCodAnterior, iResultado.ToString)
                        End If

                        'Asignar al nodo del expediente el nuevo id
                        oAtributoActual.Value = iResultado.ToString
                    End If
                    Exit For
                End If
            Next

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ' *************************************************************************************
    ' * Nombre: ComprobarArquitecto
    ' * Descripción: Comprueba si existe el arquitecto para poder insertarlo
    ' * Get: oNodo. Nodo a tratar
    ' * Set: <ninguno>
    ' * Devuelve: Un booleano informando de si existe el colegiado
    ' *************************************************************************************
    Private Function ComprobarArquitecto(ByVal xmlNodeOrigen As System.Xml.XmlNode) As Boolean
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim iColegiado As Integer
        Dim oArquitecto As ComponentesDeServidor.Arquitectos.Arquitecto

        Try

            'Recupero el número de colegiado
            For Each oAtributoActual In xmlNodeOrigen.Attributes
                If oAtributoActual.Name.ToLower = ID_COLEGIADO Then
                    iColegiado = CInt(oAtributoActual.Value)
                    Exit For
                End If
            Next

            ' Si no existe, le devuelvo falso
            oArquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto
            Return oArquitecto.ExisteColegiado(iColegiado)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function ObtenerHashDeConsulta(ByVal sXmlDatos As String) As String
        Dim bFilaVacia As Boolean = False
        Dim i As Integer
        Dim oValor As Object
        Dim sCampo As String
        Dim sArrayValoresConsulta() As String
        Dim sbConsultaHash As System.Text.StringBuilder

        Try
            Dim xmlNodo As System.Xml.XmlNode = DameNodoRaiz(sXmlDatos)
            sbConsultaHash = New System.Text.StringBuilder

            Dim xmlAtri As System.Xml.XmlAttribute
            Dim arrValores() As String
            Dim sTabla As String

            xmlAtri = xmlNodo.Attributes.GetNamedItem("info_tabla")
            arrValores = xmlAtri.Value.Split(":")
            sTabla = arrValores(0)

            sArrayValoresConsulta = arrValores(1).Split(";")

            sbConsultaHash.Append(sTabla & ":")

            For i = 0 To xmlNodo.Attributes.Count - 1

                If Not xmlNodo.Attributes(i) Is xmlAtri Then
                    sCampo = xmlNodo.Attributes(i).Name

                    If System.Array.IndexOf(sArrayValoresConsulta, sCampo) >= 0 Then
                        bFilaVacia = True

                        If sbConsultaHash.Length > 0 Then sbConsultaHash.Append(";")

                        sbConsultaHash.Append(xmlNodo.Attributes(i).Name)
                        sbConsultaHash.Append("=")

                        If xmlNodo.Attributes(i).Value = "<NULL>" Then
                            sbConsultaHash.Append("null")
                        Else
                            oValor = xmlNodo.Attributes(i).Value
                            sbConsultaHash.Append(oValor.ToString)
                        End If
                    End If
                End If
            Next

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sbConsultaHash.ToString
    End Function


    Private Function DameNodoRaiz(ByVal sXmlDatos As String) As System.Xml.XmlNode
        Dim xmlDoc As System.Xml.XmlDocument
        Dim xmlNodoDatos As System.Xml.XmlNode

        Try
            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(sXmlDatos)
            xmlNodoDatos = xmlDoc.ChildNodes(0)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return xmlNodoDatos
    End Function

    ' *************************************************************************************
    ' * Nombre: ModificarNodoSiExisteNif
    ' * Descripción: Comprueba si existe el nif para modificarlo antes de insertarlo
    ' * Get: oNodo. Nodo a tratar
    ' * Set: <ninguno>
    ' * Devuelve: Un xmlNode con el id de la entidad cambiado si ya existía el nif
    ' *************************************************************************************
    Private Function ModificarNodoSiExisteNif(ByVal xmlNodeOrigen As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim lIdVariable As Long
        Dim iNuevoId As Integer
        Dim oEntidad As ComponentesDeServidor.Entidad
        Dim sNif As String = ""
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim xmlNodeSalida As System.Xml.XmlNode

        Try
            xmlNodeSalida = xmlNodeOrigen.CloneNode(False)

            For Each oAtributoActual In xmlNodeSalida.Attributes
                If oAtributoActual.Name.ToLower = NIF Then
                    sNif = oAtributoActual.Value.Trim
                    Exit For
                End If
            Next

            oEntidad = New ComponentesDeServidor.Entidad
            If oEntidad.ExisteNIF(sNif, iNuevoId) Then
                For Each oAtributoActual In xmlNodeSalida.Attributes
                    If oAtributoActual.Name.ToLower = ID_ENTIDAD Then
                        lIdVariable = CLng(oAtributoActual.Value)

                        If Not m_oHashIdEntidadesExpedientes.ContainsKey(lIdVariable) Then
                            m_oHashIdEntidadesExpedientes.Add(lIdVariable, iNuevoId.ToString)
                            oAtributoActual.Value = iNuevoId.ToString
                        End If
                        Exit For
                    End If
                Next
            End If

            Return xmlNodeSalida

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ' *************************************************************************************
    ' * Nombre: ValidarDatosParaGenerarConsulta
    ' * Descripción: Dependiendo de la tabla del nodo a tratar, se validan los valores antes de pasarselos al procedimiento de obtención de consulta
    ' * Get: oNodo. Nodo a tratar
    ' * Set: <ninguno>
    ' * Devuelve: Un boolean informando de si siguiente al proceso de obtención de consultas
    ' *************************************************************************************
    Private Function ValidarDatosParaGenerarConsulta(ByVal xmlNodeOrigen As System.Xml.XmlNode) As Boolean
        Dim bValido As Boolean = True
        Dim lIdVariable As Long
        Dim oAtributoActual As System.Xml.XmlAttribute

        Try
            Select Case xmlNodeOrigen.Name.ToLower
                Case "DatosEncargante".ToLower, "DatosRepresentante".ToLower, "Domicilio".ToLower
                    For Each oAtributoActual In xmlNodeOrigen.Attributes
                        Dim sNomAtributoConMinuc As String
                        sNomAtributoConMinuc = oAtributoActual.Name.ToLower

                        ' COnsidero para todos los id de entidades el mismo tratamiento
                        If sNomAtributoConMinuc = ID_ENCARGANTE OrElse sNomAtributoConMinuc = ID_REPRESENTANTE Then
                            If Not m_oHashIdEntidadesExpedientes.ContainsValue(oAtributoActual.Value) Then
                                bValido = False
                            End If
                        ElseIf sNomAtributoConMinuc = ID_OBJETO_DOMICILIO Then
                            If CDbl(oAtributoActual.Value) < 0 Then
                                If Not m_oHashIdEntidadesExpedientes.ContainsValue(oAtributoActual.Value) Then
                                    bValido = False
                                End If
                            End If
                        End If
                    Next

                Case "DatosEntidad".ToLower, "DatosPersona".ToLower, "DatosOrganismo".ToLower, "DatosBanco".ToLower, "DatosArquitecto".ToLower, "DatosOficina".ToLower, "DatosColegio".ToLower, "DatosDelegacion".ToLower
                    ' Una entidad nunca se da de alta en este proceso, no es parte obligatroia de un documento. Sólo expediente (no entra en el proceso de actualización)
                    bValido = False

                Case "Funcion".ToLower, "DatosArquitectoDoc".ToLower
                    'Estos nodos los manejo en datos de arquitecto
                    bValido = ComprobarArquitecto(xmlNodeOrigen)

                Case Else
            End Select

            Return bValido

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: ObtenerIdCertificado
    ' * Descripción: Si el nodo tiene elementos firmados, el elemento firmado es un certificado
    ' *              y hay que buscar si existe y con que valor se ha insertado
    ' * Get: oNodo. Hay que obtener el número de serie para ver si hay que sustituirlo
    ' * Set: <ninguno>
    ' * Devuelve: El id del certificado con ese número de serie
    ' *************************************************************************************
    Private Function ObtenerIdCertificado(ByVal xmlNodeOrigen As System.Xml.XmlNode) As Integer
        Dim sNumeroSerie As String
        Dim oAtributoActual As System.Xml.XmlAttribute
        Dim oFirmador As FirmaDigital

        Try

            ' Busco el dato del número de serie
            For Each oAtributoActual In xmlNodeOrigen.Attributes
                If oAtributoActual.Name.ToLower = NUMERO_SERIE Then
                    sNumeroSerie = oAtributoActual.Value
                    Exit For
                End If
            Next

            ' Una vez que tengo el número de serie, busco si existe.
            oFirmador = New FirmaDigital
            Return oFirmador.DameIdCertificadoDeNumeroSerie(sNumeroSerie)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' *************************************************************************************
    ' * Nombre: InsertarDocsEnWorkflow
    ' * Descripción: Inserta en workflow los documentos importados de manera automática
    ' *************************************************************************************
    Private Sub InsertarDocsEnWorkflow()
        Dim iId As Integer
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEnum As IDictionaryEnumerator
        Dim bTerminado As Boolean

        Try

            If Not TORNERA Then
                oEnum = m_oHashIdWorkflow.GetEnumerator
                oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

                Do
                    bTerminado = oEnum.MoveNext
                    If bTerminado Then
                        iId = CInt(oEnum.Value)
                        oDocumento.InsertarDocumentoEnWorkFlow(iId, eEstadosWorkFlow.Recepcionado, eTiposInformacionWorkFlow.InformacionInterna)
                    End If
                Loop Until bTerminado = False
            End If

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub


    ' *************************************************************************************
    ' * Nombre: ModificaRutaSiEsNuevoExpediente
    ' * Descripción: Modifica la ruta para cambiar el código del expediente si hubiera sufrido modificación
    ' * Get: sRutaCompletaFichero. La ruta completa del fichero, en la que hay que cambiar el expediente
    ' * Set: <ninguno>
    ' * Devuelve: Un String
    ' *************************************************************************************
    Private Function ModificaRutaSiEsNuevoExpediente(ByVal sRutaCompletaFichero As String) As String
        Dim sRutaFinal, sRutaYFichero As String

        Try
            Dim sRuta As String

            If Not m_sNuevoCodigoExpediente Is Nothing AndAlso Not m_sAntiguoCodigoExpediente Is Nothing Then
                sRuta = sRutaCompletaFichero.Substring(0, sRutaCompletaFichero.LastIndexOf("\") + 1)
                sRutaYFichero = sRutaCompletaFichero.Substring(sRutaCompletaFichero.LastIndexOf("\") + 1)
                sRuta = sRuta.Replace(m_sAntiguoCodigoExpediente, m_sNuevoCodigoExpediente)
                sRutaFinal = sRuta & sRutaYFichero
            Else
                sRutaFinal = sRutaCompletaFichero
            End If

            Return sRutaFinal
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sRutaCompletaFichero)
            Throw New LogSavedException
        End Try
    End Function

    Private Function bHayDocsConTratamientoDigital(ByVal sXmlPath As String) As Boolean
        Dim iNumDocs As Integer
        Try
            Dim oStream As New System.IO.StreamReader(sXmlPath, True)
            Dim oSettings As New Xml.XmlReaderSettings
            oSettings.XmlResolver = Nothing
            Dim xPathDoc As Xml.XPath.XPathDocument
            Try
                xPathDoc = New Xml.XPath.XPathDocument(Xml.XmlReader.Create(oStream, oSettings))
            Finally
                oStream.Close()
            End Try
            Dim xPathNav As Xml.XPath.XPathNavigator = xPathDoc.CreateNavigator()
            Dim xPathExp As Xml.XPath.XPathExpression = xPathNav.Compile("count(//DatosDocumento[@Id_Tratamiento_Formato='" & CStr(2) & "'])")
            iNumDocs = CInt(xPathNav.Evaluate(xPathExp))
            If iNumDocs > 0 Then Return True Else Return False

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region
#End Region

End Class
