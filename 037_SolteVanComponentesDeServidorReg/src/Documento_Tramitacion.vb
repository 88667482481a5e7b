' Implements the processing steps for Documento: signing a file through a remote stamping service,
' reverting an approved document to pending technical approval, automatically holding documents
' for technical changes, and building and storing protection hashes and CVE data for the files of
' a document structure. The protection hashes are all built from the same shape of string, a full
' path, a space and the document code, passed to GeneraHash. Methods that take an IDbTransaction
' run their commands inside the caller's transaction. Errors are logged once and rethrown as
' LogSavedException, which is passed through without being logged again.
Imports System.Data.SqlClient
Imports System.Configuration
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports System.Web.HttpContext
Imports System.Web
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Configuration.ConfigurationSettings
Imports SolteVan.ComponentesDeServidor.General.Consultas
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor.General
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.UtilidadesEstructuraDocumental

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements SolteVan.ComponentesDeServidor.IAvisable

    'METODOS

    '***************************************************************************
    'Este metodo firma un archivo
    '***************************************************************************
    Public Function FirmarArchivo(ByVal sRutaArchivo As String,
                                  ByVal sCodigoDocumento As String,
                                  ByVal dtFechaVisado As Date,
                                  ByVal bEstampar As Boolean,
                                  ByVal bFirmar As Boolean,
                                  ByVal bBackground As Boolean,
                                  ByVal iIdSello As Integer,
                                  ByVal bProteger As Boolean) As ArrayList

        ' Holds the single string returned by the service; it is only reached by the Return when
        ' no exception was thrown.
        Dim arlHuellasPdf As ArrayList
        Dim objeWS As SolteVan.ComponentesDeServidor.RegistroDocumental.TortafenWSEstampadorSelloNuevo.Service
        Dim estructura As EstructuraDocumental

        estructura = New EstructuraDocumental
        objeWS = New SolteVan.ComponentesDeServidor.RegistroDocumental.TortafenWSEstampadorSelloNuevo.Service

        Try

            Dim sResultado As String
            Dim sArg As String

            ' Swaps the results-folder prefix of the path for the structure folder and appends a
            ' space and the document code. For example, "R\a.pdf" with code "C1" becomes "S\a.pdf
            ' C1", where R and S are the two configured directories. The hash is therefore
            ' computed over the structure-side path, not the path actually sent to the service.
            sArg = sRutaArchivo.Replace(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocResultadosSelladorPath"), IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPath")) & " " & sCodigoDocumento
            ' The date is sent as ToShortDateString, so its text format follows the server
            ' culture. The eighth argument is always passed as True, whatever the caller's flags
            ' are.
            sResultado = objeWS.FirmarArchivo(sRutaArchivo, Generic.ServiceComponents.Utilities.GeneraHash(sArg), sCodigoDocumento, dtFechaVisado.ToShortDateString, bEstampar, bFirmar, bBackground, True, iIdSello, bProteger)

            arlHuellasPdf = New ArrayList
            arlHuellasPdf.Add(sResultado)

        Catch bex As BusinessException
            LogServer.SaveErrorInLogFile(bex)
            Throw bex
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' Only clears the local references; nothing else is released here.
            estructura = Nothing
            objeWS = Nothing
        End Try

        Return arlHuellasPdf

    End Function

    ''' <summary>
    ''' Returns 1 when the reversal ran, or a negative code when a check fails: -2 charged economic
    ''' concepts, -9 later documents in the branch, -7 consolidated files in later documents, -8
    ''' failed last-delivery rollback, -5 physical and already stored. The checks run in sequence
    ''' and each overwrites iResultado, so the last failing one wins. For example, charged concepts
    ''' plus later documents gives -9, not -2.
    ''' </summary>
    Public Function AnularVisado(ByVal iIdExpediente As Integer,
                                 ByVal iIdDocumento As Integer,
                                 ByVal oAuditValues() As Object) As Integer

        Dim dbcm As IDbCommand
        Dim dset As DataSet
        ' Starts at 0 by default; any nonzero value after the checks blocks all changes.
        Dim iResultado As Integer
        Dim estructura As EstructuraDocumental
        Dim objExpediente As Expediente
        Dim objconceptoseconomicos As ConceptosEconomicos
        Dim objresumenese As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim bSolicitudBonificacion As Boolean
        Dim oUltimaEntregaValues() As Object

        Try
            dset = New DataSet
            objconceptoseconomicos = New ConceptosEconomicos

            ' This check runs first, so any later failing check replaces the -2.
            If objconceptoseconomicos.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento) = True Then
                iResultado = -2
            End If

            'Sólo permitimos la anulación de visado si no hay documentos posteriores en la rama
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                ' Both branch checks only run when the ActivarTraza setting is 1. Otherwise
                ' documents downstream are not considered.
                If bComprobarHayDocumentosPosterioresEnRama(iIdExpediente, iIdDocumento) Then
                    iResultado = -9
                End If
                If bComprobarHayArchivosConsolidadosEnDocumentosPosteriores(iIdExpediente, iIdDocumento) Then
                    iResultado = -7
                End If
            End If

            estructura = New EstructuraDocumental

            ' Fills oUltimaEntregaValues. Element 1 is later passed to RollBackUltimaEntrega, and
            ' element 0's late-bound value is passed to BorrarIndicePdfUltimaEntrega.
            estructura.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, oUltimaEntregaValues)

            ' True marks a document whose procedure has physical treatment. That flag decides
            ' below whether the last delivery is rolled back and whether the Almacenado state is
            ' kept.
            bSolicitudBonificacion = ComprobarTratamientoFisicoDocumento(iIdExpediente, iIdDocumento)

            'Si el trámite no tiene carácter físico, no se puede revertir la última entrega
            If Not bSolicitudBonificacion Then
                'Si es una venta de autoliquidaciones no revertimos la última entrega, continuamos así con la disponibilidad en las licencias y autoliquidaciones
                If Not iDameIdTituloDocumento(Nothing, iIdExpediente, iIdDocumento) = 219 AndAlso Not estructura.RollBackUltimaEntrega(iIdExpediente, iIdDocumento, oUltimaEntregaValues(1), True) Then
                    iResultado = -8
                End If
            End If

            'Generamos un error si el documento ya está almacenado y su trámite no tiene carácter físico
            If bSolicitudBonificacion AndAlso ComprobarEstados(iIdExpediente, iIdDocumento, EstadosDocumento.Almacenado) Then
                iResultado = -5
            End If

            ' From here on the database is modified, and only when every check left the value at
            ' 0.
            If iResultado = 0 Then

                ' The full reversal only happens when the document is in AprobadoTecnico. Without
                ' that state, only the marking removal below runs and the method still returns 1.
                If ComprobarEstados(iIdExpediente, iIdDocumento, EstadosDocumento.AprobadoTecnico) Then
                    estructura.MoverExpedienteaAlmacenActual(iIdExpediente)

                    ' Removes the workflow objects of every stage after technical approval.
                    ' Almacenado is skipped for physical documents so their stored state survives.
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.EsperandoATramitar, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.Tramitado, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.PendienteSellar, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.CertificacionesOficialesRealizadas, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.PreparadoParaRetirar, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.RetiradoPendientePagar, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.EsperandoARetirar, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.EsperandoAAlmacenar, oAuditValues)
                    'No quitamos el estado de documento almacenado a los trámites con carácter físico
                    If Not bSolicitudBonificacion Then
                        Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.Almacenado, oAuditValues)
                    End If
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.PendienteSellarCopiaColegial, oAuditValues)
                    Me.BorrarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.CertificacionesRealizadasCopiaColegial, oAuditValues)


                    'Borramos los estados antiguos
                    'No quitamos el estado de documento almacenado a los trámites con carácter físico
                    If Not bSolicitudBonificacion Then
                        ' Clears the document states that correspond to the workflow stages
                        ' removed above, again keeping Almacenado for physical documents.
                        Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Almacenado, oAuditValues)
                    End If
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.EsperandoAAlmacenar, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.EsperandoARetirar, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PreparadoParaRetirar, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.CertificacionesRealizadas, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteDeSellar, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.CertificacionesRealizadasCopiaColegial, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteDeSellarCopiaColegial, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.AprobadoTecnico, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Emitido, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.EnTramitacionColegial, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.VisadoObservaciones, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Visado, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Tramitado, oAuditValues)
                    Me.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.EsperandoATramitar, oAuditValues)


                    ' Passing DateTime.MinValue as the date clears the approval date on the
                    ' document.
                    Me.MarcarDocumentoVisado(iIdExpediente, iIdDocumento, DateTime.MinValue, oAuditValues)

                    ' Re-inserts the pending-approval state and workflow object, so the document
                    ' returns to the technical approval queue. This must follow the deletions
                    ' above.
                    Me.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, oAuditValues)
                    InsertarObjetoProceso(iIdDocumento, iIdExpediente, Constantes.EstadosWorkflow.PendienteAprobadoTecnico, oAuditValues)

                    objresumenese = New SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

                    ' Only provisional concepts matching the " automatico=1" condition are
                    ' removed. The first audit value is passed as the last argument.
                    objresumenese.EliminaConceptosEconomicosProvisionalesEnDocumentoNav(iIdExpediente, iIdDocumento, " automatico=1", Nothing, Nothing, oAuditValues(0))

                    'Volvemos a copiar la última entrega desde el almacén - salvo para trámites con carácter físico
                    If Not bSolicitudBonificacion Then
                        ' Second rollback call, with False, after the checked call made during
                        ' validation; it is skipped for physical documents.
                        estructura.RollBackUltimaEntrega(iIdExpediente, iIdDocumento, oUltimaEntregaValues(1), False)
                    End If

                    ' Uses the late-bound value of the first last-delivery element found by
                    ' BuscarUltimaEntrega.
                    estructura.BorrarIndicePdfUltimaEntrega(Nothing, iIdExpediente, iIdDocumento, oUltimaEntregaValues(0).value, oAuditValues)

                    ' Cancels the CVE files of the document with the TramitacionAnulada type and
                    ' -1 as the fifth argument.
                    AnularArchivosCVE(iIdExpediente, iIdDocumento, "Tramitación anulada", ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.TramitacionAnulada, -1, oAuditValues)

                    ' Same ActivarTraza switch as the branch checks: the college signatures and
                    ' the last approved version are only removed when it is 1.
                    If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                        EliminarFirmasColegio(iIdExpediente, iIdDocumento, oAuditValues)
                        'Eliminamos la última versión visada si es que existe
                        EliminarVersionDeDocumentoVisado(Nothing, iIdExpediente, iIdDocumento, oAuditValues)
                    End If

                End If

                'Eliminamos el marcado que pudieran tener los elementos asociados a la última entrega
                EliminarMarcadoDeEstructurasEnUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)

                iResultado = 1
            End If

            Return iResultado

        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcm = Nothing
            dset = Nothing
            objconceptoseconomicos = Nothing
            objresumenese = Nothing
            estructura = Nothing
            objExpediente = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Loads the signature certificates of the document and closes every college certification
    ''' signature by updating the end date of its signature instance. Called from AnularVisado only
    ''' when ActivarTraza is 1.
    ''' </summary>
    Private Sub EliminarFirmasColegio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object)
        Try
            Dim dbCmd As IDbCommand
            Dim dSetFirmas As New DataSet
            dbCmd = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaNuevos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFirmas, "Firmas")
            Dim fdFirma As New Seguridad.FirmaDigital
            Dim iFilas As Integer
            Dim drFirma As DataRow
            Dim drFirmas() As DataRow
            ' Only rows with Firma_Certificacion equal to 1 are updated; other signatures are left
            ' untouched.
            drFirmas = dSetFirmas.Tables(0).Select("Firma_Certificacion = 1")
            For iFilas = 0 To drFirmas.Length - 1
                drFirma = drFirmas(iFilas)

                fdFirma.ActualizarFechaFinalInstanciaFirma(drFirma("IdElementoFirmado"), drFirma("IdEntidad"), drFirma("FechaFirma"), oAuditValues)

            Next
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Inserts an update record for the document inside the caller's transaction and returns the
    ''' affected row count.
    ''' </summary>
    Public Function InsertarActualizacionDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer

        Dim iResultadoInsertado As Integer
        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbCmdInsertActualizacionesDocumentos(iIdExpediente, iIdDocumento, bEsperandoImportacion, dFechaActualizacion)

            ' Attaching the transaction makes the insert commit or roll back together with the
            ' caller's other commands.
            dbCmd.Transaction = dbTrans

            Try
                iResultadoInsertado = Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Catch e As Exception
                ' Exceptions that CheckErrorNumber matches against error type 0 are swallowed,
                ' leaving iResultadoInsertado at 0. Any other exception is rethrown, logged and
                ' converted to LogSavedException.
                If Not Database.Item("DBCentral").CheckErrorNumber(e, CType(0, Generic.Databases.DBProvider.ErrorTypes)) Then Throw e
            End Try

            Return iResultadoInsertado
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' The command is disposed on every path, including after a swallowed or converted
            ' error.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Walks every row of the first table and puts documents pending technical approval into
    ''' pending technical modification, recording incidence 518. The return value reflects only the
    ''' last row processed: -1 if it is under revision, -2 if it is already held, or the result of
    ''' the incidence insert. A row matching no branch keeps the previous value. An empty table
    ''' returns 0.
    ''' </summary>
    Public Function MarcadoAutomaticoDeDocumentoComoPendienteModificacionTecnica(ByVal dSetDocumentos As DataSet) As Integer

        Dim dset As New DataSet
        Dim drDocumento As DataRow
        Dim dbCmd As IDbCommand
        Dim iResultado As Integer
        Dim sObservaciones As String

        Try
            For Each drDocumento In dSetDocumentos.Tables(0).Rows

                ' The field value is compared as the text "1"; any other value, including empty,
                ' lets the row through.
                If Me.DameValorCampoEnDocumento(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), "En_Revision") <> "1" Then
                    ' And, not AndAlso, so both state queries always run. The state change only
                    ' applies when the document is pending approval and not yet pending
                    ' modification.
                    If Me.ComprobarEstados(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), Constantes.EstadosDocumento.PendienteAprobadoTecnico) And Not Me.ComprobarEstados(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), Constantes.EstadosDocumento.PendienteModificacionTecnica) Then

                        ' The new state is added before the two earlier states are removed. All
                        ' three calls use the fixed audit array {"sa"}.
                        Me.InsertarEstadoDocumento(drDocumento.Item("id_documento"), drDocumento.Item("id_expediente"), Constantes.EstadosDocumento.PendienteModificacionTecnica, New Object() {"sa"})
                        Me.BorraEstadoDocumento(drDocumento.Item("id_documento"), drDocumento.Item("id_expediente"), Constantes.EstadosDocumento.Baremado, New Object() {"sa"})
                        Me.BorraEstadoDocumento(drDocumento.Item("id_documento"), drDocumento.Item("id_expediente"), Constantes.EstadosDocumento.DatosEconomicosIntroducidos, New Object() {"sa"})

                        dset = New DataSet

                        ' Reads the text of incidence 518 with the second argument 2, and uses it
                        ' as the observations of the incidence inserted below.
                        dbCmd = Consultas.dbCmdSelectTextoIncidencia(518, 2)

                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dset, "IncidenciaTexto")

                        ' When no text row is found, sObservaciones keeps the value from an
                        ' earlier row, or Nothing on the first one.
                        If dset.Tables("IncidenciaTexto").Rows.Count > 0 Then sObservaciones = dset.Tables("IncidenciaTexto").Rows(0)("texto")

                        iResultado = Me.InsertarIncidenciaDocumento(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), 518, sObservaciones, "sa")

                        ' Requires an Expediente_Codigo column in the input rows in addition to
                        ' id_expediente and id_documento.
                        LogServer.SaveEventInLogFile("Retenido desde Tortafen Estudio " & drDocumento.Item("Expediente_Codigo") & "," & drDocumento.Item("id_documento"))

                    ElseIf Me.ComprobarEstados(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), Constantes.EstadosDocumento.PendienteModificacionTecnica) And Not Me.ComprobarEstados(drDocumento.Item("id_expediente"), drDocumento.Item("id_documento"), Constantes.EstadosDocumento.PendienteAprobadoTecnico) Then

                        ' The document is already held for modification and no longer pending
                        ' approval, so nothing is changed.
                        iResultado = -2

                    End If
                Else
                    iResultado = -1
                End If
            Next drDocumento
            Return iResultado
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Adds a HashProteccion column to the Archivos table of the passed dataset and fills it for
    ''' each file. Calling it twice on the same dataset, or after AnexarCVEyProteccionEstructura
    ''' with protection, fails when adding the existing column.
    ''' </summary>
    Public Sub AnexarProteccionEstructura(ByRef dSetEstructura As DataSet,
                                          ByVal sCodigoDocumento As String)


        Dim iFilas As Integer
        Dim estructura As EstructuraDocumental

        estructura = New EstructuraDocumental

        Try

            Dim cert As SolteVan.ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
            Dim sRutaCompleta As String
            cert = New SolteVan.ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
            dSetEstructura.Tables("Archivos").Columns.Add("HashProteccion")

            For iFilas = 0 To (dSetEstructura.Tables("Archivos").Rows.Count - 1)
                ' Full path is the structure base path, a backslash and the row's ruta. For
                ' example, base "D:\E" and ruta "x\a.pdf" give "D:\E\x\a.pdf".
                sRutaCompleta = estructura.DameRutaBaseEstructuraDocumental & "\" & dSetEstructura.Tables("Archivos").Rows(iFilas).Item("ruta")
                ' Digitally signed files get an empty hash. Unsigned files get the hash of the
                ' full path, a space and the document code, the same string
                ' sObtenerClaveProteccionArchivo builds when TORNERA is false.
                If cert.bArchivoFirmadoDigitalmente(sRutaCompleta) = False Then
                    dSetEstructura.Tables("Archivos").Rows(iFilas).Item("HashProteccion") = Generic.ServiceComponents.Utilities.GeneraHash(sRutaCompleta & " " & sCodigoDocumento)
                Else
                    dSetEstructura.Tables("Archivos").Rows(iFilas).Item("HashProteccion") = ""
                End If
            Next

        Catch bex As BusinessException
            LogServer.SaveErrorInLogFile(bex)
            Throw bex
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            estructura = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds CVE and FechaCVE columns, and HashProteccion when requested, then fills them per file
    ''' with a lookup that runs in the caller's transaction.
    ''' </summary>
    Public Sub AnexarCVEyProteccionEstructura(ByVal dbtrans As IDbTransaction, ByRef dSetEstructura As DataSet, ByVal bAnexarProteccion As Boolean)

        Dim iFila As DataRow
        Dim dbCmd As IDbCommand
        Dim dset As DataSet

        Try

            dSetEstructura.Tables("Archivos").Columns.Add("CVE")
            dSetEstructura.Tables("Archivos").Columns.Add("FechaCVE")

            If bAnexarProteccion Then
                dSetEstructura.Tables("Archivos").Columns.Add("HashProteccion")
            End If

            For Each iFila In dSetEstructura.Tables("Archivos").Rows

                dbCmd = ConsultasEstructuras.dbCmdSelectArchivoCVE(iFila("Id_Archivo"))

                dset = New DataSet

                dbCmd.Transaction = dbtrans

                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dset, "Archivos_Proteccion")

                ' When no CVE row exists, CVE is set to an empty string, while FechaCVE and
                ' HashProteccion stay DBNull.
                If Not dset Is Nothing AndAlso dset.Tables.Count > 0 AndAlso dset.Tables(0).Rows.Count > 0 Then
                    iFila.Item("CVE") = dset.Tables(0).Rows(0).Item("CVE")
                    iFila.Item("FechaCVE") = dset.Tables(0).Rows(0).Item("Fecha_CVE")

                    If bAnexarProteccion Then
                        ' Here the hash is the one already stored for the file, not a freshly
                        ' computed one as in AnexarProteccionEstructura.
                        iFila.Item("HashProteccion") = dset.Tables(0).Rows(0).Item("Proteccion")
                    End If
                Else
                    iFila.Item("CVE") = ""
                End If

            Next iFila
        Catch bex As BusinessException
            LogServer.SaveErrorInLogFile(bex)
            Throw bex
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Computes the protection key of a single file from its relative path and the document code.
    ''' The base path comes from EstructuraDocumental, or from the RemoteDocStructPathServer setting
    ''' when TORNERA is set. The ByRef path is not modified.
    ''' </summary>
    Public Function sObtenerClaveProteccionArchivo(ByRef sRutaArchivo As String,
                                                   ByVal sCodigoDocumento As String) As String

        Dim iFilas As Integer
        Dim estructura As EstructuraDocumental

        estructura = New EstructuraDocumental

        Try

            If Not TORNERA Then
                Return Generic.ServiceComponents.Utilities.GeneraHash(estructura.DameRutaBaseEstructuraDocumental & "\" & sRutaArchivo & " " & sCodigoDocumento)
            Else
                Return Generic.ServiceComponents.Utilities.GeneraHash(ConfigurationSettings.AppSettings.Get("RemoteDocStructPathServer") & "\" & sRutaArchivo & " " & sCodigoDocumento)
            End If

        Catch bex As BusinessException
            LogServer.SaveErrorInLogFile(bex)
            Throw bex
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            estructura = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves each row's HashProteccion as an update-or-insert inside the caller's transaction.
    ''' Column lookups by name are case-insensitive, so "hashproteccion" reads the HashProteccion
    ''' column added by the Anexar methods.
    ''' </summary>
    Private Sub GuardarProteccionEstructura(ByVal dbtrans As IDbTransaction, ByRef dSetEstructura As DataSet, ByVal oAuditValues() As Object)

        Dim iFilas As Integer
        Dim estructura As EstructuraDocumental

        estructura = New EstructuraDocumental

        Try

            Dim dbCmd As IDbCommand

            For iFilas = 0 To (dSetEstructura.Tables("Archivos").Rows.Count - 1)

                dbCmd = ConsultasEstructuras.dbCmdUpdateArchivosProteccion(dSetEstructura.Tables("Archivos").Rows(iFilas).Item("id_archivo"), dSetEstructura.Tables("Archivos").Rows(iFilas).Item("hashproteccion"), oAuditValues)
                dbCmd.Transaction = dbtrans
                ' An update affecting zero rows means the file has no protection record yet, so an
                ' insert is issued with the same values.
                If (Database.Item("DBCentral").ExecuteQuery(dbCmd) = 0) Then
                    dbCmd = ConsultasEstructuras.dbCmdInsertArchivosProteccion(dSetEstructura.Tables("Archivos").Rows(iFilas).Item("id_archivo"), dSetEstructura.Tables("Archivos").Rows(iFilas).Item("hashproteccion"), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

            Next


        Catch bex As BusinessException
            LogServer.SaveErrorInLogFile(bex)
            Throw bex
        Catch lsexc As LogSavedException
            Throw lsexc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            estructura = Nothing
        End Try

    End Sub

End Class
