' Builds the in-memory DataSets for two kinds of notice about a document: a notice to an entity
' about its outstanding minutas, and a retention notice. Both private routines follow the same
' path. They read the document row first and take its delegation, file and document ids from it.
' They then run the remaining queries, appending each result as a named table to the caller's
' DataSet, and finish with a one-row "InfoAdicional" table of computed values. If the caller
' passes a transaction, every DBCentral query joins it; otherwise the routine opens, commits and
' closes its own, and any failure surfaces as LogSavedException after being logged once.
Imports System.Data
Imports System.Configuration
Imports System.Web

Imports itextsharp.text
Imports itextsharp.text.pdf
Imports ZipForge
Imports ZipForge.ZipForge

Imports Generic
Imports Generic.Databases
Imports Generic.Resources.Tools

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Fills dSetResult for the entity notification. If the Navision query returns no minutas rows,
    ''' the whole DataSet is emptied at the end, including any tables the caller had already put in
    ''' it, so the caller receives zero tables when there is nothing to notify. dbTrans is passed
    ''' ByRef but is never reassigned here.
    ''' </summary>
    Private Sub ObtenDataSetXMLNotificacionEncargante(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer)

        Dim cmd As IDbCommand
        Dim cmdEntidadTel As IDbCommand
        Dim cmdSituacion As IDbCommand
        Dim cmdDocumento As IDbCommand
        Dim cmdDomicilioEntidad As IDbCommand
        Dim cmdColegiadosDocumento As IDbCommand
        Dim cmdConfig As IDbCommand
        Dim cmdMinutasEncargante As IDbCommand
        Dim cmdImporteMinutas As IDbCommand

        Dim cmdAvisosPendientes As IDbCommand
        Dim cmdAvisosEnviados As IDbCommand

        ' dbTransSig is set only when the caller passes no transaction. It stays Nothing
        ' otherwise, which is what the rollback guards and the Finally block rely on.
        Dim dbTransSig As IDbTransaction = Nothing
        Dim idbConnection As IDbConnection = Nothing
        Dim idDelegacion As Integer
        Dim idExpediente As Integer
        Dim idDocumento As Integer

        Dim dTableInfoAdicional As DataTable
        Dim dRowInfoAdicional As DataRow
        ' Defaults to False and becomes True only when MinutasEncargante has zero rows. It then
        ' skips every remaining query and triggers the Tables.Clear at the end.
        Dim bNoMinutas As Boolean
        ' Set right after Commit so that a later exception, for example while building
        ' InfoAdicional, does not try to roll back a transaction that is already committed.
        Dim bTransConfirmada As Boolean

        Try
            ' Commands keyed only by iObjetoUnico or the entity are built before branching so both
            ' branches share them. Commands that need the delegation, file or document id can only
            ' be built after the Documento row has been read.
            cmdDocumento = Consultas.dbCmdSelectXMLDocumento(iObjetoUnico)
            cmdColegiadosDocumento = Consultas.dbCmdSelectXMLColegiadosDocumento(iObjetoUnico)
            cmdDomicilioEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(CInt(iIdEntidad.Value), ClsDomicilio.TipoDeDomicilio.Social, -1, False)
            cmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            cmdEntidadTel = Consultas.dbCmdSelectXMLNifEntidad(CInt(iIdEntidad.Value))

            ' Pending and sent notices for this entity and this object; they are loaded last, into
            ' AvisosPendientes and AvisosEnviados, and only when minutas exist.
            cmdAvisosPendientes = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iObjetoUnico, CInt(iIdEntidad.Value), -1, -1)
            cmdAvisosEnviados = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iObjetoUnico, CInt(iIdEntidad.Value), -1, -1)

            ' Caller-transaction branch: each DBCentral command is enlisted in dbTrans, and this
            ' routine neither commits nor rolls it back, because the caller owns it.
            If Not dbTrans Is Nothing Then
                cmdDocumento.Transaction = dbTrans
                ' Documento must be loaded first because its first row supplies the ids that every
                ' later minutas and delegation query uses.
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumento, dSetResult, "Documento")

                ' Only the first Documento row is read. If no row comes back, the three ids keep
                ' their default 0 and the following queries run with 0.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    idExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    idDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                End If

                'AVISAMOS SI EXISTEN MINUTAS
                cmdMinutasEncargante = Consultas.dbCmdSelectXMLMinutasEncarganteNav(idExpediente, idDocumento, CInt(iIdEntidad.Value))
                ' Both minutas queries go to the DBCentralNavision database and are given no
                ' transaction, so they run outside dbTrans. They run before anything else is
                ' loaded because their result decides whether to continue.
                Database.Item("DBCentralNavision").GetDataSetFromQuery(cmdMinutasEncargante, dSetResult, "MinutasEncargante")

                ' The total is always loaded into ImporteMinutas, but only the row count of
                ' MinutasEncargante decides whether to continue. When there are no minutas, this
                ' table is discarded with the rest by Tables.Clear.
                cmdImporteMinutas = Consultas.dbCmdSelectXMLMinutasEncarganteImporteTotalNav(idExpediente, idDocumento, CInt(iIdEntidad.Value))
                Database.Item("DBCentralNavision").GetDataSetFromQuery(cmdImporteMinutas, dSetResult, "ImporteMinutas")

                If dSetResult.Tables("MinutasEncargante").Rows.Count = 0 Then
                    bNoMinutas = True
                End If

                ' Encargante and DireccionEncargante use the commands built from iIdEntidad. The
                ' variables cmdEntidadTel and cmdDomicilioEntidad are then rebuilt for the
                ' delegation, so these two loads must stay before that reuse.
                If Not bNoMinutas Then
                    'CARGA ENCARGANTE -------------------------------------
                    cmdEntidadTel.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Encargante")

                    ''CARGA DOMICILIO ENCARGANTE ---------------------------------
                    cmdDomicilioEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionEncargante")

                    ''CARGA COLEGIADOS -------------------------------------------
                    cmdColegiadosDocumento.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdColegiadosDocumento, dSetResult, "Colegiados")

                    ''CARGA SITUACIÓN-------------------------------------------
                    cmdSituacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdSituacion, dSetResult, "Situacion")

                    'CARGA DELEGACION---------------------------------------
                    cmdEntidadTel = Consultas.dbCmdSelectXMLNifEntidad(idDelegacion)
                    ' cmdEntidadTel now holds the same NIF query as for Encargante, but built for
                    ' idDelegacion, so the delegation's own data lands in the Delegacion table.
                    cmdEntidadTel.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Delegacion")

                    'CARGA DOMICILIO DELEGACIÓN -----------------------------
                    cmdDomicilioEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social, -1, False)
                    cmdDomicilioEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionDelegacion")

                    'CARGA TELEFONO DELEGACIÓN ------------------------------
                    cmdEntidadTel = Consultas.dbCmdSelectXMLTelefonos(idDelegacion)
                    cmdEntidadTel.Transaction = dbTrans
                    ' The same variable is reused a third time, now for the delegation's phone
                    ' numbers.
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "TelefonoDelegacion")

                    'CARGA CONFIGURACION (FIRMA Y PIE PAGINA) DELEGACIÓN -------------------------------
                    cmdConfig = Consultas.dbCmdSelectXMLConfiguracionDelegacion(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social)
                    cmdConfig.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdConfig, dSetResult, "ConfiguracionDelegacion")

                    'AVISOS PENDIENTES
                    cmdAvisosPendientes.Transaction = dbTrans
                    ' Pending and sent notices close the sequence; both commands were built before
                    ' the branch and need no id from Documento.
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdAvisosPendientes, dSetResult, "AvisosPendientes")

                    'AVISOS ENVIADOS
                    cmdAvisosEnviados.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdAvisosEnviados, dSetResult, "AvisosEnviados")
                End If
            Else

                ' No caller transaction: open one on DBCentral and keep its connection so the
                ' Finally block can close both. The queries below mirror the other branch one for
                ' one, so a change to either branch must be repeated in the other.
                dbTransSig = Database.Item("DBCentral").OpenTransaction
                idbConnection = dbTransSig.Connection
                cmdDocumento.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumento, dSetResult, "Documento")

                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    idExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    idDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                End If

                'AVISAMOS SI EXISTEN MINUTAS
                cmdMinutasEncargante = Consultas.dbCmdSelectXMLMinutasEncarganteNav(idExpediente, idDocumento, CInt(iIdEntidad.Value))
                ' As in the other branch, the Navision queries are not enlisted in dbTransSig.
                Database.Item("DBCentralNavision").GetDataSetFromQuery(cmdMinutasEncargante, dSetResult, "MinutasEncargante")

                cmdImporteMinutas = Consultas.dbCmdSelectXMLMinutasEncarganteImporteTotalNav(idExpediente, idDocumento, CInt(iIdEntidad.Value))
                Database.Item("DBCentralNavision").GetDataSetFromQuery(cmdImporteMinutas, dSetResult, "ImporteMinutas")

                If dSetResult.Tables("MinutasEncargante").Rows.Count = 0 Then
                    bNoMinutas = True
                End If

                If Not bNoMinutas Then
                    'CARGA ENCARGANTE -------------------------------------
                    cmdEntidadTel.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Encargante")

                    ''CARGA DOMICILIO ENCARGANTE ---------------------------------
                    cmdDomicilioEntidad.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionEncargante")

                    ''CARGA COLEGIADOS -------------------------------------------
                    cmdColegiadosDocumento.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdColegiadosDocumento, dSetResult, "Colegiados")

                    ''CARGA SITUACIÓN-------------------------------------------
                    cmdSituacion.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdSituacion, dSetResult, "Situacion")

                    'CARGA DELEGACION---------------------------------------
                    cmdEntidadTel = Consultas.dbCmdSelectXMLNifEntidad(idDelegacion)
                    cmdEntidadTel.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Delegacion")

                    'CARGA DOMICILIO DELEGACIÓN -----------------------------
                    cmdDomicilioEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social, -1, False)
                    cmdDomicilioEntidad.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionDelegacion")

                    'CARGA TELEFONO DELEGACIÓN ------------------------------
                    cmdEntidadTel = Consultas.dbCmdSelectXMLTelefonos(idDelegacion)
                    cmdEntidadTel.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "TelefonoDelegacion")

                    'CARGA CONFIGURACION (FIRMA Y PIE PAGINA) DELEGACIÓN -------------------------------
                    cmdConfig = Consultas.dbCmdSelectXMLConfiguracionDelegacion(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social)
                    cmdConfig.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdConfig, dSetResult, "ConfiguracionDelegacion")


                    'AVISOS PENDIENTES
                    cmdAvisosPendientes.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdAvisosPendientes, dSetResult, "AvisosPendientes")

                    'AVISOS ENVIADOS
                    cmdAvisosEnviados.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdAvisosEnviados, dSetResult, "AvisosEnviados")
                End If

                ' The commit runs even when no minutas were found. Only reads happened, so it just
                ' ends the transaction before bTransConfirmada protects it from rollback.
                dbTransSig.Commit()
                bTransConfirmada = True
            End If

            ' Runs after either branch, once all database work is done.
            If Not bNoMinutas Then
                'Rellenamos tabla informacion parametros
                dTableInfoAdicional = New DataTable("InfoAdicional")
                dTableInfoAdicional.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
                dTableInfoAdicional.Columns.Add("Fecha_Aviso_Plazo_Primero", System.Type.GetType("System.String"))
                dRowInfoAdicional = dTableInfoAdicional.NewRow

                ' The date is written as day/month/year without zero padding, so day 5 of month 3
                ' gives text starting "5/3/".
                dRowInfoAdicional("Fecha_Aviso") = Now.Day.ToString() & "/" + Now.Month.ToString() & "/" + Now.Year.ToString()
                ' The deadline is today plus the day count in the
                ' PlazoDiasPagosAvisosDevengo_Primero app setting, in the same format; for
                ' example, a setting of 15 on day 20 of a 30-day month gives day 5 of the next
                ' month. A non-numeric setting makes CInt throw, which ends in the generic Catch
                ' and is logged.
                dRowInfoAdicional("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString() & "/" + Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString() & "/" + Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString()

                dTableInfoAdicional.Rows.Add(dRowInfoAdicional)
                dSetResult.Tables.Add(dTableInfoAdicional)
            Else
                ' No minutas: every table is removed from dSetResult, including Documento and the
                ' minutas tables loaded above. AcceptChanges then leaves the empty DataSet with no
                ' pending changes.
                dSetResult.Tables.Clear()
                dSetResult.AcceptChanges()
            End If

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged after
            ' rolling back this routine's own transaction if it was not committed. The caller's
            ' dbTrans is never rolled back here.
            If Not dbTransSig Is Nothing AndAlso Not bTransConfirmada Then dbTransSig.Rollback()
            Throw ex
        Catch ex As System.Exception
            ' Any other exception is written to the log file first and replaced by a new
            ' LogSavedException. Callers therefore see a single exception type, and the original
            ' detail exists only in the log.
            If Not dbTransSig Is Nothing AndAlso Not bTransConfirmada Then dbTransSig.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every path. When the caller supplied the transaction, both dbTransSig and
            ' idbConnection are still Nothing when passed here.
            Database.Item("DBCentral").CloseTransaction(dbTransSig)
            Database.Item("DBCentral").CloseConnection(idbConnection)
            ' These lines only drop references; none of the commands is disposed.
            cmdEntidadTel = Nothing
            cmdImporteMinutas = Nothing
            cmdColegiadosDocumento = Nothing
            cmdSituacion = Nothing
            cmdDocumento = Nothing
            cmdDomicilioEntidad = Nothing
            cmdMinutasEncargante = Nothing
            cmd = Nothing
            dTableInfoAdicional = Nothing
            cmdConfig = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills dSetResult for a retention notice. It loads the document, its incidents and
    ''' observations, the entity's phones, addresses, name and faxes, the document's encargantes and
    ''' file situation, and the processing delegation's data, address, phones and configuration.
    ''' Unlike the notification, nothing here stops early: InfoAdicional is always appended,
    ''' carrying the notice date and the counts of observations and incidents.
    ''' </summary>
    Private Sub ObtenDataSetXMLRetencion(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer)
        Dim cmdDatosXMLRet As IDbCommand
        Dim cmdDatosIncidencias As IDbCommand
        Dim cmdDatosObservaciones As IDbCommand
        Dim cmdDatosTelefonos As IDbCommand
        Dim cmdDatosFaxes As IDbCommand
        Dim cmdDatosDirecciones As IDbCommand
        Dim cmdDatosNombresEntidad As IDbCommand

        Dim cmdEncargantes As IDbCommand
        Dim cmdSituacion As IDbCommand
        Dim cmdDatosDocumento As IDbCommand
        Dim dbTransSig As IDbTransaction = Nothing
        Dim idbConnection As IDbConnection = Nothing
        Dim idDelegacion As Integer
        Dim idExpediente As Integer
        Dim idDocumento As Integer
        Dim cmdDomicilioEntidad As IDbCommand
        Dim cmdEntidadTel As IDbCommand
        Dim cmdConfig As IDbCommand
        Dim cmdTitulo As IDbCommand

        Dim dTableInfoAdicional As DataTable
        Dim dRowInfoAdicional As DataRow
        Dim bTransConfirmada As Boolean

        Try
            ' Incidencias and Observaciones come from the same query, distinguished only by the
            ' ClsDocumento value passed as the second argument.
            cmdDatosXMLRet = Consultas.dbCmdSelectDatosXMLRetencion(iObjetoUnico)
            cmdDatosIncidencias = Consultas.dbCmdSelectDatosXMLIncidencias(iObjetoUnico, ClsDocumento.Incidencias)
            cmdDatosObservaciones = Consultas.dbCmdSelectDatosXMLIncidencias(iObjetoUnico, ClsDocumento.Observaciones)
            ' These four queries are keyed by the entity, not by the document, and are built once
            ' before branching.
            cmdDatosTelefonos = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            cmdDatosDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad)
            cmdDatosNombresEntidad = Consultas.dbCmdSelectDatosXMLNombreEntidad(iIdEntidad)
            cmdDatosFaxes = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
            cmdEncargantes = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            cmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)

            'Obtenemos datos documento
            If Not dbTrans Is Nothing Then
                cmdDatosXMLRet.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosXMLRet, dSetResult, "Documento")

                ' TipoDocumentoTitulo is loaded only when a Documento row exists, so that table
                ' can be absent from the result. With no row, the delegation queries below run
                ' with id 0.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    idExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    idDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")

                    'Tipo Documento titulo para avisos posteriores
                    cmdTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(idExpediente, idDocumento)
                    cmdTitulo.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdTitulo, dSetResult, "TipoDocumentoTitulo")
                End If

                'Obtenemos datos Observaciones
                cmdDatosObservaciones.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosObservaciones, dSetResult, "Observaciones")
                'Datos incidencias
                cmdDatosIncidencias.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosIncidencias, dSetResult, "Incidencias")
                'Datos telefonos
                cmdDatosTelefonos.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosTelefonos, dSetResult, "Telefonos")
                'Datos Direcciones
                cmdDatosDirecciones.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosDirecciones, dSetResult, "Direcciones")

                cmdDatosNombresEntidad.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosNombresEntidad, dSetResult, "Nombre")

                'Datos Faxes
                cmdDatosFaxes.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosFaxes, dSetResult, "Faxes")

                'Datos Encargantes
                cmdEncargantes.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEncargantes, dSetResult, "Encargantes")

                'Situaciones
                cmdSituacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSituacion, dSetResult, "Situacion")

                ' Re-reads the same id_delegacion_tramite taken above, so idDelegacion keeps its
                ' value.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")

                'Datos Delegacion
                cmdEntidadTel = Consultas.dbCmdSelectXMLNifEntidad(idDelegacion)
                cmdEntidadTel.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Delegacion")

                'Datos Domicilio delegacion
                cmdDomicilioEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social, -1, False)
                cmdDomicilioEntidad.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionDelegacion")

                'CARGA TELEFONO DELEGACIÓN ------------------------------
                cmdEntidadTel = Consultas.dbCmdSelectXMLTelefonos(idDelegacion)
                cmdEntidadTel.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "TelefonoDelegacion")

                'Datos Firma Delegacion
                cmdConfig = Consultas.dbCmdSelectXMLConfiguracionDelegacion(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social)
                cmdConfig.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdConfig, dSetResult, "ConfiguracionDelegacion")
            Else
                ' Own transaction: the same loads as the other branch, but in a different order
                ' (incidents before observations, name before phones). The tables are therefore
                ' appended in a different order depending on the branch; code below looks them up
                ' by name.
                dbTransSig = Database.Item("DBCentral").OpenTransaction
                idbConnection = dbTransSig.Connection
                cmdDatosXMLRet.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosXMLRet, dSetResult, "Documento")

                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    idExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    idDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")

                    'Tipo Documento titulo para avisos posteriores
                    cmdTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(idExpediente, idDocumento)
                    cmdTitulo.Transaction = dbTransSig
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdTitulo, dSetResult, "TipoDocumentoTitulo")
                End If

                'Datos incidencias
                cmdDatosIncidencias.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosIncidencias, dSetResult, "Incidencias")
                'Obtenemos datos Observaciones
                cmdDatosObservaciones.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosObservaciones, dSetResult, "Observaciones")
                'Datos Nombre entidad
                cmdDatosNombresEntidad.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosNombresEntidad, dSetResult, "Nombre")
                'Datos telefonos
                cmdDatosTelefonos.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosTelefonos, dSetResult, "Telefonos")
                'Datos Direcciones
                cmdDatosDirecciones.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosDirecciones, dSetResult, "Direcciones")
                'Datos Faxes
                cmdDatosFaxes.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDatosFaxes, dSetResult, "Faxes")
                'Datos Encargantes
                cmdEncargantes.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEncargantes, dSetResult, "Encargantes")
                'Obtenemos datos Delegación documento
                cmdEntidadTel = Consultas.dbCmdSelectXMLNifEntidad(idDelegacion)

                'Situaciones
                cmdSituacion.Transaction = dbTransSig
                ' The Delegacion command was already built from idDelegacion before this line.
                ' This reassignment reads the same value, so it does not alter that command while
                ' the Documento row is unchanged.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then idDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSituacion, dSetResult, "Situacion")

                'Datos Delegacion
                cmdEntidadTel.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "Delegacion")

                'Datos Domicilio delegacion
                cmdDomicilioEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social, -1, False)
                cmdDomicilioEntidad.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDomicilioEntidad, dSetResult, "DireccionDelegacion")

                'Datos Telefono Delegacion
                cmdEntidadTel = Consultas.dbCmdSelectXMLTelefonos(idDelegacion)
                cmdEntidadTel.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdEntidadTel, dSetResult, "TelefonoDelegacion")

                'Datos Firma Delegacion
                cmdConfig = Consultas.dbCmdSelectXMLConfiguracionDelegacion(idDelegacion, ClsDomicilio.TipoDeDomicilio.Social)
                cmdConfig.Transaction = dbTransSig
                Database.Item("DBCentral").GetDataSetFromQuery(cmdConfig, dSetResult, "ConfiguracionDelegacion")
                ' Commits after the last read. Everything below works only on the in-memory
                ' tables.
                dbTransSig.Commit()
                bTransConfirmada = True
            End If

            'Rellenamos tabla informacion parametros
            dTableInfoAdicional = New DataTable("InfoAdicional")
            dTableInfoAdicional.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
            dTableInfoAdicional.Columns.Add("NumeroIncidencias", System.Type.GetType("System.String"))
            dTableInfoAdicional.Columns.Add("NumeroObservaciones", System.Type.GetType("System.String"))
            dRowInfoAdicional = dTableInfoAdicional.NewRow
            ' ToShortDateString follows the current culture of the server thread, unlike the fixed
            ' day/month/year text used for the notification.
            dRowInfoAdicional("Fecha_Aviso") = Now.ToShortDateString()
            'Si no hubiese Observaciones o Incidencias en el documento, en vez de haber error de refrencia a objeto
            'le metemos un 0.
            dRowInfoAdicional("NumeroObservaciones") = 0
            ' Both counts start at 0 and are overwritten only when the table exists. The columns
            ' are String, so a count of 3 is stored as "3".
            dRowInfoAdicional("NumeroIncidencias") = 0

            If Not dSetResult.Tables("Observaciones") Is Nothing Then
                dRowInfoAdicional("NumeroObservaciones") = dSetResult.Tables("Observaciones").Rows.Count
            End If

            If Not dSetResult.Tables("Incidencias") Is Nothing Then
                dRowInfoAdicional("NumeroIncidencias") = dSetResult.Tables("Incidencias").Rows.Count
            End If

            dTableInfoAdicional.Rows.Add(dRowInfoAdicional)


            'TRATAMOS TEXTO CON HTML, LO SANITIZAMOS
            For Each dRowTexto As DataRow In dSetResult.Tables("Observaciones").Rows
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("&NBSP;", " ")
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("<P>", "#@\\@#")
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("</P>", "#@//@#")
            Next

            ' Incidencias gets the same treatment. The rows are modified in place in dSetResult,
            ' and no AcceptChanges follows, so they stay marked as modified.
            For Each dRowTexto As DataRow In dSetResult.Tables("Incidencias").Rows
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("&NBSP;", " ")
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("<P>", "#@\\@#")
                dRowTexto("texto") = dRowTexto("texto").ToString.Replace("</P>", "#@//@#")
            Next

            ' InfoAdicional is appended last, after the texts have been rewritten.
            dSetResult.Tables.Add(dTableInfoAdicional)

        Catch ex As Generic.Log.LogSavedException
            If Not dbTransSig Is Nothing AndAlso Not bTransConfirmada Then dbTransSig.Rollback()
            Throw ex
        Catch ex As System.Exception
            If Not dbTransSig Is Nothing AndAlso Not bTransConfirmada Then dbTransSig.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Closes as in the notification routine. Only cmdDatosXMLRet is disposed; the other
            ' commands are just dereferenced.
            Database.Item("DBCentral").CloseTransaction(dbTransSig)
            Database.Item("DBCentral").CloseConnection(idbConnection)
            If Not cmdDatosXMLRet Is Nothing Then cmdDatosXMLRet.Dispose()
            cmdDatosXMLRet = Nothing
            cmdEntidadTel = Nothing
            cmdDomicilioEntidad = Nothing
            cmdConfig = Nothing
        End Try
    End Sub

End Class
