Imports System.Data
Imports Generic
Imports Generic.Log
Imports System.IO
Imports System.Web
Imports ZipForge
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Expedientes
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Data.SqlClient


Partial Friend Class EstructuraDocumentalBBDD

#Region "Métodos públicos"

    ''' <summary>
    ''' Deletes, in one transaction, the file-type structures found under the given folder of
    ''' the case file and job.
    ''' </summary>
    Public Sub WebCeBorrarEstructurasDeCarpeta(ByVal iIdExpediente As Integer, _
                                            ByVal iIdTrabajo As Integer, ByVal iIdEstructuraCarpeta As Integer, _
                                            ByVal oAuditValues As Object())

        Dim dbtrans As IDbTransaction = Nothing
        Dim dbconn As IDbConnection = Nothing
        Try
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            ' Keep the connection now. After Commit or Rollback an ADO.NET transaction no
            ' longer reports its connection, and the Finally block needs it to close the
            ' connection.
            dbconn = dbtrans.Connection

            Dim eachRow As DataRow
            ' The list is read without dbtrans. Only rows of type Fichero are deleted; the
            ' folder structure itself and any other types are left in place.
            For Each eachRow In WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraCarpeta, True, False, False, False, 2, True).Tables("EstructuraDocumental").Rows()
                If (eachRow("id_tipo_estructura") = TiposEstructuras.Fichero) Then
                    WebCeBorrarEstructura(dbtrans, eachRow("id_estructura"), oAuditValues)
                End If
            Next

            ' There is one commit for the whole loop. If any deletion fails, every deletion
            ' made for this folder is rolled back.
            dbtrans.Commit()
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged lower down, so it is only rolled
            ' back and rethrown. Any other exception is logged once and replaced by a
            ' LogSavedException, so callers do not log it a second time.
            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            Throw (ex)
        Catch ex As Exception
            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' This runs on success and on failure alike. Both dbtrans and dbconn are still
            ' Nothing if OpenTransaction itself failed.
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbconn)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes, in one transaction, every structure listed in the table.
    ''' </summary>
    Public Sub WebCeBorrarEstructuras(ByVal iIdExpediente As Integer, _
                                           ByVal iIdTrabajo As Integer, ByVal dTableEstructuras As DataTable, _
                                           ByVal oAuditValues As Object())
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbconn As IDbConnection = Nothing
        Try
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbconn = dbtrans.Connection

            Dim eachRow As DataRow
            ' Each row must carry an id_estructura column. The rows are not filtered by type,
            ' so every listed structure is passed on. An empty table commits without changing
            ' anything.
            For Each eachRow In dTableEstructuras.Rows()

                WebCeBorrarEstructura(dbtrans, eachRow("id_estructura"), oAuditValues)

            Next

            dbtrans.Commit()
        Catch ex As Generic.Log.LogSavedException
            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            Throw (ex)
        Catch ex As Exception
            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbconn)
        End Try
    End Sub

#End Region
#Region "Métodos privados"
    ''' <summary>
    ''' Removes the stored file of the structure from disk and returns its file id, or 0 when
    ''' there is none. No database row is deleted here.
    ''' </summary>
    Private Function BorrarArchivoFisicoDeEstructura(ByVal dbtrans As IDbTransaction, _
       ByVal iIdEstructura As Integer, Optional ByVal bDirectorioTemporal As Boolean = False) As Integer
        Dim iIdArchivo As Integer
        Dim eEstruct As New EstructuraDocumental
        Try
            'Obtenemos el identificador del archivo físico de la estructura.
            Dim dbCom As IDbCommand
            dbCom = ConsultasEstructuras.dbCmdSelectIdArchivo(iIdEstructura)
            dbCom.Transaction = dbtrans
            iIdArchivo = Database.Item("DBCentral").GetScalarFromQuery(dbCom)
            ' Zero or a negative result means the structure has no file. Both cases are
            ' returned as 0, so callers only need to test for 0.
            If iIdArchivo > 0 Then
                'Existe un archivo.
                'Borramos el archivo físico del disco
                Dim sRutaArchivoFisico As String

                ' When the file is missing or has no stored path, DameRutaArchivo returns an
                ' empty string. File.Exists then returns False, so nothing is deleted and no
                ' error is raised.
                sRutaArchivoFisico = Me.DameRutaArchivo(dbtrans, iIdEstructura, bDirectorioTemporal)
                If IO.File.Exists(sRutaArchivoFisico) Then
                    ' Deleting the disk file is not part of the database transaction. If the
                    ' caller later rolls back, the database rows come back but this file stays
                    ' deleted.
                    IO.File.Delete(sRutaArchivoFisico)
                End If
            Else
                'No hay archivo físico asociado a la estructura pasada como parámetro.
                iIdArchivo = 0
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            eEstruct = Nothing
        End Try
        Return iIdArchivo
    End Function

    ''' <summary>
    ''' Returns the absolute path only when the file actually exists on disk; otherwise it
    ''' returns an empty string. Only the first row of the query is used.
    ''' </summary>
    Friend Function DameRutaArchivo(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal bDirectorioTemporal As Boolean) As String

        Dim eEstruct As New EstructuraDocumental
        Dim sRutaBaseWebCe As String
        Dim sRutaRelArchivoWebCe As String
        Dim dsArchivos As DataSet
        Dim iIdArchivo As Integer
        Dim sRuta As String = ""

        Try
            'Hay que ir a la BBDD a coger la ruta del archivo.
            Dim dbCom As IDbCommand
            dbCom = ConsultasEstructuras.dbCmdSelectArchivoDeEstructura(iIdEstructura)
            dsArchivos = New DataSet
            dbCom.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCom, dsArchivos, "Archivos")

            If dsArchivos.Tables("Archivos").Rows.Count > 0 Then
                iIdArchivo = dsArchivos.Tables("Archivos").Rows(0)("id_archivo")
                If dsArchivos.Tables("Archivos").Rows(0)("ruta") IsNot DBNull.Value AndAlso dsArchivos.Tables("Archivos").Rows(0)("ruta").ToString.Trim <> "" Then
                    sRutaRelArchivoWebCe = dsArchivos.Tables("Archivos").Rows(0)("ruta")
                    If Not bDirectorioTemporal Then
                        ' The base folder is looked up per file id, so files of the same case
                        ' file may sit under different stores. With bDirectorioTemporal the
                        ' temporary directory is used instead.
                        sRutaBaseWebCe = eEstruct.DamerutaAbsolutaAlmacenArchivo(iIdArchivo)
                    Else
                        sRutaBaseWebCe = eEstruct.DameRutaBaseWebCeDirectorioArchivosTemporal
                    End If

                    ' The parts are joined with a backslash: base "X" and stored path
                    ' "a\b.pdf" give "X\a\b.pdf".
                    If System.IO.File.Exists(sRutaBaseWebCe & "\" & sRutaRelArchivoWebCe) Then
                        sRuta = sRutaBaseWebCe & "\" & sRutaRelArchivoWebCe
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            eEstruct = Nothing
        End Try
        Return sRuta
    End Function

    ''' <summary>
    ''' Returns the stored relative path as it is, without checking the disk. When there is no
    ''' row or the path is blank, the result is Nothing rather than an empty string, so test it
    ''' with String.IsNullOrEmpty.
    ''' </summary>
    Friend Function DameRutaRelativaArchivo(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer) As String
        Dim eEstruct As New EstructuraDocumental
        Dim sRutaRelArchivoWebCe As String
        Dim dsArchivos As DataSet
        Dim iIdArchivo As Integer
        Dim sRuta As String = ""
        Try
            'Hay que ir a la BBDD a coger la ruta del archivo.
            Dim dbCom As IDbCommand
            dbCom = ConsultasEstructuras.dbCmdSelectArchivoDeEstructura(iIdEstructura)
            dsArchivos = New DataSet
            dbCom.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCom, dsArchivos, "Archivos")

            If dsArchivos.Tables("Archivos").Rows.Count > 0 Then
                iIdArchivo = dsArchivos.Tables("Archivos").Rows(0)("id_archivo")
                If dsArchivos.Tables("Archivos").Rows(0)("ruta") IsNot DBNull.Value AndAlso dsArchivos.Tables("Archivos").Rows(0)("ruta").ToString.Trim <> "" Then
                    sRutaRelArchivoWebCe = dsArchivos.Tables("Archivos").Rows(0)("ruta")
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            eEstruct = Nothing
        End Try
        Return sRutaRelArchivoWebCe
    End Function

#End Region

    ''' <summary>
    ''' Updates only the verification state of one file row, inside the caller's transaction.
    ''' Commit and rollback are left to the caller.
    ''' </summary>
    Public Sub ActualizarEstadoVerificadoArchivo(ByVal dbTrans As IDbTransaction, _
            ByVal iIdArchivo As Integer, ByVal iEstadoVerificado As TiposEstadoVerificado, ByVal oAuditValues As Object())
        Try
            Dim dbComm As IDbCommand
            Dim sAuditColumnValues As String = ""
            ' Preparamos los valores de inserción de la auditoría
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sAuditColumnValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            dbComm = ConsultasEstructuras.dbCmdUpdateEstadoVerificadoArchivo(iIdArchivo, iEstadoVerificado, sAuditColumnValues)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Public Function BuscarArchivoPorEstructura(ByVal dbTrans As IDbTransaction, _
            ByVal iEstructura As Integer) As Integer
        Dim dbComm As IDbCommand
        Dim iId As Integer = 0
        Try
            dbComm = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iEstructura)
            dbComm.Transaction = dbTrans
            ' Obtenemos el Id
            iId = Database.Item("DBCentral").GetScalarFromQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iId
    End Function

    ''' <summary>
    ''' Cierra la entrega del usuario.
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructuraEntrega"></param>
    ''' <param name="oAuditValues"></param>
    ''' <returns>Fecha de cierre de la entrega.</returns>
    ''' <remarks></remarks>
    Public Function CerrarEntrega(ByVal dbTrans As IDbTransaction, _
            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraEntrega As Integer, _
            ByVal oAuditValues() As Object) As String

        ' Runs inside the caller's transaction. The returned closing stamp is the same string
        ' written to the structure and passed to the updates below.
        Dim dbComm As IDbCommand
        Dim dbCommUpdateDoc As IDbCommand
        Dim dbCommIdWF As IDbCommand
        Dim dtFechaCierreEntrega As DateTime
        Dim sFechaCierreEntrega As String
        Try

            Dim iIdWorkFlowDocumento As Integer

            ' Construimos la parte de la consulta update de la auditoría.
            Dim sAuditColumnValues As String = ""

            ' Si hay columnas de auditoría las comprobamos
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sAuditColumnValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Hay que poner esto en la tabla de estructuras.
            dtFechaCierreEntrega = Now
            ' The closing stamp is local time written as a four-digit year, then two-digit
            ' month, day, hour, minute and second, then three-digit milliseconds. That makes
            ' 17 digits with no separators, so stamps compare in time order as plain strings.
            ' Build it once, because the later steps all write this same string.
            sFechaCierreEntrega = dtFechaCierreEntrega.Year.ToString("D4") + dtFechaCierreEntrega.Month.ToString("D2") _
                                    + dtFechaCierreEntrega.Day.ToString("D2") + dtFechaCierreEntrega.Hour.ToString("D2") + dtFechaCierreEntrega.Minute.ToString("D2") _
                                    + dtFechaCierreEntrega.Second.ToString("D2") + dtFechaCierreEntrega.Millisecond.ToString("D3")
            dbComm = ConsultasEstructuras.dbCmdUpdateEntregaCerrada(iIdEstructuraEntrega, sFechaCierreEntrega, sAuditColumnValues)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)

            ' Hay que poner esto en la tabla de estructuras.
            Me.ActualizarEnvioCompletoEstructura(dbTrans, iIdEstructuraEntrega, 1, sFechaCierreEntrega, sAuditColumnValues)

            ' Only one of the two TORNERA paths runs per call. When the flag is set,
            ' the background seal is updated here and update records are inserted at the end.
            ' When it is not set, the document is queued for the workflow server instead.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ActualizarSelloBackGroundEstructura(dbTrans, iIdEstructuraEntrega, sAuditColumnValues)
            End If

            'Hay que poner Envio Completo en la entrega a True
            dbCommUpdateDoc = ConsultasEstructuras.dbCmdUpdateDocumentoEnvioCompleto(iIdExpediente, iIdDocumento, sAuditColumnValues)
            dbCommUpdateDoc.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCommUpdateDoc)

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Obtenemos el identificador del workflow. Para construir la consulta usamos
                ' un método de la clase Consultas.
                dbCommIdWF = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
                dbCommIdWF.Transaction = dbTrans
                ' Obtenemos el Id
                iIdWorkFlowDocumento = Database.Item("DBCentral").GetScalarFromQuery(dbCommIdWF)

                ' Si no es el TORTAFEN, encolamos las peticiones de actualizar al Workflow Server
                Dim workFlowMotor As New WorkFlowEngine
                ' The queue entry is written with dbTrans, so it is committed or rolled back
                ' together with the closing updates above.
                workFlowMotor.InsertObjectInTestedQueue(iIdWorkFlowDocumento, GRAFO_DOCUMENTO, dbTrans)
            End If

            'Si es TORTAFEN creamos registro en ActualizarExpediente y ActualizarDocumento
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Para que el servicio de estudios estadísticos detecte que se ha enviado
                ' Un documento nuevo en una tramitación antigua
                Dim eExp As New Expediente
                ' Both inserts pass DateTime.MinValue and False as given. The statistics
                ' service uses these rows to detect a new document sent in an older case file.
                eExp.InsertarActualizacionExpediente(dbTrans, iIdExpediente, DateTime.MinValue, False)

                Dim eDoc As New Documento
                eDoc.InsertarActualizacionDocumento(dbTrans, iIdExpediente, iIdDocumento, DateTime.MinValue, False)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sFechaCierreEntrega
    End Function


    ''' <summary>
    ''' Asocia al archivo el elemento firmado.
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdArchivo"></param>
    ''' <param name="iIdElementoFirmado"></param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks></remarks>
    Public Sub FirmarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdElementoFirmado As Integer, ByVal oAuditValues() As Object)
        Try
            Dim dbComm As IDbCommand
            Dim sAuditColumnNames As String = ""
            Dim sAuditColumnValues As String = ""
            ' Preparamos los valores de inserción de la auditoría
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sAuditColumnNames = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            dbComm = Consultas.dbCmdUpdateIdElementoFirmadoArchivo(iIdArchivo, iIdElementoFirmado, sAuditColumnNames, sAuditColumnValues)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Guarda la firma de un elemento aún no firmado y devuelve el identificador del elemento firmado
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="sFirma">Datos de la firma</param>
    ''' <param name="iIdCertificado">Identificador del certificado</param>
    ''' <param name="oAuditValues">Datos de la auditoria</param>
    ''' <remarks></remarks>
    Public Function GuardarFirmaArchivo(ByVal dbTrans As IDbTransaction, ByVal sFirma As String, _
                                 ByVal iIdCertificado As Integer, ByVal oAuditValues() As Object) As Integer
        Dim iIdElementoFirmado As Integer

        Try

            Dim eFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            'Guardamos la firma pasada como parámetro
            iIdElementoFirmado = eFirma.GuardaFirmaDeElementoAunNoFirmado(iIdCertificado, sFirma, oAuditValues, dbTrans)

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function


    Public Function GuardarFirmaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdElementoFirmado As Integer, _
                                        ByVal sFirma As String, ByVal iIdCertificado As Integer, ByVal oAuditValues() As Object) As Integer
        Try
            Dim eFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            ' The check reads in the same transaction as the two writes below it.
            If eFirma.ElementoYaFirmadoPorCertificado(iIdElementoFirmado, iIdCertificado, dbTrans) Then
                ' Each certificate keeps one signature per element. An existing one is
                ' replaced; otherwise a new one is added.
                eFirma.ReemplazaFirmaDeElementoFirmado(iIdElementoFirmado, iIdCertificado, sFirma, oAuditValues, dbTrans)
            Else
                'Guardamos la firma pasada como parámetro
                eFirma.GuardaFirmaDigital(iIdElementoFirmado, iIdCertificado, 1, sFirma, _
                                           oAuditValues, dbTrans)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        ' The element id passed in is returned unchanged, so this overload returns the same
        ' kind of value as the one that creates a new element.
        Return iIdElementoFirmado
    End Function

    ''' <summary>
    ''' Guarda los datos de una firma nueva de un elemento aún no firmado
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdEntidad">Id de la entidad usuaria o aplicación que ha firmado</param>
    ''' <param name="sNumeroSerie">Número de serie del certificado aunque no existiera</param>
    ''' <param name="dFechaFirma">Fecha de firma del elemento</param>
    ''' <param name="sNombreEnArchivo">Nombre almacenado en el archivo</param>
    ''' <param name="sNifEnArchivo">NIF almacenado en el archivo</param>
    ''' <param name="oAuditValues">Datos de la auditoria</param>
    ''' <remarks></remarks>
    Public Function GuardarFirmaNuevaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, _
                ByVal iIdEntidadCertificadora As Integer, _
                ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                ByVal sNifEnArchivo As String, _
                ByVal sNombreEnArchivo As String, _
                ByVal sAutoridadCertificadoraEnArchivo As String, _
                ByVal dtFechaInicioValidezCertificado As DateTime, _
                ByVal dtFechaFinValidezCertificado As DateTime, _
                ByVal iFirmaCertificacion As Integer, _
                ByVal oAuditValues As Object _
                ) As Integer
        Dim iIdElementoFirmado As Integer

        Try
            Dim eFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital

            'Guardamos la firma cuyos datos nos han pasado como parámetro que aún no se han firmado
            iIdElementoFirmado = eFirma.GuardaNuevaFirmaDeElementoAunNoFirmado(iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, _
                                            sNifEnArchivo, sNombreEnArchivo, _
                                            sAutoridadCertificadoraEnArchivo, dtFechaInicioValidezCertificado, _
                                            dtFechaFinValidezCertificado, _
                                            iFirmaCertificacion, oAuditValues, dbTrans)

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    Public Function GuardarFirmaNuevaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdElementoFirmado As Integer, _
                                            ByVal iIdEntidad As Integer, _
                                            ByVal iIdEntidadCertificadora As Integer, _
                                            ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                                            ByVal sNifEnArchivo As String, _
                                            ByVal sNombreEnArchivo As String, _
                                            ByVal sAutoridadCertificadoraEnArchivo As String, _
                                            ByVal dtFechaInicioValidezCertificado As DateTime, _
                                            ByVal dtFechaFinValidezCertificado As DateTime, _
                                            ByVal iFirmaCertificacion As Integer, _
                                            ByVal oAuditValues As Object()) As Integer
        Try

            Dim eFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital

            eFirma.GuardaNuevaFirmaDigital(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, _
                                            sNifEnArchivo, sNombreEnArchivo, _
                                            sAutoridadCertificadoraEnArchivo, dtFechaInicioValidezCertificado, _
                                            dtFechaFinValidezCertificado, _
                                            iFirmaCertificacion, oAuditValues, dbTrans)

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    Public Sub MoverArchivo(ByVal iIdArchivo As Integer, ByVal sRutaNueva As String)
        Try
            Dim dbComm As IDbCommand
            dbComm = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)
            ' No transaction is attached, so this path update is not part of any caller's
            ' transaction.
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Public Function DameRutaSello(ByVal iIdSello As Integer) As String
        Dim sRuta As String
        Try

            Dim dbComm As IDbCommand
            dbComm = ConsultasEstructuras.dbCmdSelectRutaSello(iIdSello)
            sRuta = Database.Item("DBCentral").GetScalarFromQuery(dbComm)

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sRuta
    End Function

    Public Function DameArchivosExpediente(ByVal dbtrans As IDbTransaction, _
            ByVal iIdExpediente As Integer) As DataSet
        Dim dbComm As IDbCommand
        Dim dsArchivos As DataSet
        Try

            dbComm = ConsultasEstructuras.dbCmdSelectArchivosDeExpediente(iIdExpediente)
            dsArchivos = New DataSet
            dbComm.Transaction = dbtrans
            ' The result table is named "Archivos", and callers read it by that name.
            Database.Item("DBCentral").GetDataSetFromQuery(dbComm, dsArchivos, "Archivos")
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return dsArchivos
    End Function

    Public Function DameArchivosDocumento(ByVal dbtrans As IDbTransaction, _
            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbComm As IDbCommand
        Dim dsArchivos As DataSet
        Try

            dbComm = ConsultasEstructuras.dbCmdSelectArchivosDeDocumento(iIdExpediente, iIdDocumento)
            dsArchivos = New DataSet
            dbComm.Transaction = dbtrans
            ' The result table is named "Archivos", the same name used for the case-file
            ' query.
            Database.Item("DBCentral").GetDataSetFromQuery(dbComm, dsArchivos, "Archivos")
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return dsArchivos
    End Function

    ''' <summary>
    ''' Método que actualiza el campo of_envio_completo de la tabla of_estructuras a true indicando que se ha 
    ''' dado por terminado el envio del documento
    ''' </summary>
    ''' <param name="iIdEstructura">identificador de la estructura de laa tabla of_estructuras</param>
    ''' <param name="sTitulo">Nuevo valor del titulo de a estructura</param>
    ''' <remarks></remarks>
    Public Sub ActualizarEnvioCompletoEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, _
                 ByVal iEnvioCompleto As Integer, ByVal sTitulo As String, ByVal sAuditUpdate As String)
        Try
            Dim dbComm As IDbCommand
            dbComm = ConsultasEstructuras.dbCmdUpdateEnvioCompletoEstructura(iIdEstructura, iEnvioCompleto, sTitulo, sAuditUpdate)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Método que actualiza el campo of_id_sello_background de la tabla of_estructuras, sello por defecto
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="sAuditUpdate"></param>
    ''' <remarks></remarks>
    Public Sub ActualizarSelloBackGroundEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sAuditUpdate As String)
        Try
            Dim dbComm As IDbCommand
            ' When the SelloBackground attribute is empty, "1" is used as the default seal id.
            Dim sDefecto As String = Utilidades.DameValorDeAtributo("SelloBackground")
            If sDefecto = "" Then
                sDefecto = "1"
            End If
            dbComm = ConsultasEstructuras.dbCmdUpdateSelloBackgroundEstructura(iIdEstructura, sDefecto)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Hace un update de la información de la traza de la estructura, que es orden, id de la
    ''' estructura original y el id de la fase de la estructura
    ''' </summary>
    ''' <param name="iIdEstructura">Identificador de la estructura a modificar</param>
    ''' <param name="iOrden">Nuevo orden de la estructura</param>
    ''' <param name="iIdEstructuraOriginal">Identificador de la estructura original</param>
    ''' <param name="iIdEstructuraOriginalEnNuevaEntrega">Identificador de la estructura original en una nueva entrega</param>
    ''' <param name="iIdFase">Identificador de la fase de la estructura</param>
    ''' <remarks></remarks>
    Public Sub ActualizarInformacionTrazaEstructura(ByVal dbTrans As IDbTransaction, _
                    ByVal iIdEstructura As Integer, ByVal iOrden As Integer, ByVal iIdEstructuraOriginal As Integer, _
                    ByVal iIdEstructuraOriginalEnNuevaEntrega As Integer, ByVal iIdFase As Generic.ServiceComponents.Number, _
                    ByVal sAuditUpdate As String)
        Try
            Dim dbComm As IDbCommand
            ' The same command builder serves ActualizarOrdenEstructura, which passes -1, an
            ' empty Number and DateTime.MinValue for every field except the order. Keep the
            ' argument positions of both calls aligned.
            dbComm = ConsultasEstructuras.dbCmdUpdateInformacionTrazaEstructura(iIdEstructura, iOrden, iIdEstructuraOriginal, _
                                                                               iIdEstructuraOriginalEnNuevaEntrega, _
                                                                               -1, iIdFase, DateTime.MinValue, _
                                                                               sAuditUpdate)
            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)
        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Método que actualiza el orden de una estructura
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="iOrden"></param>
    ''' <param name="oAuditvalues"></param>
    ''' <remarks></remarks>
    Public Sub ActualizarOrdenEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iOrden As Integer, ByVal oAuditvalues() As Object)
        Dim dbComm As IDbCommand
        Dim sAuditUpdate As String

        Try
            ' Preparamos la parte de consulta para el update de auditoría.
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sAuditUpdate = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditvalues)
            End If

            dbComm = ConsultasEstructuras.dbCmdUpdateInformacionTrazaEstructura(iIdEstructura, iOrden, _
                                                                                -1, -1, -1, New Generic.ServiceComponents.Number(Nothing), DateTime.MinValue, _
                                                                                sAuditUpdate)

            dbComm.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbComm)

        Catch ex As Generic.Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


End Class
