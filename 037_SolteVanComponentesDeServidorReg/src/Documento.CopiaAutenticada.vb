' Keeps records of authenticated copies of documents in the DBCentral database in step with their
' PDF files, which sit under the folder set by CopiaAutenticadaPdfsLeidosPath. A copy is inserted
' once per hash and then validated against its expediente, colegiado and encomenda. Validation
' stores either a verified state with a processing date or a list of errors. Verified copies of
' one expediente are then processed together into a new document: each copy's file is registered
' under that document, the copies are marked processed, and their PDFs are moved to a subfolder. A
' separate path moves everything tied to an existing document onto a new document id in one
' transaction of its own, including its folder on disk. The methods share one error pattern: a
' LogSavedException passes through untouched, and any other exception is logged once and replaced
' by a LogSavedException.
Imports System.IO
Imports System.Web
Imports System.Configuration
Imports System.Runtime.Serialization.Formatters.Binary
Imports Generic
Imports Generic.Reports
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.WorkFlow
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Documentación Copia Autenticada."
    ''' <summary>
    ''' Returns the identity of the new row. If a copy with the same hash already exists, nothing is
    ''' inserted and the function ends without a Return, so the caller gets the Integer default 0.
    ''' </summary>
    Private Function InsertarDocumentacionCopiaAutenticada(ByVal dbTrans As IDbTransaction, ByVal iIdTipoRegistrado As Byte, ByVal iIdTipoTramitacionRegistrado As Byte, ByVal sExpedienteCodigoRegistrado As String, ByVal sCodColRegistrado As String, ByVal sNombre As String, ByVal sUsuarioCentro As String, ByVal sHash As String, ByVal bVerificado As Boolean, ByVal dtFechaRegistro As Date, ByVal dtFechaProcesado As Date, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Number, ByVal sNumeroSerieMaquina As String, ByVal iIdEstatus As Byte, ByVal oAuditValues() As Object) As Integer
        Try

            Dim cmd As IDbCommand
            ' The duplicate check filters on the hash only. A scalar of 0 from this query is taken
            ' to mean that no copy with that hash exists yet.
            cmd = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(-1, 0, sHash, "", "", Nothing, Nothing, -1, "")
            If Database.Item("DBCentral").GetScalarFromQuery(cmd) = 0 Then
                cmd = Consultas.dbCmdInsertDocumentacionCopiaAutenticada(iIdTipoRegistrado, iIdTipoTramitacionRegistrado, sExpedienteCodigoRegistrado, sCodColRegistrado, sNombre, sUsuarioCentro, sHash, bVerificado, dtFechaRegistro, dtFechaProcesado, iIdExpediente, iIdDocumento, sNumeroSerieMaquina, iIdEstatus, oAuditValues)
                ' Only the insert is bound to the caller's transaction, so the caller decides
                ' whether the new row is committed.
                cmd.Transaction = dbTrans
                Return Database.Item("DBCentral").ExecuteQueryReturnIdentity(cmd)
            End If

        Catch oEx As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged to avoid
            ' logging it twice.
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            ' Callers only ever see a LogSavedException; the original exception survives only in
            ' the log file.
            Throw New LogSavedException

        End Try
    End Function
    ''' <summary>
    ''' Updates the copy's document id, text and state, and returns the number of rows affected. The
    ''' PDF is moved only when the new state is Procesada. The error path in
    ''' ProcesarDocumentoCopiaAutenticada calls this with AProcesar, so in that case the file stays
    ''' where it is and can be picked up again.
    ''' </summary>
    Public Function MarcarComoProcesada(ByVal dbtrans As IDbTransaction, ByVal iIdCopia As Integer, ByVal iIdDocumento As Number, ByVal sTexto As String, ByVal iEstado As CopiaAutenticadaEstatus, ByVal oAuditValues() As Object) As Integer

        Dim cmd As IDbCommand
        Dim sNombreRegistrado As String
        Dim sNombreProcesado As String = ConfigurationSettings.AppSettings.Item("CopiaAutenticadaPdfsLeidosPath")
        Try
            ' The registered file name is read before the update, inside the same transaction, so
            ' that the file can still be found after the row changes.
            cmd = Consultas.dbCmdSelectDocumentacionCopiaAutenticadaNombreRegistrado(iIdCopia)
            cmd.Transaction = dbtrans
            sNombreRegistrado = Database.Item("DBCentral").GetScalarFromQuery(cmd)
            cmd = Consultas.dbCmdUdpateDocumentacionCopiaAutenticadaProcesada(iIdCopia, iIdDocumento, sTexto, iEstado, oAuditValues)
            cmd.Transaction = dbtrans
            MarcarComoProcesada = Database.Item("DBCentral").ExecuteQuery(cmd)
            If iEstado = CopiaAutenticadaEstatus.Procesada Then
                ' A failure while moving the file is ignored, so a missing subfolder or an
                ' existing target file never undoes the database update above.
                Try
                    If File.Exists(Path.Combine(sNombreProcesado, sNombreRegistrado)) Then
                        ' The target is the fuentes_pdf_tramitados subfolder of the configured
                        ' folder, and the file keeps its registered name.
                        File.Move(Path.Combine(sNombreProcesado, sNombreRegistrado), Path.Combine(sNombreProcesado & "\fuentes_pdf_tramitados", sNombreRegistrado))
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Sets the copy's end date first and returns the number of rows that update affected. It then
    ''' reads the registered name and moves the PDF into the eliminados subfolder of the configured
    ''' folder.
    ''' </summary>
    Public Function MarcarComoEliminada(ByVal dbtrans As IDbTransaction, ByVal iIdCopia As Integer, ByVal dtFechaFin As DateTime, ByVal oAuditValues() As Object) As Integer

        Dim cmd As IDbCommand
        Dim sNombreRegistrado As String
        Dim sNombreEliminado As String
        Try
            cmd = Consultas.dbCmdUdpateDocumentacionFechaFin(iIdCopia, dtFechaFin, oAuditValues)
            cmd.Transaction = dbtrans
            MarcarComoEliminada = Database.Item("DBCentral").ExecuteQuery(cmd)
            cmd = Consultas.dbCmdSelectDocumentacionCopiaAutenticadaNombreRegistrado(iIdCopia)
            cmd.Transaction = dbtrans
            sNombreRegistrado = Database.Item("DBCentral").GetScalarFromQuery(cmd)
            sNombreEliminado = ConfigurationSettings.AppSettings.Item("CopiaAutenticadaPdfsLeidosPath")
            ' As in MarcarComoProcesada, errors from the file move are ignored, so the database
            ' change stands even if the file cannot be moved.
            Try
                If File.Exists(Path.Combine(sNombreEliminado, sNombreRegistrado)) Then
                    File.Move(Path.Combine(sNombreEliminado, sNombreRegistrado), Path.Combine(sNombreEliminado & "\eliminados", sNombreRegistrado))
                End If
            Catch ex As Exception
            End Try

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Shorthand overload: empty text and state Procesada, which means the PDF is moved as well.
    ''' </summary>
    Public Function MarcarComoProcesada(ByVal dbtrans As IDbTransaction, ByVal iIdCopia As Integer, ByVal iIdDocumento As Number, ByVal oAuditValues() As Object) As Integer
        Try
            Return MarcarComoProcesada(dbtrans, iIdCopia, iIdDocumento, "", CopiaAutenticadaEstatus.Procesada, oAuditValues)
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException

        End Try

    End Function
    ''' <summary>
    ''' Copies the file rather than moving it, so the file under the original name stays on disk. It
    ''' then stores the new name on the copy's row and returns the number of rows affected.
    ''' </summary>
    Public Function CambiarNombreArchivoEnPreProcesamiento(ByVal dbtrans As IDbTransaction, ByVal iIdCopia As Integer, ByVal sNombreOriginal As String, ByVal sNombreFinal As String, ByVal oAuditValues() As Object) As Integer
        Dim cmd As IDbCommand
        Dim sRuta As String
        Dim sArchivoOriginal As String
        Dim sArchivoFinal As String
        Try
            sRuta = ConfigurationSettings.AppSettings.Item("CopiaAutenticadaPdfsLeidosPath")
            sArchivoOriginal = Path.Combine(sRuta, sNombreOriginal)
            sArchivoFinal = Path.Combine(sRuta, sNombreFinal)
            ' The copy is skipped when the source is missing or the target already exists. The
            ' name update below still runs in both cases, so the row can point at a name whose
            ' file was not produced here.
            If File.Exists(sArchivoOriginal) And Not File.Exists(sArchivoFinal) Then
                File.Copy(sArchivoOriginal, sArchivoFinal)
            End If
            cmd = Consultas.dbCmdUdpateDocumentacionCopiaNombreArchivoPreProcesado(iIdCopia, sNombreFinal, oAuditValues)
            cmd.Transaction = dbtrans
            CambiarNombreArchivoEnPreProcesamiento = Database.Item("DBCentral").ExecuteQuery(cmd)

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException

        End Try
    End Function
    ''' <summary>
    ''' Comprueba si el expdiente, encomena, tipo de tramitación y colegiado de la copia están bien informados y que no hay impedimento para crear el documento
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdCopia"></param>
    ''' <param name="sIdTipo"></param>
    ''' <param name="sIdTipoTramitacion"></param>
    ''' <param name="sExpedienteCodigo"></param>
    ''' <param name="sCodCol"></param>
    Public Function ValidarDocumentacionCopiaAutenticada(ByVal dbTrans As IDbTransaction, ByVal iIdCopia As Integer, ByVal sIdTipo As String, ByVal sIdTipoTramitacion As String, ByVal sExpedienteCodigo As String, ByVal sCodCol As String, ByVal dtFechaRegistro As Date, ByVal oAuditValues() As Object) As String
        ' Collects every problem it finds into one message, each part starting with a space,
        ' rather than stopping at the first. On success it returns the processing date converted
        ' to a String. On failure it returns the error text. Either way the copy row is updated.
        ' Example: type PP, unknown expediente "X1", colegiado not found gives " Expediente
        ' inexistente X1. Col. inexistente en X1." plus any further parts.
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim oExpediente As New Expediente
        Dim oArquitectos As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim dtDocumento As DataTable
        Dim bDocAInsertar As Boolean = True
        Dim sError As String = ""
        Dim dtFechaProcesado As Date
        Dim oDocumento As Documento
        Try
            'Tipo de tramitación
            If sIdTipoTramitacion = 0 Then
                ' Checking goes on after this error so the stored message lists all problems at
                ' once.
                sError = " Tipo tramitación indefinido."
                bDocAInsertar = False
            End If
            'Buscamos el expediente
            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sExpedienteCodigo)
            ' An id of 0 is treated as "no such expediente". The later checks still run with that
            ' 0, which is why they test iIdExpediente > 0.
            If iIdExpediente = 0 Then
                bDocAInsertar = False
                sError = sError & " Expediente inexistente " & sExpedienteCodigo & "."
            End If
            'Buscamos si el colegiado existe
            If (sCodCol <> "") Then
                ' The colegiado is looked up only when a code was supplied.
                If Not oArquitectos.ExisteColegiado(sCodCol) Then
                    bDocAInsertar = False
                    sError = sError & " Col. inexistente " & sCodCol & "."
                End If
            End If
            'Buscamos si existe un colegiado con el código dado en el expediente
            'Es RT ,Es PP,  en Es DO y    'Es actuación puntual, es OCT, es OCA,  de 1 o 2 colegiados
            If sIdTipo = CopiaAutenticadaTipos.PP Or sIdTipo = CopiaAutenticadaTipos.RT Then
                'en DO
                oDocumento = New Documento
                ' PP and RT copies need the colegiado to be present in the expediente. The
                ' document id is passed as -1.
                If Not oDocumento.ExisteColegiadoEnDocumento(iIdExpediente, -1, sCodCol) Then
                    bDocAInsertar = False
                    sError = sError & " Col. inexistente en " & sExpedienteCodigo & "."
                End If
            End If

            If sIdTipo = CopiaAutenticadaTipos.PC Or sIdTipo = CopiaAutenticadaTipos.CN Then
                'en encomenda
                dtDocumento = oExpediente.GetTablaComprobacionEncomendaEdificacion(iIdExpediente, True).Copy
                ' Only the first row of the check table is read. An empty table raises an error
                ' here, which is logged and surfaces as a LogSavedException.
                iIdDocumento = dtDocumento.Rows(0).Item("id_documento_encomenda")
                If iIdExpediente > 0 AndAlso iIdDocumento = 0 Then
                    bDocAInsertar = False
                    sError = sError & " Encomenda visada inexistente en " & sExpedienteCodigo & "."
                End If
                If iIdExpediente > 0 AndAlso iIdDocumento > 0 Then
                    If Not ExisteColegiadoEnDocumento(iIdExpediente, iIdDocumento, sCodCol) Then
                        bDocAInsertar = False
                        sError = sError & " Col. inexistente " & sCodCol & " en Encomenda de Expediente " & sExpedienteCodigo & "."
                    End If
                End If
                ' A PC copy also needs the encomenda to be registered and to carry DO. This runs
                ' only if no earlier check has failed, so at most one of these role messages is
                ' added.
                If bDocAInsertar AndAlso sIdTipo = CopiaAutenticadaTipos.PC AndAlso (iIdExpediente > 0 And iIdDocumento > 0 AndAlso Not (dtDocumento.Rows(0).Item("EsEncomendaEdificacionRegistrada") And dtDocumento.Rows(0).Item("EsEncomendaconDO"))) Then
                    bDocAInsertar = False
                    sError = sError & " Col. " & sCodCol & " sen funcion DO en Encomenda de " & sExpedienteCodigo & "."
                End If
                ' A CN copy needs the encomenda to be registered and to carry DO or SS. Example:
                ' registered with SS only passes; not registered fails whatever the roles are.
                If bDocAInsertar AndAlso sIdTipo = CopiaAutenticadaTipos.CN AndAlso ((iIdExpediente > 0 And iIdDocumento > 0) AndAlso Not (dtDocumento.Rows(0).Item("EsEncomendaEdificacionRegistrada") And (dtDocumento.Rows(0).Item("EsEncomendaconDO") Or dtDocumento.Rows(0).Item("EsEncomendaconSS")))) Then
                    bDocAInsertar = False
                    sError = sError & " Col. " & sCodCol & " sen funcion DO ou SS en Encomenda de " & sExpedienteCodigo & "."
                End If
            End If
            'fechaprocesamiento expediente
            If bDocAInsertar Then
                ' Looks for a processing date already set for copies of the same expediente in
                ' AProcesar state, so that a new copy takes on that date instead of starting its
                ' own.
                cmd = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(-1, CopiaAutenticadaEstatus.AProcesar, "", "", "", New Date, New Date, iIdExpediente, "")
                cmd.Transaction = dbTrans
                dtFechaProcesado = Database.Item("DBCentral").GetScalarFromQuery(cmd)
                ' When no date comes back, the date becomes the registration time plus the
                ' configured hours. Example: registered at 10:00 with a setting of 24 gives 10:00
                ' the next day.
                If dtFechaProcesado.Equals(Nothing) Then
                    dtFechaProcesado = dtFechaRegistro.AddHours(ConfigurationSettings.AppSettings.Item("TiempoEsperaProcesoArchivosCopiaAutenticada"))
                End If
                ' Writes the chosen date at expediente level before this copy is marked, inside
                ' the caller's transaction.
                cmd = Consultas.dbCmdUdpateDocumentacionFechaProcesamientoExpediente(iIdExpediente, dtFechaProcesado, New Object() {"sa"})
                cmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmd)
                ' Marks the copy verified and AProcesar, with the date and an empty error text.
                cmd = Consultas.dbCmdUdpateDocumentacionCopiaAutenticadaVerificacion(iIdCopia, True, iIdExpediente, sExpedienteCodigo, sIdTipo, sIdTipoTramitacion, sCodCol, CopiaAutenticadaEstatus.AProcesar, dtFechaProcesado, "", New Object() {"sa"})
                cmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmd)
                ValidarDocumentacionCopiaAutenticada = dtFechaProcesado
            Else
                ' Marks the copy unverified, with no date and the collected error text.
                cmd = Consultas.dbCmdUdpateDocumentacionCopiaAutenticadaVerificacion(iIdCopia, False, iIdExpediente, sExpedienteCodigo, sIdTipo, sIdTipoTramitacion, sCodCol, CopiaAutenticadaEstatus.NoVerificado, Nothing, sError, New Object() {"sa"})
                cmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmd)
                ValidarDocumentacionCopiaAutenticada = sError
            End If
            Return ValidarDocumentacionCopiaAutenticada
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            ' Drops the helper references on every exit path, including after errors.
            oExpediente = Nothing
            oArquitectos = Nothing
            oDocumento = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Moves everything tied to iIdDocumentoExistente onto iIdDocumentoNuevo within the expediente.
    ''' It uses a transaction it opens itself rather than one passed in, and commits only after
    ''' every step has succeeded.
    ''' </summary>
    Public Function CambiarIdDocumentoEnDocumentoExistente(ByVal iIdExpediente As Integer, ByVal iIdDocumentoExistente As Integer, ByVal iIdDocumentoNuevo As Integer)
        Dim iIdEstructura As Integer
        Dim iIdEstructuraObs As Integer
        Dim cmd As IDbCommand
        Dim tran As IDbTransaction = Nothing
        Dim conex As IDbConnection = Nothing
        Dim byResultado As Byte
        Try
            Try
                ' Both structure ids are drawn before the transaction opens. They feed only the
                ' insert that links the two documents.
                iIdEstructura = Database.Item("DBCentral").Sequences.GetNextSequence(15)
                iIdEstructuraObs = Database.Item("DBCentral").Sequences.GetNextSequence(25)
                tran = Database.Item("DBCentral").OpenTransaction()
                conex = tran.Connection

                ' The order matters in what follows: rows are copied or repointed to the new id
                ' first, then EjecutaDelete removes the existing document's leftovers, and the
                ' Documentos row itself goes last, just before commit.
                cmd = Consultas.dbCmdInsertDocumentoIntoOtroDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, iIdEstructura, iIdEstructuraObs, "sa copia autenticada")
                cmd.Transaction = tran
                byResultado = Database.Item("DBCentral").ExecuteQuery(cmd)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Tipos_Modificaciones", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "DocumentoS_DatosTecniCos", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Atributos", tran)
                ' Actualizaciones_Documentos is repointed only when TORNERA is set.
                If Constantes.TORNERA Then
                    byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Actualizaciones_Documentos", tran)
                End If


                ' Colegiado rows are copied with an insert rather than repointed, and their
                ' function rows are repointed afterwards. The old colegiado rows are deleted only
                ' after both the colegiado and sociedad copies are done.
                cmd = Consultas.dbCmdInsertDocumentoColegiadosIntoOtroDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo)
                cmd.Transaction = tran
                byResultado = Database.Item("DBCentral").ExecuteQuery(cmd)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Colegiados_Funciones", tran)
                cmd = Consultas.dbCmdInsertDocumentoColegiadosSociedadesIntoOtroDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo)
                cmd.Transaction = tran
                byResultado = Database.Item("DBCentral").ExecuteQuery(cmd)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Colegiados_sociedades_Funciones", tran)
                ' Sociedad rows are deleted before colegiado rows, in that fixed order.
                EjecutaDelete(iIdExpediente, iIdDocumentoExistente, "Documentos_Colegiados_sociedades", tran)
                EjecutaDelete(iIdExpediente, iIdDocumentoExistente, "Documentos_Colegiados", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Encargantes", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Encargantes_Representantes", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Profesionales", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Documentos_Profesionales_funciones", tran)
                ' Copies the folder on disk and rewrites stored file paths before the structure
                ' rows themselves are repointed.
                CopiarEstructuraDocumental(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "estructura_documental", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Estructura_Documental_Observaciones_Motivos", tran)
                byResultado = EjecutaUpdateEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, "Estructura_Documental_Observaciones", tran)
                ' A failure inserting counters for the new document is ignored and does not stop
                ' the move.
                Try
                    cmd = Consultas.dbCmdInsertDocumentoContadores(iIdExpediente, iIdDocumentoNuevo, New Object() {"sa copia autenticada"})
                    cmd.Transaction = tran
                    byResultado = Database.Item("DBCentral").ExecuteQuery(cmd)
                Catch ex As Exception
                End Try
                ' The existing document row is deleted only after all dependent rows have been
                ' handled.
                EjecutaDelete(iIdExpediente, iIdDocumentoExistente, "Documentos", tran)
                tran.Commit()


            Catch ex As Exception
                ' The bare Throw keeps the original stack trace for the outer handlers, which roll
                ' back and log.
                Throw
            End Try

            byResultado = 1
        Catch oEx As LogSavedException
            ' A committed or rolled-back ADO.NET transaction has no Connection, so this check
            ' keeps Rollback from running after a successful Commit.
            If tran IsNot Nothing AndAlso tran.Connection IsNot Nothing Then tran.Rollback()
            Throw oEx
        Catch oEx As Exception
            If tran IsNot Nothing AndAlso tran.Connection IsNot Nothing Then
                tran.Rollback()
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException

        Finally
            ' Runs on every path and releases the transaction and its connection.
            Database.Item("DBCentral").CloseTransaction(tran)
            Database.Item("DBCentral").CloseConnection(conex)
        End Try

    End Function
    ''' <summary>
    ''' Copies the folder base\code\existingId to base\code\newId when it exists, then rewrites the
    ''' paths of the document's files in the database within the caller's transaction. When the old
    ''' folder is missing, the path update still runs.
    ''' </summary>
    Private Sub CopiarEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumentoExistente As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal dbtrans As IDbTransaction)
        Dim oEstructura As New EstructuraDocumental
        Dim oExpediente As New Expediente
        Dim sExpedienteCodigo As String
        Dim sRutaBase As String
        Dim sRutaCarpetaExistente As String
        Dim sRutaCarpetaNueva As String
        Dim cmd As IDbCommand
        Dim byLongitudRutaEstDoc As Byte
        Dim bResultado As Boolean
        Try
            sExpedienteCodigo = oExpediente.DameExpedienteCodigo(iIdExpediente)

            sRutaBase = oEstructura.DameRutaBaseEstructuraDocumental()
            sRutaCarpetaExistente = Path.Combine(sRutaBase, sExpedienteCodigo & "\" & iIdDocumentoExistente.ToString())
            sRutaCarpetaNueva = Path.Combine(sRutaBase, sExpedienteCodigo & "\" & iIdDocumentoNuevo.ToString())
            If Directory.Exists(sRutaCarpetaExistente) Then
                Directory.CreateDirectory(sRutaCarpetaNueva)
                IOUtils.CopyDirectories(sRutaCarpetaExistente, sRutaCarpetaNueva)
            End If
            ' The length of the prefix "code\id\" plus one is the 1-based position just after that
            ' prefix. Example: code "AB12" and id 45 give "AB12\45\", length 8, so 9 is passed. A
            ' prefix longer than 254 characters cannot fit the Byte and raises an overflow.
            byLongitudRutaEstDoc = (sExpedienteCodigo & "\" & iIdDocumentoExistente.ToString() & "\").Length
            cmd = ConsultasEstructuras.dbCmdUpdateArchivosRutaDocumento(sExpedienteCodigo, iIdExpediente, iIdDocumentoExistente, iIdDocumentoNuevo, byLongitudRutaEstDoc + 1)
            cmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(cmd)
            bResultado = True
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Takes the copies of one expediente. The first row supplies the type, expediente, colegiado
    ''' and tramitación for the whole batch. On success it returns the new document id. If anything
    ''' inside fails, it logs the error, flags the first copy with "Error procesando" while keeping
    ''' it AProcesar, deletes the document, and returns 0.
    ''' </summary>
    Public Function ProcesarDocumentoCopiaAutenticada(ByVal dtCopiasEnExp As DataTable) As Integer
        Dim oExpediente As New Expediente
        Dim oEstructura As New EstructuraDocumental
        Dim dtTiposModi As New DataTable("tipos_modificaciones")
        Dim oArquitectos As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim iIdTipo As Integer
        Dim iIdDocumento As Integer
        Dim iIdDocumentoAInsertarLog As Integer
        Dim drCopia As DataRow
        Dim sEntrega As String
        Try
            Try
                ' The type is compared case-insensitively with the enum member names. RA and CP
                ' map to their own codes, and any other type gets 223.
                Dim sTipo As String = dtCopiasEnExp.Rows(0).Item("tipo").ToString.ToLower
                If sTipo = CopiaAutenticadaTipos.RA.ToString.ToLower Then
                    iIdTipo = 103
                ElseIf sTipo = CopiaAutenticadaTipos.CP.ToString.ToLower Then
                    iIdTipo = 218
                Else
                    iIdTipo = 223
                End If
                iIdDocumento = oExpediente.CrearDocumentoCopiaAutenticada(dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdTipo, CopiaAutenticadaEstatus.AProcesar, True, oArquitectos.GetIdEntidadFromIdColegiado(dtCopiasEnExp.Rows(0).Item("cod_col")), "sa")
                'Si el Tipo de Documento es un Complemento, cerrar la ultima entrega para llevarla a "Presentada a Tramitación"
                If iIdTipo = 223 Then
                    ' The entrega is closed only for type 223. For the other types sEntrega stays
                    ' Nothing when it is passed to each copy below.
                    sEntrega = oEstructura.CerrarEntrega(Nothing, dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento, oEstructura.BuscarUltimaEntrega(Nothing, dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento).Value, New Object() {"sa"})
                End If
                Threading.Thread.Sleep(1000)
                ' Each copy's file is registered under the new document before the copies are
                ' marked processed.
                For Each drCopia In dtCopiasEnExp.Rows
                    RenombrarInsertarAchivoCopiaAutenticada(drCopia, iIdDocumento, sEntrega, New Object() {"sa"})
                Next
                'Insertar tramite, Anteproyecto y Completo
                'Cambia el estado del expediente a PendienteModificacionTecnica
                'Inserta estado en Expdientes_Estados . La inserción en modificaciones tecnicas se hace a mano en su programa
                If dtCopiasEnExp.Rows(0).Item("id_tipo_tramitacion") = CopiaAutenticadaTramites.Ta Then
                    InsertarEstadoDocumento(iIdDocumento, dtCopiasEnExp.Rows(0).Item("id_expediente"), EstadosDocumento.PendienteModificacionTecnica, New Object() {"sa"})
                    Threading.Thread.Sleep(3000)
                End If
                If iIdTipo = 223 Then
                    Try
                        ' Errors while adjusting participation percentages are ignored so the rest
                        ' of the type-223 steps still run.
                        ModificarPorcentajesParticipacionColegiadosTrabajosDireccion(Nothing, dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento, "sa")
                    Catch ex As Exception
                    End Try

                    MarcarDocumentoParaResincronizar(dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento, New Object() {"sa"})
                    UpdateValorCampoEnDocumento(dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento, "descargable", "1", "sa")
                End If
                ' Marks every copy processed, which also moves its PDF. This only happens once
                ' every earlier step has succeeded.
                For Each drCopia In dtCopiasEnExp.Rows
                    MarcarComoProcesada(Nothing, drCopia.Item("id_copia"), New Number(iIdDocumento), New Object() {"sa"})
                Next
                iIdDocumentoAInsertarLog = iIdDocumento
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                ' Only the first copy is flagged. The other copies in the batch keep their current
                ' state.
                MarcarComoProcesada(Nothing, dtCopiasEnExp.Rows(0).Item("id_copia"), New Number(CObj(Nothing)), "Error procesando", CopiaAutenticadaEstatus.AProcesar, New Object() {"sa"})
                ' If document creation itself failed, iIdDocumento is still 0 when it is passed
                ' here.
                BorrarDocumento(dtCopiasEnExp.Rows(0).Item("id_expediente"), iIdDocumento, True)
            End Try
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
            oEstructura = Nothing
            oArquitectos = Nothing
        End Try
        ' Stays 0 unless the inner block reached its last step, so callers can treat 0 as a failed
        ' batch.
        Return iIdDocumentoAInsertarLog
    End Function


#End Region
End Class
