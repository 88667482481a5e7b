' Approves ("visa") one document of a case file and stamps and signs its files. The main Visar
' function runs a chain of checks, each of which can raise a shared error flag and overwrite a
' single message string. Only when no check fails does it open a transaction on DBCentral. Inside
' it, it generates verification codes, backs up the latest delivery, builds a PDF index, stamps
' the PDFs, saves the file structure and signs it. After the commit, it records the final document
' states. The two other Visar overloads delegate to the main one with fixed defaults. FirmarPDFs
' picks one of two stamping web services and a custody value. InsertarFirmaColegioEnArchivo
' records one entity signature for each sealed file row.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Consultas.Documento
Imports Generic
Imports Generic.Log
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Configuration
Imports System.Configuration.ConfigurationManager
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Procesos Inicio Expediente "

#Region " Tipo Documento Principal "

#Region " Visado "
    ''' <summary>
    ''' Returns "OK" on success, otherwise the message of the last failed check. Because every check
    ''' overwrites estadoDocErrores, the last one wins: if the document is both obsolete and has
    ''' pending signatures, the caller receives " Firmas pendientes incorporar". The later stages
    ''' run only while bErrores is still False, so the first failing stage stops everything after
    ''' it.
    ''' </summary>
    Public Function Visar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
    ByVal iIdSello As Integer, ByVal sMotivoVisado As String, _
    ByVal iEstadoVisado As Constantes.EstadosDocumento, _
    ByVal iEstadoMotivoVisado As Constantes.EstadosDocumento, _
     ByVal dtFechaVisado As DateTime, ByVal sFirma As String, _
    ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, _
    ByVal iIdEntidad As Integer, _
    ByVal oAuditValues() As Object, ByVal oCert As X509Certificate2) As String
        Dim estrDoc As New EstructuraDocumental
        Dim dSetArchivosAVisar As DataSet
        Dim dtVisado As DataTable
        Dim oArchivos As ArrayList
        Dim sVersion As String
        Dim comm As IDbTransaction
        Dim dbConn As IDbConnection
        Dim documento As String
        Dim estadoDocErrores As String
        Dim bConfirmado As Boolean
        Try
            ' The case file is moved to the current store before any data about it is read.
            estrDoc.MoverExpedienteaAlmacenActual(iIdExpediente)
            Dim ultimoArchivo() As Object
            Dim iUltimaEntrega As Integer
            Dim iArchivo As Integer
            Dim bEsCancelable As Boolean
            Dim bErrores As Boolean
            Dim iCod As Integer = CType(ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"), Integer)
            Dim dSetDatos As DataSet
            Dim iIdDelegacionSolicitanteExpediente As Integer
            Dim restringidoInterterritorial As Boolean
            ' The code below assumes the Visado and Direcciones tables each have at least one row;
            ' Rows(0) on an empty table throws and ends up as a LogSavedException.
            dSetDatos = dSetInfoVisado(iIdExpediente, iIdDocumento)
            Dim iIdTipoDocumentoEnTramite As Integer = dSetDatos.Tables("Visado").Rows(0)("id_tipo_documento_titulo")

            iIdDelegacionSolicitanteExpediente = dSetDatos.Tables("Direcciones").Rows(0).Item("id_municipio")

            ' Flags the document only when the municipality id is positive, its digits do not
            ' begin with one of the four listed prefixes, and the procedure type is
            ' VisadoSinPresupuesto. For example, 28079 with that type is flagged, but 36057 is
            ' not. Since the final And does not short-circuit, the field lookup runs even when the
            ' id is 0.
            If iIdDelegacionSolicitanteExpediente > 0 AndAlso Not (iIdDelegacionSolicitanteExpediente.ToString.StartsWith("36") _
            Or iIdDelegacionSolicitanteExpediente.ToString.StartsWith("27") Or iIdDelegacionSolicitanteExpediente.ToString.StartsWith("32") _
            Or iIdDelegacionSolicitanteExpediente.ToString.StartsWith("15")) _
            And DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "id_visado_tramite") = tiposTramite.VisadoSinPresupuesto Then
                ' This path also sets bErrores, so the transactional block is skipped; the flag is
                ' handled separately near the end.
                restringidoInterterritorial = True
                bErrores = True

            End If

            'Comprobar que no se visa la entrada de un Col.
            If dSetDatos.Tables("Colegiados") IsNot Nothing Then
                ' A member fails if it is Comisionado while the document title type is not 44, or
                ' if its employment status is neither Activo nor Jubilado. With several failing
                ' rows, the message names the last one.
                For iArchivo = 0 To dSetDatos.Tables("Colegiados").Rows.Count - 1
                    If (dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_Estatus_colegial") = TiposEstatusColegial.Comisionado And _
                        iIdTipoDocumentoEnTramite <> 44) _
                        Or (dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_Estatus_laboral") <> TiposEstatusLaboral.Activo And dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_Estatus_laboral") <> TiposEstatusLaboral.Jubilado) Then

                        bErrores = True
                        estadoDocErrores = " Estado inadecuado Col ." & dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_colegiado").ToString
                    End If
                Next
            End If

            If dSetDatos.Tables("Colegiados") IsNot Nothing Then
                For iArchivo = 0 To dSetDatos.Tables("Colegiados").Rows.Count - 1
                    ' Member numbers in the 9000–9999 range are rejected only when the approval
                    ' date, truncated to a day, is later than the fixed cutoff date.
                    If (dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_colegiado") >= 9000 And dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_colegiado") <= 9999 AndAlso CDate(dtFechaVisado.ToShortDateString) > CDate("16/06/2008")) Then

                        bErrores = True
                        estadoDocErrores = " Número inadecuado Col. " & dSetDatos.Tables("Colegiados").Rows(iArchivo).Item("id_colegiado").ToString
                    End If
                Next
            End If
            If dSetDatos.Tables("VisadoBloqueadoTesoreria") IsNot Nothing Then
                If dSetDatos.Tables("VisadoBloqueadoTesoreria").Rows.Count > 0 Then ' el colegiado no está al corriente de pago
                    bErrores = True
                    estadoDocErrores = " Bloqueado por Finanzas"
                End If
            End If

            'comprobamos que el documento no está obsoleto
            If bComprobarDocumentoVigente(iIdExpediente, iIdDocumento) = False Then
                bErrores = True
                estadoDocErrores = " Documento obsoleto "
            End If

            'comprobamos que se han incorporado todas sus firmas profesionales
            If Not dSetDatos.Tables("Visado").Rows(0)("Pendiente_Firma") Is DBNull.Value AndAlso dSetDatos.Tables("Visado").Rows(0)("Pendiente_Firma") = 1 Then

                bErrores = True
                estadoDocErrores = " Firmas pendientes incorporar"
            End If


            ' An amended end-of-works certificate must reference its original; a null or -1
            ' id_documento_original blocks approval.
            If dSetDatos.Tables("CFO_Modificado_tramite") IsNot Nothing AndAlso dSetDatos.Tables("CFO_Modificado_tramite").Rows.Count > 0 _
            AndAlso (dSetDatos.Tables("CFO_Modificado_tramite").Rows(0)("id_documento_original") Is DBNull.Value OrElse dSetDatos.Tables("CFO_Modificado_tramite").Rows(0)("id_documento_original") = -1) Then
                bErrores = True
                estadoDocErrores = "Especificar CFO inicial"
            End If

            'bloqueamos los CFO modificados que aun no aceptaron someterse al VAC
            If iIdTipoDocumentoEnTramite = TiposDocumentosTitulos.Certificacion_Fin_Obra AndAlso dSetDatos.Tables("CFO_tramite") Is Nothing Then
                bErrores = True
                estadoDocErrores = " Existe CFO previo"
            End If

            'comprobamos que no existen sanciones no permitidas en el visado
            If (dSetDatos.Tables("InfoSanciones") Is Nothing OrElse dSetDatos.Tables("InfoSanciones").Select("Id_tipo_sancion= " & Constantes.tiposSanciones.Visado).GetLength(0) = 0) _
            And (dSetDatos.Tables("Infoavisos") Is Nothing OrElse dSetDatos.Tables("Infoavisos").Select("Id_tipo_aviso= " & Constantes.TiposAvisos.Defuncion).GetLength(0) = 0) Then
            Else
                bErrores = True
                'marcamos error y estado
                estadoDocErrores = " Existe Col. con sanciones o avisos que impiden visado"

            End If
            'comprobamos que la fecha de visado no es anterior a la fecha de entrada
            If CDate(dtFechaVisado.ToShortDateString) < CDate(dSetDatos.Tables("visado").Rows(0).Item("fecha_entrada").ToShortDateString) Then
                bErrores = True
                estadoDocErrores = " Visado anterior a entrada "
            End If

            'comprobamos que existe un Col
            If dSetDatos.Tables("DocumentoColegiados").Rows.Count = 0 Then
                bErrores = True
                estadoDocErrores = " Debe existir un Col. "
            End If

            ' Fails if AprobadoTecnico is already recorded or if no EnTramite state exists.
            If ComprobarEstados(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.AprobadoTecnico}) OrElse Not ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.EnTramite) Then
                bErrores = True
                estadoDocErrores = " Estado EnTramite inexistente "
            End If

            'comprobamos que no hay otra entrada activa en una encomienda de gestión
            If dSetDatos.Tables("IdDocEncomendaVisada") IsNot Nothing Then
                ' This check sets the flag without a message, so the returned text is whatever an
                ' earlier check left, or Nothing.
                If dSetDatos.Tables("IdDocEncomendaVisada").Rows(0).Item("id_documento") = 0 Then
                    bErrores = True
                End If
            End If
            sVersion = ""
            If Not bErrores Then

                estrDoc = New EstructuraDocumental
                estrDoc.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, ultimoArchivo)
                ' ultimoArchivo holds the delivery at index 0 and the version string at index 1.
                ' sVersion is reused by the backup and by the rollback in the Catch blocks.
                sVersion = ultimoArchivo(1)
                iUltimaEntrega = ultimoArchivo(0).value
                dSetArchivosAVisar = estrDoc.DameEstructuraAVisar(Nothing, iIdExpediente, iIdDocumento, iUltimaEntrega)
                ' When seals are not embedded in the files, the existing signatures are verified
                ' against the entry date before anything is written.
                If dSetDatos.Tables("VISADO").Rows(0).Item("id_tratamiento_formato") = ComponentesDeServidor.Constantes.TiposFormatos.SellosNoIncorporados Then
                    Dim Firma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
                    If Firma.ComprobarFirmas(dSetArchivosAVisar, dSetDatos.Tables("visado").Rows(0).Item("fecha_entrada"), estadoDocErrores) = False Then
                        bErrores = True
                    End If
                End If
            End If

            If Not bErrores Then
                ' An empty string means no revoked certificates were found; any other text becomes
                ' the returned error.
                estadoDocErrores = estrDoc.ComprobacionesVisadoTrabajoCertificadosRevocados(iIdExpediente, iIdDocumento, sVersion)
                If estadoDocErrores <> "" Then
                    bErrores = True
                End If
            End If

            If Not bErrores Then

                ' This state is written before the transaction is opened, so a later rollback does
                ' not remove it.
                InsertarEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, oAuditValues)
                dtVisado = dSetDatos.Tables("VISADO")

                ' The transaction is opened only when the document has no approval date yet.
                ' Otherwise comm stays Nothing, and the calls below receive Nothing together with
                ' the structure read at the earlier step.
                If dtVisado.Rows(0).IsNull("FECHA_VISADO") Then

                    estrDoc = New EstructuraDocumental
                    Dim sUltimaRuta2 As String
                    Dim iVersion As Integer
                    comm = Generic.Databases.Database.Item("DBCentral").OpenTransaction(IsolationLevel.ReadCommitted)
                    dbConn = comm.Connection
                    'generamos la versión completa
                    GenerarYPersistirCveArchivosAVisar(comm, iIdExpediente, iIdDocumento, oAuditValues)

                    'copiamos la estructura previa (con ella visamos) a la última entrega
                    sUltimaRuta2 = estrDoc.BackupUltimaEntrega(iIdExpediente, iIdDocumento, sVersion)

                    'creamos el índice (pdf)
                    iVersion = estrDoc.CrearPDFIndiceDocumento(comm, iIdExpediente, iIdDocumento, 2, iUltimaEntrega, sVersion, iIdEntidad, CInt(iIdSello), dtFechaVisado, oAuditValues)
                    ' A positive result is the id of the new index PDF version, which also needs
                    ' its own verification code.
                    If iVersion > 0 Then
                        GenerarYPersistirCveArchivo(comm, iVersion, oAuditValues)
                    End If

                    ' The structure is read again inside the transaction so that it includes the
                    ' newly created index.
                    dSetArchivosAVisar = estrDoc.DameEstructuraAVisar(comm, iIdExpediente, iIdDocumento, iUltimaEntrega)

                    documento = ObtenerCodigoExpediente(iIdExpediente) & "," & iIdDocumento.ToString()

                    ' With no file rows, no protection files are appended and no stamping is done.
                    If dSetArchivosAVisar.Tables("Archivos") IsNot Nothing AndAlso dSetArchivosAVisar.Tables("Archivos").Rows.Count > 0 Then

                        'añadimos a la estructura, los archivos de visado y metadatos
                        AnexarProteccionEstructura(dSetArchivosAVisar, documento)
                        'añadimos a la estructura, los archivos de metadatos de fichero y carátula
                        AnexarCVEyProteccionEstructura(comm, dSetArchivosAVisar, False)

                        'estampamos los pdfs antes de firmarlos
                        Dim dtFechaEntrada As DateTime = dSetDatos.Tables("visado").Rows(0).Item("fecha_entrada")

                        ' Only documents whose format has embedded seals are stamped here. An
                        ' empty original code and a fixed old date are passed because no diligence
                        ' is applied.
                        If dtVisado.Rows(0).Item("id_tratamiento_formato") = ComponentesDeServidor.Constantes.TiposFormatos.SellosIncorporados Then
                            FirmarPDFs(comm, dSetArchivosAVisar, documento, dtFechaVisado, estrDoc.DameRutaBaseEstructuraDocumental, _
                            iIdTipoDocumentoEnTramite, dtFechaEntrada, _
                            iIdExpediente, iIdDocumento, False, "", CDate("01/01/1900"))
                        End If
                    End If
                End If

                'guardamos la estructura de archivos en la última entrega
                If dSetArchivosAVisar.Tables("Archivos") IsNot Nothing AndAlso dSetArchivosAVisar.Tables("Archivos").Rows.Count > 0 Then
                    GuardarProteccionEstructura(comm, dSetArchivosAVisar, oAuditValues)
                End If

                ' The first audit value is used as the user identifier here and in the later field
                ' updates.
                MarcarEstructurasDeUltimaEntrega(comm, iIdExpediente, iIdDocumento, dtFechaVisado, iUltimaEntrega, dSetArchivosAVisar, CType(oAuditValues(0), String))

                'En caso de que el sello esté establecido y el certificado sea 0, es necesario firmar la estructura con el sello del Colegio
                If iIdCertificado > 0 Then
                    ' A stored certificate id takes precedence. With no id, the supplied
                    ' certificate is used if present; with neither, no signature is applied.
                    FirmarDocumento(comm, iIdEntidad, oAuditValues, iIdExpediente, iIdDocumento, iIdTransformacion, iIdCertificado, sFirma)
                Else
                    If Not oCert Is Nothing Then
                        FirmarDocumentoConNuevaFirmas(comm, iIdExpediente, iIdDocumento, iIdEntidad, sFirma, oCert, oAuditValues)
                    End If
                End If

                ' bEsCancelable selects the full approval path after the commit; otherwise only
                ' technical approval is recorded.
                If bDocumentoVisa(comm, iIdExpediente, iIdDocumento) Then ' se controla que en la aprobación no pueden haber estados de VAC diferentes a AtV
                    bEsCancelable = True
                End If

                If CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then 'traza

                    ' Version consolidation runs only when tracing is enabled in configuration and
                    ' the case file has traceability.
                    If bExpedienteTieneTrazabilidad(iIdExpediente, Nothing) Then
                        ConsolidarVersionDeDocumentoVisado(comm, iIdExpediente, iIdDocumento, dtFechaVisado, ultimoArchivo, oAuditValues)
                    End If
                End If
                'En Revision
                UpdateValorCampoEnDocumento(comm, iIdExpediente, iIdDocumento, "En_Revision", "0", CType(oAuditValues(0), String))
                'Consolidar promotor web-ce al confirmar visado.10/05/2018
                WebCeConsolidarPromotoresDeTrabajo(comm, iIdExpediente, iIdDocumento, CType(oAuditValues(0), String), documento)
                ' bConfirmado is set only after a successful commit. From then on, the Catch
                ' blocks neither roll back nor remove the backup copy, even if a later step fails.
                If comm IsNot Nothing Then comm.Commit()
                bConfirmado = True

                ' These post-commit steps receive Nothing instead of a transaction, so each
                ' persists on its own.
                RealizarAccionesDocumentosEspeciales(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico, CType(oAuditValues(0), String))

                'visamos y aprobamos
                If bEsCancelable Then

                    ' The full path records the given seal and then writes the approval state and
                    ' the reason state, in that order.
                    MarcarDocumentoVisado(Nothing, iIdExpediente, iIdDocumento, dtFechaVisado, iIdEntidad, iIdSello, oAuditValues)

                    InsertarEstadoDocumento(Nothing, iIdDocumento, iIdExpediente, iEstadoVisado, oAuditValues)
                    InsertarEstadoDocumento(Nothing, iIdDocumento, iIdExpediente, iEstadoMotivoVisado, oAuditValues)
                Else
                    ' Without the full path, the approval is marked with seal -1, and only
                    ' AprobadoTecnico is added.
                    MarcarDocumentoVisado(Nothing, iIdExpediente, iIdDocumento, dtFechaVisado, iIdEntidad, -1, oAuditValues)
                    InsertarEstadoDocumento(Nothing, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.AprobadoTecnico, oAuditValues)
                End If

                estadoDocErrores = "OK"
            End If
            ' Runs even though bErrores is set. It marks the document as interterritorial, records
            ' technical approval and replaces any error message with "OK".
            If restringidoInterterritorial Then
                UpdateValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumento, "interterritorial", "1", CType(oAuditValues(0), String))
                InsertarEstadoDocumento(Nothing, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.AprobadoTecnico, oAuditValues)
                estadoDocErrores = "OK"

            End If


        Catch ex As Generic.ServiceComponents.BusinessException
            'Si ha habido error, borrar la copia añadida
            If Not bConfirmado Then estrDoc.RollBackUltimaEntrega(iIdExpediente, iIdDocumento, sVersion, False)
            ' The transaction is rolled back only if it was opened. The backup copy is removed
            ' and the transaction rolled back only while nothing has been committed.
            If comm IsNot Nothing AndAlso Not bConfirmado Then comm.Rollback()
            ' BusinessException is rethrown unchanged; only unexpected exceptions are logged and
            ' wrapped.
            Throw ex
        Catch ex As LogSavedException
            If Not bConfirmado Then estrDoc.RollBackUltimaEntrega(iIdExpediente, iIdDocumento, sVersion, False)
            If comm IsNot Nothing AndAlso Not bConfirmado Then comm.Rollback()
            Throw ex
        Catch ex As Exception
            If Not bConfirmado Then estrDoc.RollBackUltimaEntrega(iIdExpediente, iIdDocumento, sVersion, False)
            If comm IsNot Nothing AndAlso Not bConfirmado Then comm.Rollback()
            ' The error is logged here, so callers that catch LogSavedException do not log it
            ' again.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Finally block always closes the transaction and the connection, whichever path
            ' was taken.
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(comm)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(dbConn)
        End Try

        Return estadoDocErrores
    End Function

    ''' <summary>
    ''' Same behaviour as the main function without a certificate object and without a result. A
    ''' BusinessException is logged here before being rethrown, while a LogSavedException is passed
    ''' through as it is because it was already logged.
    ''' </summary>
    Public Sub Visar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
    ByVal iIdSello As Integer, ByVal sMotivoVisado As String, _
    ByVal iEstadoVisado As Constantes.EstadosDocumento, _
    ByVal iEstadoMotivoVisado As Constantes.EstadosDocumento, _
     ByVal dtFechaVisado As DateTime, ByVal sFirma As String, _
    ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, _
    ByVal iIdEntidad As Integer, _
                    ByVal oAuditValues() As Object)
        Try
            Visar(iIdExpediente, iIdDocumento, _
            iIdSello, sMotivoVisado, _
            iEstadoVisado, iEstadoMotivoVisado, _
            dtFechaVisado, sFirma, _
            iIdTransformacion, iIdCertificado, _
            iIdEntidad, oAuditValues, Nothing)
        Catch ex As Generic.ServiceComponents.BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Calls the main function with an empty reason and signature, transformation and certificate
    ''' ids of -1, entity 0 and no certificate object, so no signing step runs. The main function's
    ''' result is returned.
    ''' </summary>
    Public Function Visar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
    ByVal iIdSello As Integer, ByVal iEstadoVisado As Constantes.EstadosDocumento, _
    ByVal iEstadoMotivoVisado As Constantes.EstadosDocumento, _
     ByVal dtFechaVisado As DateTime, _
                     ByVal oAuditValues() As Object) As String
        Try
            Return Visar(iIdExpediente, iIdDocumento, _
            iIdSello, "", _
            iEstadoVisado, iEstadoMotivoVisado, _
            dtFechaVisado, "", -1, -1, _
            0, oAuditValues, Nothing)
        Catch ex As Generic.ServiceComponents.BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Function
#End Region
#Region "FirmarPDFs"
    ''' <summary>
    ''' Stamps and signs the PDFs listed in dSetArchivos in place; the same base path is passed as
    ''' source and target. The exception handling follows the pattern of the overloads above.
    ''' </summary>
    Public Function FirmarPDFs(ByVal dbTrans As IDbTransaction, ByVal dSetArchivos As DataSet, _
    ByVal sDocumentoCodigo As String, ByVal dtFechaVisado As DateTime, ByVal sRutaBase As String, _
    ByVal iIdTipoDocumentoTitulo As Integer, ByVal dtFechaEntrada As DateTime, _
    ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
    ByVal bConDiligencia As Boolean, Optional ByVal sDocumentoCodigoOriginal As String = "", Optional ByVal dtFechaVisadoOriginal As DateTime = Nothing) As ArrayList

        'usamos los webservices de firma
        Dim provEst As New TortafenWsEstampador.Service
        ' Two service proxies are created; the approval and entry dates decide which one is used.
        Dim provEstSello As New TortafenWSEstampadorSelloNuevo.Service

        Try
            Dim iCustodia As Integer
            Dim dSetDoc As DataSet
            Dim iSelloBackground As Integer
            Dim bytesSello() As Byte

            Dim dtDatosDefecto As DataTable
            Dim dbComm As IDbCommand
            Dim bTimeStamping As Boolean 'true se añade estampado con qr, marca temporal y sello
            Dim bConSello As Boolean 'true: se inserta sello 

            Dim drEstructura As DataRow


            bConSello = True

            ' Before the configured switch date, custody comes from the document title type:
            ' Custodia = 1 gives 12, anything else gives 1. From that date on, it depends on the
            ' procedure type: id_visado_tramite = 2 gives 12, anything else gives 1.
            If Now < CType(ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad"), Date) Then

                dSetDoc = New DataSet
                dbComm = dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
                ' The query is bound to the caller's transaction so that it sees the uncommitted
                ' data.
                dbComm.Transaction = dbTrans

                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbComm, dSetDoc, "Tipo_Documento")
                If dSetDoc.Tables("Tipo_Documento").Rows(0).Item("Custodia") = 1 Then
                    iCustodia = 12
                Else
                    iCustodia = 1
                End If
            Else

                'nuevo criterio
                If DameValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "id_visado_tramite") = 2 Then
                    iCustodia = 12
                Else
                    iCustodia = 1
                End If
            End If

            ' The newer service adds a timestamp and a QR stamp.
            If bUsarSelloNuevo(dtFechaEntrada, dtFechaVisado) Then 'nuevo servicio, con marca de tiempo y certificado de seudonimo para el QR
                Try 'por defecto activamos el sello

                    ' If reading or converting the setting throws, timestamping stays on.
                    bTimeStamping = CType(ConfigurationSettings.AppSettings.Get("ActivarTimeStamping"), Boolean)
                Catch ex As Exception
                    bTimeStamping = True
                End Try

                If CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then


                    ' With tracing on, the SelloBackGround value from the first row is written to
                    ' every file structure row, one update per row.
                    iSelloBackground = dSetArchivos.Tables("SelloBackGround").Rows(0).Item("SelloBackGround")
                    For Each drEstructura In dSetArchivos.Tables("archivos").Rows
                        Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmdUpdateSelloBackgroundEstructura(drEstructura("id_estructura"), iSelloBackground))
                    Next
                Else
                    If dSetArchivos.Tables("SelloBackGround").Rows(0).Item("SelloBackGround") = 0 Then
                        bConSello = False
                    End If

                End If
                ' Whatever the branches above decided, the newer service is always called with the
                ' seal and diligence flags off.
                bConSello = False
                bConDiligencia = False
                ' The service takes a flag that disables timestamping, so the setting is passed
                ' negated. Dates are sent as full date-time strings to this service.
                provEstSello.FirmarEstamparSello(dSetArchivos, sRutaBase, sRutaBase, sDocumentoCodigo, dtFechaVisado.ToString, True, True, bConSello, Not bTimeStamping, iCustodia, bytesSello, dtDatosDefecto, bConDiligencia, sDocumentoCodigoOriginal, dtFechaVisadoOriginal.ToString)
            Else

                ' The older service receives only the short date and the custody value, with all
                ' its option flags on.
                provEst.FirmarEstampar(dSetArchivos, sRutaBase, sRutaBase, sDocumentoCodigo, dtFechaVisado.ToShortDateString, True, True, True, True, iCustodia)
            End If


        Catch ex As Generic.ServiceComponents.BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            provEst = Nothing
        End Try

    End Function


#End Region



#End Region

#End Region

    ''' <summary>
    ''' Records one signature of entity 0 for every file row that carries a seal, using the identity
    ''' data of the given certificate.
    ''' </summary>
    Private Sub InsertarFirmaColegioEnArchivo(ByVal dSetArchivos As DataSet, ByVal oCert As X509Certificate2, ByVal dtDatosCertificado As DataTable)
        Dim oCertColegio As SolteVan.ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
        Dim OColegio As Entidad
        Dim idTipoCertificadoColegio As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas
        Dim drDocumento As DataRow
        Dim sNumeroSerieCertificado As String
        Dim sEmisor As String
        Dim sNombreCertificado As String
        Dim iColegio As String
        Dim DFirma As SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
        Try
            oCertColegio = New SolteVan.ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
            OColegio = New Entidad
            DFirma = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            Try
                ' Issuer type, issuer name, certificate name and serial number are read from the
                ' certificate first.
                idTipoCertificadoColegio = oCertColegio.getCACertificado(oCert)
                sEmisor = oCertColegio.getCACertificado(oCert, idTipoCertificadoColegio)
                sNombreCertificado = oCertColegio.getNombreCertificado(oCert, idTipoCertificadoColegio)
                sNumeroSerieCertificado = oCert.GetSerialNumberString
            Catch ex As Exception
                Try
                    ' If reading the certificate fails, the first row of dtDatosCertificado is
                    ' used instead.
                    idTipoCertificadoColegio = CInt(dtDatosCertificado.Rows(0).Item("IdCA"))
                    sEmisor = CType(dtDatosCertificado.Rows(0).Item("NombreCA"), String)
                    sNombreCertificado = CType(dtDatosCertificado.Rows(0).Item("Nombre"), String)
                    sNumeroSerieCertificado = CType(dtDatosCertificado.Rows(0).Item("NumeroSerie"), String)
                Catch
                    ' If that also fails, fixed literal values are used so the signature can still
                    ' be recorded.
                    idTipoCertificadoColegio = TiposEntidadesCertificadorasReconocidas.Camerfirma_Cam
                    sEmisor = "AC Camerfirma Certificados Camerales"
                    sNombreCertificado = "ENTIDAD EJEMPLO SELLADORA"
                    sNumeroSerieCertificado = "5BFE32CD97A733F9"
                End Try
            End Try
            ' The NIF of entity 0 is stored as the signer identifier.
            iColegio = OColegio.GetNifDeEntidad(0)
            'guardamos la firma del Colé
            For Each drDocumento In dSetArchivos.Tables(0).Rows
                ' Rows are skipped when the column is missing, the seal type is null or the seal
                ' type is 0 or less.
                If drDocumento.Table.Columns("Id_Tipo_Sello") IsNot Nothing Then
                    If drDocumento("Id_Tipo_Sello") IsNot DBNull.Value AndAlso drDocumento("Id_Tipo_Sello") > 0 Then
                        ' A row without a signed element gets a new element together with its
                        ' signature; otherwise the signature is added to the existing element,
                        ' with minimum values for both extra dates.
                        If drDocumento("Id_Elemento_Firmado") Is DBNull.Value Then

                            DFirma.GuardaNuevaFirmaDeElementoAunNoFirmado(0, CInt(idTipoCertificadoColegio), sNumeroSerieCertificado, Now, iColegio, sNombreCertificado, sEmisor, TiposFirmas.Digital, {"sa"}, Nothing)
                        Else
                            DFirma.GuardaNuevaFirmaDigital(drDocumento("Id_Elemento_Firmado"), 0, CInt(idTipoCertificadoColegio), sNumeroSerieCertificado, Now, iColegio, sNombreCertificado, sEmisor, DateTime.MinValue, DateTime.MinValue, TiposFirmas.Digital, {"sa"}, Nothing)
                        End If
                    End If
                End If
            Next
        Catch ex As Generic.ServiceComponents.BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            oCertColegio = Nothing
            OColegio = Nothing
            DFirma = Nothing
        End Try
    End Sub

End Class
