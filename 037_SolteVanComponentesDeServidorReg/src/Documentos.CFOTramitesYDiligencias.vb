Imports System.Collections
Imports ComponentAce.Compression.ZipForge

Imports System.IO
Imports System.Net.Mail
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Xml
Imports System.Xml.XPath
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Metodos Publicos"

#Region "CFO"

#Region "Nuevos"

#Region "CFO Tramites y CFO Diligencias"

    ''' <summary>Asocia los archivos que vienen dentro de un zip como anexos a un tramite CFO, generando primero un archivo contenido en un Zip</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dTableArchivos">Tabla que contiene los ficheros que van a asociarse al documento</param>
    ''' <param name="sUsuario">El login del usuario que verifica el expediente</param>
    ''' <returns>-1 si hay algun error; el identificador del archivo asociado (0 si no hay archivos) si ha ido todo bien</returns>
    Public Function AsociarArchivosCFOTramite(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iIdTipoArchivoCFO As Integer, _
                                        ByVal dTableArchivos As DataTable, _
                                        ByVal sUsuario As String) As Integer

        ' Objetos genericos
        Dim dbTrans As IDbTransaction = Nothing
        ' Every row with content is written as a file in the compression directory and zipped
        ' into Cfovisado.zip. The zip is then stored as one CFO file within a single
        ' transaction. FileMode.Create overwrites any existing file of that name.
        Dim dbConnection As IDbConnection = Nothing
        Dim oArchive As ZipForge = New ZipForge
        Dim sDirectory As String = Nothing

        Try
            Dim iNumArch As Integer
            Dim iIdArchivoCategoria As Integer
            Dim sFileZip, sFileToAdd As String
            Dim oRow As DataRow

            ' Iniciamos las transacciones.
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            sDirectory = Path.Combine(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(sDirectory)
            sFileZip = Path.Combine(sDirectory, "Cfovisado.zip")

            With oArchive
                .FileName = sFileZip
                .OpenArchive(IO.FileMode.Create)

                'Implementacion:
                'Si cada uno de los archivos que se han subido tiene contenido
                'entonces agrego cada archivo al Zip
                For Each oRow In dTableArchivos.Rows
                    'aqui se van agregando archivos al zip

                    ' Si el archivo tiene contenido entonces lo agrego con el metodo AddFiles.
                    If Not (oRow("Content") Is System.DBNull.Value) Then
                        ' This is a flag, not a count: any row with content sets it to 1.
                        iNumArch = 1
                        ' BaseDir is the folder the files are written to, so their entry names
                        ' are taken relative to it.
                        .BaseDir = sDirectory
                        ' A name that resolves outside sDirectory throws ArgumentException,
                        ' which rolls back and returns -1. A DBNull name fails in CStr the
                        ' same way.
                        sFileToAdd = CombinarRutaEnDirectorio(sDirectory, CStr(oRow("nombre")))
                        ' AddFiles works on paths, so the content must exist as a file before
                        ' it is added.
                        Generic.ServiceComponents.IOUtils.CreateFile(oRow("Content"), sFileToAdd)
                        .AddFiles(sFileToAdd)
                    End If
                Next
                ' The archive is closed before its bytes are read below, so the file on disk
                ' is complete.
                .CloseArchive()
            End With

            ' Si hay algún archivo en el zip, lo grabo en la tabla oportuna
            If iNumArch > 0 Then
                ' This is reached only when at least one row had content. The zip path is
                ' passed in, and the record is always named Cfovisado.zip.
                iIdArchivoCategoria = AsociarArchivoCategoria(dbTrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO, iIdTipoArchivoCFO, GetBytesFromPdf(sFileZip), "Cfovisado.zip", sUsuario)

                ' Elimino el archivo zip original y el temporal
                Try
                    ' Cleanup errors are swallowed. Leftover files never undo the stored
                    ' record, and the commit still follows.
                    If File.Exists(sFileZip) Then
                        File.Delete(sFileZip)
                        ' Every row is visited, including those without content. A name
                        ' rejected by CombinarRutaEnDirectorio ends the cleanup quietly.
                        For Each oRow In dTableArchivos.Rows
                            sFileToAdd = CombinarRutaEnDirectorio(sDirectory, CStr(oRow("nombre")))
                            If File.Exists(sFileToAdd) Then
                                File.Delete(sFileToAdd)
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Commit de la transaccion
            dbTrans.Commit()
            ' The result is 0 when no row had content: nothing was stored and the empty
            ' transaction is committed.
            Return iIdArchivoCategoria

        Catch excepGen As LogSavedException
            ' Rollback de la transaccion.
            If dbTrans IsNot Nothing Then
                ' This type is not logged again here, unlike the general case below.
                dbTrans.Rollback()
            End If
            Return -1

        Catch excepCritica As Exception
            ' Rollback de la transaccion:
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If

            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)

            Return -1

        Finally
            ' This runs on every path, including after a commit.
            Try
                oArchive.CloseArchive()
                If sDirectory IsNot Nothing AndAlso Directory.Exists(sDirectory) Then Directory.Delete(sDirectory, True)
            Catch ex As Exception
            End Try
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConnection)
        End Try

    End Function

    ''' <summary>Asocia un archivo a un tramite CFO</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dbTrans">Transaccion actual</param>
    ''' <param name="oArchivo">Archivo a asociar</param>
    ''' <param name="sNombreArchivo">Nombre a aasignar al archivo</param>
    ''' <param name="sUsuario">El login del usuario que verifica el expediente</param>
    ''' <returns>El identificador del archivo asociado</returns>
    Public Function AsociarArchivoCFOTramite(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                             ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCFO As Integer, _
                                             ByVal oArchivo As Byte(), ByVal sNombreArchivo As String, _
                                             ByVal sUsuario As String) As Integer

        Try
            ' This uses the caller's transaction and never commits or rolls back; the caller
            ' owns both.
            Dim iIdArchivoCategoria As Integer = AsociarArchivoCategoria(dbTrans, iIdExpediente, iIdDocumento, _
                                              ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO, iIdTipoArchivoCFO, _
                                              oArchivo, sNombreArchivo, sUsuario)
            Return iIdArchivoCategoria

        Catch excepGen As LogSavedException
            Throw excepGen

        Catch excepCritica As Exception
            ' Any other exception is logged here and replaced by a new LogSavedException, and
            ' the original is not attached to it.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>Aprueba la diligencia de un documento CFO hecha por el tecnico</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dPrecio">Precio de la tarea del visado</param>
    ''' <param name="sXmlDatosAparejadores">Cadena XML con los datos de los aparejadores </param>
    ''' <param name="oArchivo">Archivo a asociar</param>
    ''' <param name="sNombreArchivo">Nombre del archivo</param>
    ''' <param name="sCodigoBELLAREX">Codigo del CFO a asignar (no es obligatorio, puede ir a "")</param>
    ''' <param name="sUsuario">El sLogin del usuario que verifica el expediente</param>
    ''' <param name="sObservaciones">Observaciones del tecnico</param>
    ''' <returns>Verdadero si ha ido bien el proceso; Falso en caso contrario</returns>
    Public Function AprobarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                      ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, _
                                      ByVal oArchivo As Byte(), ByVal sNombreArchivo As String, _
                                      ByVal sCodigoBELLAREX As String, _
                                      ByVal sUsuario As String, ByVal sObservaciones As String) As Boolean

        Dim dsDocumentosAsociados As DataSet

        ' Objetos genericos
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConnection As IDbConnection = Nothing
        Dim iIdArchivoCategoria As Integer
        Dim bConfirmada As Boolean = False

        Try

            dsDocumentosAsociados = New DataSet

            ' Antes de nada miro si hay algun documento relacionado en modificacion 
            ' tecnica o aprobado tecnico que me vaya a afectar al tramite.
            dsDocumentosAsociados = DameIncidenciasDocumento(iIdExpediente, iIdDocumento, 2)

            ' Iniciamos las transacciones.
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            ' Grabamos los datos de la base de datos.
            iIdArchivoCategoria = AsociarArchivoCFOTramite(dbTrans, iIdExpediente, iIdDocumento, _
                                                           ComponentesDeServidor.Constantes.TiposArchivosCFO.VisadoRiesgo, _
                                                           oArchivo, sNombreArchivo, sUsuario)

            ' This records the file id just returned, so the diligence row points at the
            ' stored file. The observations are stored here even when empty.
            ActualizarEstadoCFODiligencia( _
                dbTrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Diligenciado, -1, _
                iIdArchivoCategoria, sObservaciones, -1, -1, sUsuario)

            ' An empty or Nothing code selects the overload that writes price and revision
            ' only, and that update always runs. A non-empty code goes through the overload
            ' that exits when there is nothing to write.
            If sCodigoBELLAREX <> "" Then
                ActualizarCFOTramite(dbTrans, iIdExpediente, iIdDocumento, dPrecio, -1, sCodigoBELLAREX, sUsuario)
            Else
                ' The revision is -1 here, so only the price is given a value.
                ActualizarCFOTramite(dbTrans, iIdExpediente, iIdDocumento, dPrecio, -1, sUsuario)
            End If

            ' Doy de baja la incidencia:
            ' Miramos si tiene una incidencia pendiente, si la tiene la doy de baja.
            Dim drIncidencias As DataRow()
            ' This filters the snapshot read before the transaction was opened, so incidents
            ' written inside this transaction are not in it.
            drIncidencias = dsDocumentosAsociados.Tables("Incidencias").Select("Fecha_Baja IS NULL")
            ' The document state changes only when 888 is the sole open incident. If other
            ' incidents are open, the Else branch closes every open 888 and leaves the state
            ' as it is.
            If drIncidencias.Length = 1 AndAlso _
               drIncidencias(0)("Id_Incidencia") = 888 Then
                DarDeBajaIncidenciaDeDocumento(dbTrans, iIdExpediente, iIdDocumento, drIncidencias(0)("Num_Incidencia"), _
                                               Now, sUsuario)
                ' ComprobarEstados takes no transaction; it is given only the document keys.
                If ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                    ' Inserto el estado.
                    InsertarEstadoDocumento(dbTrans, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})
                End If
            Else
                drIncidencias = dsDocumentosAsociados.Tables("Incidencias").Select("Fecha_Baja IS NULL AND Id_Incidencia = " & 888)
                For Each drIncidencia As DataRow In drIncidencias
                    DarDeBajaIncidenciaDeDocumento(dbTrans, iIdExpediente, iIdDocumento, drIncidencia("num_incidencia"), _
                                                   Now, sUsuario)
                Next
            End If

            ' Inserto incidencia del tipo "Documentación adicional" en caso de que se hayan detectado
            ' observaciones
            If sObservaciones <> "" Then
                ' Empty observations add no 913 incident.
                InsertarIncidenciaDocumento(dbTrans, iIdExpediente, iIdDocumento, 913, sObservaciones, sUsuario)
            End If

            ' Commit de la transaccion
            dbTrans.Commit()
            bConfirmada = True

            ' Insertamos los datos en la tabla de Aparejadores
            ActualizarDatosAparejadores(sXmlDatosAparejadores, sUsuario)

            ' This is reached only after both the commit and the technicians' update. A
            ' failure in that update returns False although the approval is already committed.
            Return True

        Catch excepGen As LogSavedException
            ' Rollback de la transaccion.
            If dbTrans IsNot Nothing AndAlso Not bConfirmada Then
                dbTrans.Rollback()
            End If
            Return False

        Catch excepCritica As Exception
            ' Rollback de la transaccion:
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If

            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)

            ' Devolvemos false.
            Return False

        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConnection)
        End Try
    End Function

    ''' <summary>
    ''' This delegates with empty observations, so no 913 incident is added.
    ''' </summary>
    Public Function AprobarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                      ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, _
                                      ByVal oArchivo As Byte(), ByVal sNombreArchivo As String, _
                                      ByVal sCodigoBELLAREX As String, _
                                      ByVal sUsuario As String) As Boolean

        Dim bResultado As Boolean

        Try
            bResultado = AprobarDiligencia(iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sUsuario, "")

            Return bResultado

        Catch excepGen As LogSavedException
            ' The full overload returns False on failure instead of throwing.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)

            ' Devolvemos false.
            Return False

        Finally
        End Try
    End Function

    ''' <summary>Deniega la diligencia de un documento CFO hecha por el tecnico</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="sCodigoBELLAREX">Codigo del CFO a asignar (no es obligatorio, puede ir a "")</param>
    ''' <param name="sUsuario">El sLogin del usuario que verifica el expediente</param>
    ''' <param name="sObservaciones">Observaciones del tecnico que deniega la diligencia</param>
    ''' <returns>Verdadero si ha ido bien el proceso; Falso en caso contrario</returns>
    Public Function DenegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                      ByVal sXmlDatosAparejadores As String, _
                                      ByVal sObservaciones As String, _
                                      ByVal sCodigoBELLAREX As String, _
                                      ByVal sUsuario As String) As Boolean

        Dim dsDocumentosAsociados As DataSet

        ' Objetos genericos
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConnection As IDbConnection = Nothing
        Dim bConfirmada As Boolean = False

        Try
            dsDocumentosAsociados = New DataSet

            ' Antes de nada miro si hay algun documento relacionado en modificacion 
            ' tecnica o aprobado tecnico que me vaya a afectar al tramite.
            dsDocumentosAsociados = DameIncidenciasDocumento(iIdExpediente, iIdDocumento, 2)

            ' Iniciamos las transacciones.
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            ' Grabamos los datos de la base de datos.
            ActualizarEstadoCFODiligencia( _
                dbTrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Denegado, -1, _
                -1, sObservaciones, -1, -1, sUsuario)

            ' Price and revision are -1, so only the code is given; with an empty code the
            ' tramite row is not touched at all.
            If sCodigoBELLAREX <> "" Then
                ActualizarCFOTramite(dbTrans, iIdExpediente, iIdDocumento, -1, -1, sCodigoBELLAREX, sUsuario)
            End If

            ' Doy de baja la incidencia:
            Dim drIncidencias As DataRow()
            ' The open 888 incidents are closed before the new 888 is inserted below. The new
            ' one is absent from the snapshot, so after commit it is the only open 888.
            drIncidencias = dsDocumentosAsociados.Tables("Incidencias").Select("Fecha_Baja Is NULL")
            If drIncidencias.Length = 1 AndAlso _
               drIncidencias(0)("Id_Incidencia") = 888 Then
                DarDeBajaIncidenciaDeDocumento(dbTrans, iIdExpediente, iIdDocumento, drIncidencias(0)("Num_Incidencia"), _
                                               Now, sUsuario)
                If ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                    ' Inserto el estado.
                    InsertarEstadoDocumento(dbTrans, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})
                End If
            Else
                ' Doy de baja las incidencias pendientes de ese tipo.
                drIncidencias = dsDocumentosAsociados.Tables("Incidencias").Select("Fecha_Baja Is NULL And Id_Incidencia = " & 888)
                For Each drIncidencia As DataRow In drIncidencias
                    DarDeBajaIncidenciaDeDocumento(dbTrans, iIdExpediente, iIdDocumento, drIncidencia("num_incidencia"), _
                                                   Now, sUsuario)
                Next
            End If

            ' Inserto la incidencia de Denegado por diligenciar.
            InsertarIncidenciaDocumento(dbTrans, iIdExpediente, iIdDocumento, 888, sObservaciones, sUsuario)

            ' Commit de la transaccion
            dbTrans.Commit()
            bConfirmada = True

            ' This runs after the commit and outside the transaction. If it throws, the denial
            ' stays stored while the method returns False. Malformed XML is ignored and still
            ' counts as success.
            ActualizarDatosAparejadores(sXmlDatosAparejadores, sUsuario)

            Return True

        Catch excepGen As LogSavedException
            ' Rollback de la transaccion.
            If dbTrans IsNot Nothing AndAlso Not bConfirmada Then
                dbTrans.Rollback()
            End If
            Return False

        Catch excepCritica As Exception
            ' Rollback de la transaccion:
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If

            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)

            ' Devolvemos false.
            Return False

        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConnection)
        End Try
    End Function


    ''' <summary>
    ''' This delegates with an empty code, so the tramite row is left untouched.
    ''' </summary>
    Public Function DenegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                      ByVal sXmlDatosAparejadores As String, _
                                      ByVal sObservaciones As String, _
                                      ByVal sUsuario As String) As Boolean

        Dim bResultado As Boolean

        Try
            bResultado = DenegarDiligencia(iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, "", sUsuario)

            Return bResultado

        Catch excepGen As LogSavedException
            Return False

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)

            ' Devolvemos false.
            Return False

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Devuelve las diligencias CFO diligenciadas sin fecha de aviso, pendientes de enviar
    ''' </summary>
    ''' <returns>DataSet con los datos de las diligencias</returns>
    Public Function GetDiligenciasPendientesAviso() As DataSet

        ' This returns diligences with Id_Entidad_Diligencia = 0 that are Diligenciado, have a
        ' diligence date, have no notice yet and have a VisadoRiesgo file, minus the rows the
        ' loop removes.
        Dim dbCommand As IDbCommand
        Dim dsDocumentosOpinionNotificados As DataSet


        Try

            dsDocumentosOpinionNotificados = New DataSet

            'tramitador
            dbCommand = Consultas.dbCmdSelectCFOTramiteCFODiligenciaCFOArchivos("Id_Entidad_Diligencia=0 And" & _
                                   " fecha_diligenciada is not null" & _
                                   " and Id_Estatus_diligencia=" & ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Diligenciado & " And" & _
                                   " id_Aviso Is null" & _
                                   " And Id_Tipo_Archivo= " & _
                                   ComponentesDeServidor.Constantes.TiposArchivosCFO.VisadoRiesgo)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsDocumentosOpinionNotificados, "CFO_Diligencia")

            For Each drDiligencia As DataRow In dsDocumentosOpinionNotificados.Tables("CFO_Diligencia").Rows
                ' VB And does not short-circuit, so both lookups run for every row. Not
                ' applies to the whole Is test, so a row is dropped only when the document
                ' lacks the AprobadoTecnico state and its Anulado value is not Nothing.
                If ComprobarEstados(drDiligencia("id_expediente"), drDiligencia("id_documento"), Constantes.EstadosDocumento.AprobadoTecnico) = False And Not DameValorCampoEnDocumento(drDiligencia("id_expediente"), drDiligencia("id_documento"), "Anulado") Is Nothing Then
                    ' Delete marks the row instead of taking it out of Rows, which lets the
                    ' For Each keep going; the marked rows leave the table only at
                    ' AcceptChanges below.
                    drDiligencia.Delete()
                End If
            Next

            ' This must come after the loop: it removes the rows marked as deleted so the
            ' caller never receives them.
            dsDocumentosOpinionNotificados.Tables("CFO_Diligencia").AcceptChanges()

            Return dsDocumentosOpinionNotificados

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()

        End Try
    End Function

    ' <summary>Actualiza los datos de los aparejadores</summary>
    ' <returns>nada</returns>
    Private Sub ActualizarDatosAparejadores(ByVal sXmlDatosAparejadores As String, ByVal sUsuario As String)
        Try

            Dim xmlDatosAparejadores As New XmlDocument
            ' External resources referenced by the document, such as a DTD, are not fetched
            ' during LoadXml.
            xmlDatosAparejadores.XmlResolver = Nothing
            Try 'Intentamos cargar el string en el objeto XmlDocument.
                xmlDatosAparejadores.LoadXml(sXmlDatosAparejadores)

            Catch
                ' Malformed or empty input ends the method silently. No technician is updated
                ' and no error reaches the caller.
                Return
            End Try


            Dim elemContribuyente As XmlElement
            Dim oEntidad As Entidad
            Dim iIdEntidadAparejador As Integer
            Dim sCalle, sNumero, sPiso, sCodPostal, sCodMunicipio As String
            Dim sCodigoMail As String
            Dim iResModifyDomicilio As Integer
            Dim dsResModifyDomicilio As DataSet
            Dim iResModifyMail As Integer
            Dim dsResModifyMail As DataSet
            Dim oArquitecto As Arquitecto

            ' Nothing here runs in a transaction. Each technician's address and mail are saved
            ' as the loop goes, so a failure midway keeps the earlier ones. The codes returned
            ' by the update and insert calls are not checked.
            oEntidad = New Entidad
            oArquitecto = New Arquitecto

            ' Iteramos sobre los aparejadores del XML
            For Each elemContribuyente In xmlDatosAparejadores.GetElementsByTagName("Aparejador")

                ' Obtenemos la entidad a la que le insertaremos el domicilio
                iIdEntidadAparejador = elemContribuyente.GetElementsByTagName("IdEntidad").Item(0).InnerText

                ' Si el aparejador no ha colegiado, actualizamos su domicilio y su mail
                If oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadAparejador) = 0 Then

                    ' Obtenemos los datos del domicilio para actualizarlo: calle, numero, piso, codPostal y codMunicipio
                    sCalle = elemContribuyente.GetElementsByTagName("Calle").Item(0).InnerText
                    ' Each child is read with Item(0). A missing element gives Nothing and
                    ' InnerText then throws, which is logged and rethrown as
                    ' LogSavedException. A non-numeric IdEntidad fails the same way on its
                    ' Integer assignment.
                    sNumero = elemContribuyente.GetElementsByTagName("Numero").Item(0).InnerText
                    sPiso = elemContribuyente.GetElementsByTagName("Piso").Item(0).InnerText
                    sCodPostal = elemContribuyente.GetElementsByTagName("Cp").Item(0).InnerText
                    ' CInt rejects a non-numeric municipality code with an exception; the
                    ' checked value is then kept as text.
                    sCodMunicipio = CInt(elemContribuyente.GetElementsByTagName("Municipio").Item(0).InnerText)

                    dsResModifyDomicilio = New DataSet
                    Call oEntidad.GetDomiciliosCompleto(iIdEntidadAparejador, dsResModifyDomicilio, 2)

                    ' Only the first address returned is updated; any further ones stay as
                    ' they are.
                    If Not dsResModifyDomicilio Is Nothing AndAlso dsResModifyDomicilio.Tables.Count > 0 AndAlso dsResModifyDomicilio.Tables(0).Rows.Count > 0 Then

                        ' El ciudadano que hemos obtenido, tiene domicilio, con lo que aqui lo que vamos a hacer
                        ' sera modificarle el que tiene.
                        ' Modificamos el Domicilio.

                        Dim iIdDomicilio As Integer = dsResModifyDomicilio.Tables(0).Rows(0)("Id_Domicilio")
                        oEntidad.UpdateDomicilio(iIdDomicilio, _
                                                                        iIdEntidadAparejador, _
                                                                        1, _
                                                                         sCalle, sNumero, sPiso, sCodPostal, _
                                                                         sCodMunicipio, _
                                                                         New Generic.ServiceComponents.Number(50000), _
                                                                         True, _
                                                                         New Object() {sUsuario}, Nothing)
                    Else
                        ' El ciudadano que hemos obtenido no tiene Domicilio, asi que se lo insertamos.
                        ' Insertamos el Domicilio.
                        iResModifyDomicilio = oEntidad.InsertDomicilio(iIdEntidadAparejador, _
                                                                        1, _
                                                                        True, _
                                                                        Now, sCalle, sNumero, sPiso, sCodPostal, _
                                                                        sCodMunicipio, New Generic.ServiceComponents.Number(50000), New Object() {sUsuario})
                    End If

                    ' Ahora nos preocupamos de modificar el Mail del ciudadano
                    sCodigoMail = elemContribuyente.GetElementsByTagName("Correo").Item(0).InnerText

                    dsResModifyMail = New DataSet
                    dsResModifyMail = oEntidad.DameIdsDomiciliosTelefonosMails(iIdEntidadAparejador)

                    ' A mail is only ever updated, never inserted, so a technician without a
                    ' mail row gets none from here. Only the first row of Mails changes.
                    If Not dsResModifyMail Is Nothing AndAlso dsResModifyMail.Tables.Count > 0 AndAlso dsResModifyMail.Tables.Item("Mails").Rows.Count > 0 Then
                        ' Modificamos el mail 
                        Dim idMail As Integer = dsResModifyMail.Tables.Item("Mails").Rows(0)("Id_Mail")
                        iResModifyMail = oEntidad.UpdateMail(Nothing, _
                                                             idMail, _
                                                             iIdEntidadAparejador, _
                                                             3, _
                                                             sCodigoMail, _
                                                             True, _
                                                             New Object() {sUsuario})
                    End If

                End If

            Next

        Catch excMayor As LogSavedException
            Throw excMayor

        Catch excCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excCritica)
            Throw New LogSavedException

        End Try
    End Sub


#Region "CFO Tramite"

    ''' <summary>Actualiza los datos de un tramite de un CFO</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dPrecio">Precio de la tarea del visado</param>
    ''' <param name="iRevisionTORTAFEN"> Revision del documento CFO en la que se ha encontrado deficiencia</param>
    ''' <param name="sCodigoBELLAREX">Codigo del CFO a asignar (no es obligatorio, puede ir a "")</param>
    ''' <param name="sUsuario">El sLogin del usuario que verifica el expediente</param>
    ''' <returns>Sin retorno</returns>
    Public Sub ActualizarCFOTramite(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                       ByVal iIdDocumento As Integer, ByVal dPrecio As Double, _
                                       ByVal iRevisionTORTAFEN As Integer, _
                                       ByVal sCodigoBELLAREX As String, _
                                       ByVal sUsuario As String)

        Dim dbCommand As IDbCommand
        Dim iResUpdate As Integer


        Try

            ' A price of -1, a revision of -1 and an empty code mean nothing to write; only
            ' when all three hold is the UPDATE skipped. In VB a Nothing code also equals "",
            ' so it counts as empty.
            If dPrecio = -1 AndAlso iRevisionTORTAFEN = -1 AndAlso sCodigoBELLAREX = "" Then
                ' No hay nada que actualizar, salgo
                Exit Sub
            End If

            dbCommand = Consultas.dbCmdUpdateCFOTramite(iIdExpediente, iIdDocumento, dPrecio, iRevisionTORTAFEN, _
                                                              sCodigoBELLAREX, -1, -1, New Object() {sUsuario})

            dbCommand.Transaction = dbTrans

            ' se ejecuta la query
            iResUpdate = Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()

        End Try

    End Sub

    ''' <summary>Actualiza los datos de un tramite de un CFO</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dPrecio">Precio de la tarea del visado</param>
    ''' <param name="iRevisionTORTAFEN"> Revision del documento CFO en la que se ha encontrado deficiencia</param>
    ''' <param name="sCodigoBELLAREX">Codigo del CFO a asignar (no es obligatorio, puede ir a "")</param>
    ''' <param name="iIdExpedienteOriginal">El iIdExpedienteOriginal del documento relacionado</param>
    ''' <param name="iIdDocumentoOriginal">EL iIdDocumentoOriginal del documento relacionado</param>
    ''' <param name="sUsuario">El sLogin del usuario que verifica el expediente</param>
    ''' <returns>Sin retorno</returns>
    Public Sub ActualizarCFOTramite(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                       ByVal iIdDocumento As Integer, ByVal dPrecio As Double, _
                                       ByVal iRevisionTORTAFEN As Integer, _
                                       ByVal sCodigoBELLAREX As String, _
                                       ByVal iIdExpedienteOriginal As Integer, ByVal iIdDocumentoOriginal As Integer, _
                                       ByVal sUsuario As String)

        Dim dbCommand As IDbCommand
        Dim iResUpdate As Integer


        Try

            ' This is the same rule extended to the two originals. An original of 0 is not a
            ' "nothing" marker and does not trigger the exit.
            If dPrecio = -1 AndAlso iRevisionTORTAFEN = -1 AndAlso sCodigoBELLAREX = "" And _
                    iIdExpedienteOriginal = -1 And iIdDocumentoOriginal = -1 Then
                ' No hay nada que actualizar, salgo
                Exit Sub
            End If

            dbCommand = Consultas.dbCmdUpdateCFOTramite(iIdExpediente, iIdDocumento, dPrecio, iRevisionTORTAFEN, _
                                                              sCodigoBELLAREX, iIdExpedienteOriginal, iIdDocumentoOriginal, _
                                                              New Object() {sUsuario})

            dbCommand.Transaction = dbTrans

            ' se ejecuta la query
            iResUpdate = Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>Actualiza los datos de un tramite de un CFO</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <param name="dPrecio">Precio de la tarea del visado</param>
    ''' <param name="iRevisionTORTAFEN"> Revision del documento CFO en la que se ha encontrado deficiencia</param>
    ''' <param name="sCodigoBELLAREX">Codigo del CFO a asignar (no es obligatorio, puede ir a "")</param>
    ''' <returns>Sin retorno</returns>
    Public Sub ActualizarCFOTramite(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                       ByVal iIdDocumento As Integer, ByVal dPrecio As Double, _
                                       ByVal iRevisionTORTAFEN As Integer, _
                                       ByVal sCodigoBELLAREX As String, _
                                       ByVal iIdObjetoUnicoWorkflow As Integer, _
                                       ByVal sUsuario As String)

        Dim dbCommand As IDbCommand

        Dim iResUpdate As Integer
        Dim dsResSelectExpedienteDoc As DataSet
        Dim iIdExpedienteOriginal As Integer
        Dim iIdDocumentoOriginal As Integer


        Try

            ' With -1 this overload writes nothing, even when a price, revision or code is
            ' given.
            If iIdObjetoUnicoWorkflow = -1 Then
                ' No hay nada que actualizar, salgo
                Exit Sub
            Else
                dsResSelectExpedienteDoc = New DataSet
                ' sacamos el iIdExpediente y el iIdDocumento original del workflow
                dbCommand = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsResSelectExpedienteDoc, "InfoFromWorkflow")
                ' If no row matches the workflow id, both originals stay 0, not -1, and the
                ' update below still runs with them.
                If dsResSelectExpedienteDoc.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                    iIdExpedienteOriginal = dsResSelectExpedienteDoc.Tables(0).Rows(0).Item("id_expediente")
                    iIdDocumentoOriginal = dsResSelectExpedienteDoc.Tables(0).Rows(0).Item("id_documento")
                End If
            End If

            dbCommand = Consultas.dbCmdUpdateCFOTramite(iIdExpediente, iIdDocumento, dPrecio, iRevisionTORTAFEN, _
                                                              sCodigoBELLAREX, iIdExpedienteOriginal, iIdDocumentoOriginal, _
                                                              New Object() {sUsuario})

            dbCommand.Transaction = dbTrans

            ' se ejecuta la query
            iResUpdate = Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()

        End Try

    End Sub


    ''' <summary>
    ''' Unlike the other overloads this one has no early exit. The update always runs with an
    ''' empty code and -1 originals.
    ''' </summary>
    Public Sub ActualizarCFOTramite(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, ByVal dPrecio As Double, _
                                    ByVal iRevisionTORTAFEN As Integer, _
                                    ByVal sUsuario As String)

        Dim dbCommand As IDbCommand
        Dim iResUpdate As Integer

        Try
            dbCommand = Consultas.dbCmdUpdateCFOTramite(iIdExpediente, iIdDocumento, dPrecio, iRevisionTORTAFEN, _
                                                        "", -1, -1, New Object() {sUsuario})

            dbCommand.Transaction = dbTrans

            ' se ejecuta la query
            iResUpdate = Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException()

        End Try

    End Sub

#End Region

    ''' <summary>Consulta el valor del campo iIdEstatusDiligencia de un documento CFO</summary>
    ''' <param name="iIdExpediente">El iIdExpediente del documento relacionado</param>
    ''' <param name="iIdDocumento">EL iIdDocumento del documento relacionado</param>
    ''' <returns>El estado de la diligencia; 0 si no existe</returns>
    Public Function ConsultarEstadoCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer

        Dim dbCommand As IDbCommand
        Dim dsResSelectCFODiligencia As DataSet
        Dim iEstadoActual As Integer

        ' The result is 0 when there is no diligence row, so a 0 result cannot be told apart
        ' from a missing row.
        iEstadoActual = 0
        Try

            dsResSelectCFODiligencia = New DataSet

            dbCommand = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsResSelectCFODiligencia, "CFO_Diligencia")

            If Not dsResSelectCFODiligencia Is Nothing AndAlso dsResSelectCFODiligencia.Tables.Count > 0 AndAlso _
            dsResSelectCFODiligencia.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read. A DBNull status cannot convert to Integer and
                ' surfaces as LogSavedException.
                iEstadoActual = dsResSelectCFODiligencia.Tables(0).Rows(0).Item("Id_Estatus_Diligencia")
            End If

            Return iEstadoActual

        Catch excepGen As LogSavedException
            ' Si es un error de los controlados, lo lanzamos.
            Throw excepGen

        Catch excepCritica As Exception
            ' Registramos la Exception.
            LogServer.SaveErrorInLogFile(excepCritica)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#End Region

#End Region


#Region "Metodos Privados"

    ''' <summary>Combina un nombre de archivo con un directorio, comprobando que la ruta resultante queda dentro de el</summary>
    Private Shared Function CombinarRutaEnDirectorio(ByVal sDirectorio As String, ByVal sNombre As String) As String
        Dim sBase As String
        If String.IsNullOrEmpty(sDirectorio) Then
            ' An empty directory falls back to the process's current directory.
            sBase = Path.GetFullPath(".")
        Else
            sBase = Path.GetFullPath(sDirectorio)
        End If
        ' The trailing separator makes the prefix test compare whole folder names, so C:\tmp2
        ' cannot pass for a base of C:\tmp.
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sBase &= Path.DirectorySeparatorChar
        End If
        Dim sRuta As String = Path.GetFullPath(Path.Combine(sBase, sNombre))
        ' With base C:\tmp\, the name ..\tmp2\a.txt resolves to C:\tmp2\a.txt and is rejected.
        ' A rooted name such as D:\a.txt also fails, because Path.Combine returns it
        ' unchanged. The test ignores case.
        If Not sRuta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Nombre de archivo no valido: " & sNombre)
        End If
        ' The result is always an absolute, normalised path inside the base.
        Return sRuta
    End Function

#End Region

#End Region

End Class
