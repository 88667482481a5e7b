' Builds, in one DataSet, the data for a notice that a document is ready to collect. It gathers
' the document, fees, acting professional, clients, case status, contact data, delegation details
' and notices, plus the pending economic concepts read from the Navision database. A private
' method runs the queries built by Consultas in a fixed order. The document row must come first,
' because it supplies the expediente, document and delegation ids that the later queries use.
' Entidad, Navision, Arquitecto, ConceptosEconomicos and EstructuraDocumental then add
' bank-account, direct-debit, client-type, agreement and payment tables. Every result is added to
' the caller's DataSet under a fixed table name.
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Linq
Imports itextSharp.text
Imports itextSharp.text.pdf
Imports ZipForge
Imports Generic
Imports Generic.Databases
Imports Generic.Resources
Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable

#Region " Métodos Privados "

    ''' <summary>
    ''' Fills dSetResult with named tables for the object iObjetoUnico, as seen by the entity
    ''' iIdEntidad. When dbTrans is given, the DBCentral reads run inside the caller's transaction,
    ''' and that transaction is left open for the caller to finish. Any failure is logged and
    ''' surfaces as Log.LogSavedException.
    ''' </summary>
    Private Sub ObtenDataSetXMLNotificacionPreparadoParaRetirar(ByRef dbTrans As System.Data.IDbTransaction, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer)

        ' Each command is built by Consultas and then run into a table of dSetResult whose name
        ' later code depends on, such as "Colegiado", "Conceptos" or "Documento".
        Dim dbCmdSelectViewConceptosDocumento As IDbCommand
        Dim dbCmdSelectViewConceptosTotalesDocumento As IDbCommand
        Dim dbCmdSelectDocumento As IDbCommand
        Dim dbCmdSelectDocumentoHonorarios As IDbCommand
        Dim dbCmdSelectColegiadoDocumento As IDbCommand
        Dim dbCmdSelectDomiciliosColegiado As IDbCommand
        Dim dbCmdSelectEncargantesDocumento As IDbCommand
        Dim dbCmdSelectSituacionExpediente As IDbCommand
        Dim dbCmdSelectNifEntidad As IDbCommand
        Dim dbCmdSelectDomiciliosEntidadSaliente As IDbCommand
        Dim dbCmdSelectTelefonosEntidad As IDbCommand
        Dim dbCmdSelectDatosTelefonoEntidad As IDbCommand
        Dim dbCmdSelectDatosFaxEntidad As IDbCommand
        Dim dbCmdSelectConfiguracionDelegacion As IDbCommand
        Dim dbCmdSelectAvisosPendientes As IDbCommand
        Dim dbCmdSelectAvisosEnviados As IDbCommand
        Dim dbCmdSelectProfesionalDocumento As IDbCommand

        ' This local transaction and connection start as Nothing and are not assigned in this
        ' method. They are only passed to the rollback and close calls in the error and Finally
        ' blocks.
        Dim dbTransExecuteSqlNi As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing

        ' The delegation, expediente and document ids are read from the first "Documento" row. If
        ' that query returns no rows they keep their default of 0, and the later queries still run
        ' with 0.
        Dim iIdDelegacion As Integer
        Dim dtAvisosEconomicos As DataTable
        Dim dRowAvisosEconomicos As DataRow
        Dim bConDocEliminado As Boolean
        Dim oEntidad As Entidad
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim dbCmdSelectTipoDocumentoTitulo As IDbCommand
        Dim oNavision As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim oConceptoEconomico As ConceptosEconomicos = New ConceptosEconomicos
        Dim dbCmdSelectconceptosContadoMinutas As IDbCommand
        Dim dbCmdSelectImporteMinutas As IDbCommand
        Dim oArquitecto As Arquitectos.Arquitecto
        Dim dtTiposCliente As DataTable
        Dim oEstructuraDocumental As New EstructuraDocumental
        ' Chooses between the full build of the tables and clearing dSetResult at the end.
        Dim bEsSuperhonorario As Boolean
        Dim sConceptos As String
        Dim sUrlForPago As String
        Dim bAuLabUtilizado As Boolean

        Try
            ' Commands that need only the parameters are built up front. Commands that need the
            ' expediente, document or delegation id are built after "Documento" has been read.
            dbCmdSelectDocumento = Consultas.dbCmdSelectXMLDocumento(iObjetoUnico)
            dbCmdSelectDocumentoHonorarios = Consultas.dbCmdSelectXMLDocumentoHonorarios(iObjetoUnico)
            dbCmdSelectColegiadoDocumento = Consultas.dbCmdSelectXMLColegiadoDocumento(iObjetoUnico, iIdEntidad.Value)
            dbCmdSelectProfesionalDocumento = Consultas.dbCmdSelectXMLProfesionalDocumento(iObjetoUnico, iIdEntidad.Value)
            dbCmdSelectEncargantesDocumento = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            dbCmdSelectSituacionExpediente = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            dbCmdSelectDatosTelefonoEntidad = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            dbCmdSelectDatosFaxEntidad = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
            dbCmdSelectDomiciliosColegiado = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidad.Value, Constantes.iTiposDeDomicilio.DomicilioNotificacion, -1, False)
            dbCmdSelectAvisosPendientes = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iObjetoUnico, iIdEntidad.Value, -1, -1)
            dbCmdSelectAvisosEnviados = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iObjetoUnico, iIdEntidad.Value, -1, -1)

            ' Both branches run the same queries in the same order and differ only in the
            ' transaction attached to each DBCentral command. Any change to one branch must be
            ' copied to the other.
            If dbTrans IsNot Nothing Then
                dbCmdSelectDocumento.Transaction = dbTrans
                ' "Documento" must be loaded first, because the ids read from its first row feed
                ' every query that follows.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResult, "Documento")
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite")
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0)("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0)("id_documento")

                    ' The document type and title are looked up only when a document row exists,
                    ' so "TipoDocumentoTitulo" is missing from the result when it does not.
                    dbCmdSelectTipoDocumentoTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(iIdExpediente, iIdDocumento)
                    dbCmdSelectTipoDocumentoTitulo.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoDocumentoTitulo, dSetResult, "TipoDocumentoTitulo")
                End If

                ' The four economic queries go to the DBCentralNavision database and get no
                ' transaction attached in either branch. They run even when no document row was
                ' found, using ids of 0.
                dbCmdSelectViewConceptosDocumento = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoNav(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectViewConceptosDocumento, dSetResult, "Conceptos")

                dbCmdSelectViewConceptosTotalesDocumento = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotalNav(iIdExpediente, iIdDocumento, iIdEntidad.Value, "A")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectViewConceptosTotalesDocumento, dSetResult, "ConceptosTotal")

                dbCmdSelectconceptosContadoMinutas = Consultas.dbCmdSelectXMLMinutasColegiado(iIdExpediente, iIdDocumento, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectconceptosContadoMinutas, dSetResult, "Minutas")

                dbCmdSelectImporteMinutas = Consultas.dbCmdSelectXMLMinutasColegiadoImporteTotal(iIdExpediente, iIdDocumento, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectImporteMinutas, dSetResult, "ImporteMinutas")

                If Not bEsSuperhonorario Then
                    dbCmdSelectDocumentoHonorarios.Transaction = dbTrans
                    ' Honorarios and the other person and delegation tables are loaded only on the
                    ' full-build path.
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoHonorarios, dSetResult, "Honorarios")

                    dbCmdSelectColegiadoDocumento.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiadoDocumento, dSetResult, "Colegiado")
                    ' The transaction is attached to the colegiado-address command here, but that
                    ' command runs only after the fallback check below.
                    dbCmdSelectDomiciliosColegiado.Transaction = dbTrans

                    'sin colegiado que actue: en él viene el idfirmante y por tanto pillo características del firmante
                    If dSetResult.Tables("Colegiado").Rows.Count = 0 Then
                        ' bConDocEliminado records that the professional query was used instead of
                        ' the colegiado query. Later it sets the client type to Firmante and keeps
                        ' the direct-debit lookup from using a colegiado id.
                        bConDocEliminado = True
                        ' The empty table is removed so that the professional query fills a new
                        ' table under the same "Colegiado" name, and later code reads that name
                        ' without knowing which query filled it.
                        dSetResult.Tables.Remove("Colegiado")
                        dbCmdSelectProfesionalDocumento.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectProfesionalDocumento, dSetResult, "Colegiado")
                    End If
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDomiciliosColegiado, dSetResult, "DireccionColegiado")
                    dbCmdSelectEncargantesDocumento.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantesDocumento, dSetResult, "Encargantes")
                    dbCmdSelectSituacionExpediente.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacionExpediente, dSetResult, "Situacion")
                    dbCmdSelectDatosTelefonoEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatosTelefonoEntidad, dSetResult, "Telefonos")
                    dbCmdSelectDatosFaxEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatosFaxEntidad, dSetResult, "Faxes")

                    ' The queries for the delegation's NIF, address, phones and economic-module
                    ' settings all key on iIdDelegacion, taken from the document row.
                    dbCmdSelectNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                    dbCmdSelectNifEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectNifEntidad, dSetResult, "Delegacion")

                    dbCmdSelectDomiciliosEntidadSaliente = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, Constantes.iTiposDeDomicilio.DomicilioNotificacion, -1, False)
                    dbCmdSelectDomiciliosEntidadSaliente.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDomiciliosEntidadSaliente, dSetResult, "DireccionDelegacion")

                    dbCmdSelectTelefonosEntidad = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                    dbCmdSelectTelefonosEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosEntidad, dSetResult, "TelefonoDelegacion")

                    dbCmdSelectConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, Constantes.iTiposModulos.Economico)
                    dbCmdSelectConfiguracionDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                    ' The pending and sent notices for this object and entity are loaded last,
                    ' each into its own table.
                    dbCmdSelectAvisosPendientes.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosPendientes, dSetResult, "AvisosPendientes")

                    dbCmdSelectAvisosEnviados.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosEnviados, dSetResult, "AvisosEnviados")

                End If

            Else
                ' Here the commands get dbTransExecuteSqlNi, which is Nothing in this method, so
                ' the reads are not tied to any caller transaction.
                dbCmdSelectDocumento.Transaction = dbTransExecuteSqlNi
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResult, "Documento")
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite")
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0)("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0)("id_documento")

                    dbCmdSelectTipoDocumentoTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(iIdExpediente, iIdDocumento)
                    dbCmdSelectTipoDocumentoTitulo.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoDocumentoTitulo, dSetResult, "TipoDocumentoTitulo")
                End If

                dbCmdSelectViewConceptosDocumento = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoNav(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectViewConceptosDocumento, dSetResult, "Conceptos")

                dbCmdSelectViewConceptosTotalesDocumento = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotalNav(iIdExpediente, iIdDocumento, iIdEntidad.Value, "A")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectViewConceptosTotalesDocumento, dSetResult, "ConceptosTotal")

                dbCmdSelectconceptosContadoMinutas = Consultas.dbCmdSelectXMLMinutasColegiado(iIdExpediente, iIdDocumento, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectconceptosContadoMinutas, dSetResult, "Minutas")

                dbCmdSelectImporteMinutas = Consultas.dbCmdSelectXMLMinutasColegiadoImporteTotal(iIdExpediente, iIdDocumento, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectImporteMinutas, dSetResult, "ImporteMinutas")

                If Not bEsSuperhonorario Then
                    dbCmdSelectDocumentoHonorarios.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoHonorarios, dSetResult, "Honorarios")
                    dbCmdSelectColegiadoDocumento.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiadoDocumento, dSetResult, "Colegiado")
                    dbCmdSelectDomiciliosColegiado.Transaction = dbTransExecuteSqlNi

                    'sin colegiado que actue: en él viene el idfirmante y por tanto pillo características del firmante
                    If dSetResult.Tables("Colegiado").Rows.Count = 0 Then
                        bConDocEliminado = True
                        dSetResult.Tables.Remove("Colegiado")
                        dbCmdSelectProfesionalDocumento.Transaction = dbTransExecuteSqlNi
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectProfesionalDocumento, dSetResult, "Colegiado")
                    End If
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDomiciliosColegiado, dSetResult, "DireccionColegiado")
                    dbCmdSelectEncargantesDocumento.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantesDocumento, dSetResult, "Encargantes")
                    dbCmdSelectSituacionExpediente.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacionExpediente, dSetResult, "Situacion")
                    dbCmdSelectDatosTelefonoEntidad.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatosTelefonoEntidad, dSetResult, "Telefonos")
                    dbCmdSelectDatosFaxEntidad.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatosFaxEntidad, dSetResult, "Faxes")

                    If dSetResult.Tables("Documento").Rows.Count > 0 Then iIdDelegacion = dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite")

                    dbCmdSelectNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                    dbCmdSelectNifEntidad.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectNifEntidad, dSetResult, "Delegacion")

                    dbCmdSelectDomiciliosEntidadSaliente = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, Constantes.iTiposDeDomicilio.DomicilioNotificacion, -1, False)
                    dbCmdSelectDomiciliosEntidadSaliente.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDomiciliosEntidadSaliente, dSetResult, "DireccionDelegacion")

                    dbCmdSelectTelefonosEntidad = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                    dbCmdSelectTelefonosEntidad.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosEntidad, dSetResult, "TelefonoDelegacion")

                    dbCmdSelectConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, Constantes.iTiposModulos.Economico)
                    dbCmdSelectConfiguracionDelegacion.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                    dbCmdSelectAvisosPendientes.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosPendientes, dSetResult, "AvisosPendientes")

                    dbCmdSelectAvisosEnviados.Transaction = dbTransExecuteSqlNi
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosEnviados, dSetResult, "AvisosEnviados")

                End If

            End If

            oEntidad = New Entidad
            ' Copy is needed because a DataTable that already belongs to the DataSet returned by
            ' dSetGetCuentaBancariaEntidad cannot be added to a second DataSet without an
            ' ArgumentException.
            dSetResult.Tables.Add(oEntidad.dSetGetCuentaBancariaEntidad(iIdEntidad.Value, ComponentesDeServidor.Constantes.iTiposPagos.PagosColegios, CType(-1, ComponentesDeServidor.Constantes.iTiposCanalesEconomicos), iIdDelegacion).Tables("CuentaBancaria").Copy)

            If Not bEsSuperhonorario Then

                ' The direct-debit, client-type, agreement and payment-info tables below are built
                ' only on the full-build path.
                oNavision = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                'miro si es domiciliado o no (sobre pagador/cliente en este caso) y lo registro estableciendo el nif del 
                'que se adhirió, cosa que se hace en el siguiente método y desde la web
                oArquitecto = New Arquitectos.Arquitecto

                ' TiposCliente holds a single row with one Byte column, which gives the payer type
                ' for the notice.
                dtTiposCliente = New DataTable("TiposCliente")
                dtTiposCliente.Columns.Add("IdEstatus", Type.GetType("System.Byte"))

                'para el tipo de pagador: los arquitectos son 0, los técnicos 1 y el resto 2
                If dSetResult.Tables("Colegiado").Rows.Count > 0 And Not bConDocEliminado Then
                    ' When an acting colegiado was found, the direct-debit request and the current
                    ' qualification type both come from that colegiado's id.
                    dSetResult.Tables.Add(oNavision.dTableSolicitaDomiciliacion(dSetResult.Tables("Colegiado").Rows(0)("id_colegiado")).Copy)
                    dtTiposCliente.Rows.Add(oArquitecto.DameTipoHabilitadoVigente(CInt(dSetResult.Tables("Colegiado").Rows(0)("id_colegiado"))))
                Else
                    ' With no acting colegiado, the direct-debit table is requested for id -1 and
                    ' one row of zeros is added, so the table is never empty in the result.
                    dSetResult.Tables.Add(oNavision.dTableSolicitaDomiciliacion(-1).Copy)
                    dSetResult.Tables("SolicitaDomiciliacion").Rows.Add(0, 0)
                    'si se ha eliminado el colegiado el pagador será el encargante=2 o el que ha firmado=3
                    If bConDocEliminado Then
                        dtTiposCliente.Rows.Add(ComponentesDeServidor.Constantes.TiposClientesParaAvisosEconomicos.Firmante)
                    Else
                        dtTiposCliente.Rows.Add(ComponentesDeServidor.Constantes.TiposClientesParaAvisosEconomicos.Encargante) '2
                    End If

                End If
                ' The table is copied into the result. The local dtTiposCliente is set to Nothing
                ' in Finally.
                dSetResult.Tables.Add(dtTiposCliente.Copy)

                ' InfoAdicional holds one row with string columns for the notice date, the first
                ' payment deadline, the payment flags, the payment URL and whether transfer is
                ' allowed.
                dtAvisosEconomicos = New DataTable("InfoAdicional")
                dtAvisosEconomicos.Columns.Add("Fecha_Aviso", Type.GetType("System.String"))
                dtAvisosEconomicos.Columns.Add("Fecha_Aviso_Plazo_Primero", Type.GetType("System.String"))
                dtAvisosEconomicos.Columns.Add("Pago_Contado", Type.GetType("System.String"))
                dtAvisosEconomicos.Columns.Add("Cobro_Aplazado", Type.GetType("System.String"))
                dtAvisosEconomicos.Columns.Add("Url", Type.GetType("System.String"))
                dtAvisosEconomicos.Columns.Add("Permitir_Transferencia", Type.GetType("System.String"))

                'para ver si se le carga la opción de concesión de convenio o no, dependiendo de la modalide de presentación del doc.
                If DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "modalidad_presentacion") Is Nothing Then bAuLabUtilizado = True

                ' ConvenioAdministracion gets one row. The first value is "1" only when the
                ' document has no modalidad_presentacion and
                ' bCompruebaDocumentoConvenioAdministracion is true for the expediente.
                ' "Autorizado" is "1" when EstructuraDocumental allows download of the document.
                dSetResult.Tables.Add(New DataTable("ConvenioAdministracion"))
                dSetResult.Tables("ConvenioAdministracion").Columns.Add("ConvenioAdministracion")
                dSetResult.Tables("ConvenioAdministracion").Columns.Add("Autorizado")
                dSetResult.Tables("ConvenioAdministracion").Rows.Add(IIf(bAuLabUtilizado AndAlso bCompruebaDocumentoConvenioAdministracion(iIdExpediente), "1", "0"), IIf(oEstructuraDocumental.bDocumentoDescargaAutorizada(iIdExpediente, iIdDocumento), "1", "0"))

                dRowAvisosEconomicos = dtAvisosEconomicos.NewRow

                ' Dates are written as day/month/year with no zero padding, so day 5 of month 3 is
                ' written as 5/3 followed by the year.
                dRowAvisosEconomicos("Fecha_Aviso") = Now.Day.ToString & "/" & Now.Month.ToString & "/" & Now.Year.ToString
                ' The first deadline adds PlazoDiasPagosAvisosDevengo_Primero days to today, so a
                ' setting of 15 gives a date 15 days ahead. A missing or non-numeric setting makes
                ' CInt throw, which ends in LogSavedException.
                dRowAvisosEconomicos("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString
                ' Both flags are "1" or "0" and are checked against the NIF of the notified
                ' entity, not the payer chosen above.
                dRowAvisosEconomicos("Pago_Contado") = IIf(oNavision.bCompruebaEntidadConPagoContado(oEntidad.GetNifDeEntidad(iIdEntidad.Value)), "1", "0")
                dRowAvisosEconomicos("Cobro_Aplazado") = IIf(oNavision.bCompruebaEntidadConCobroAplazado(oEntidad.GetNifDeEntidad(iIdEntidad.Value)), "1", "0")
                ' Transfer is off by default. It is changed only when there are concepts to pay.
                dRowAvisosEconomicos("Permitir_Transferencia") = 0

                'concatenamos los conceptos del aviso documental
                sConceptos = ""
                ' The value in column index 2 of each concept row is joined with commas. Rows with
                ' values A, B and C give "A,B,C" once the trailing comma is removed below.
                For Each dRowConceptos As DataRow In dSetResult.Tables("conceptos").Rows
                    sConceptos = sConceptos & dRowConceptos(2).ToString & ","
                Next
                'le quitamos la última coma
                If sConceptos <> "" Then
                    ' This runs only when at least one concept was added, because on an empty
                    ' string Substring(0, -1) would throw.
                    sConceptos = sConceptos.Substring(0, sConceptos.Length - 1)
                End If

                'generamos la url para el pago solamente si hay conceptos en el aviso
                If sConceptos <> "" Then
                    ' The payment URL and the transfer check are set only when concepts exist.
                    ' With no concepts, Url stays DBNull in the row.
                    oConceptoEconomico = New ConceptosEconomicos()
                    sUrlForPago = oConceptoEconomico.daUrlPagoConceptos(sConceptos, iIdEntidad.Value)
                    dRowAvisosEconomicos("Url") = sUrlForPago
                    dRowAvisosEconomicos("Permitir_Transferencia") = oConceptoEconomico.ComprobarSiTransferenciaPermitida(dSetResult.Tables("conceptos"))
                End If

                ' The row is added to its own table first. The table is then added directly to the
                ' result without Copy, because it was created here and belongs to no other
                ' DataSet.
                dtAvisosEconomicos.Rows.Add(dRowAvisosEconomicos)

                dSetResult.Tables.Add(dtAvisosEconomicos)

            Else
                ' On the other path, everything gathered so far, including the bank-account table,
                ' is removed and the empty DataSet is marked unchanged.
                dSetResult.Tables.Clear()
                dSetResult.AcceptChanges()
            End If

        Catch ex As Log.LogSavedException
            ' An exception that is already logged is passed on as it is, so it is not logged
            ' twice.
            If Not dbTransExecuteSqlNi Is Nothing Then
                dbTransExecuteSqlNi.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not dbTransExecuteSqlNi Is Nothing Then
                dbTransExecuteSqlNi.Rollback()
            End If
            ' Any other exception is written to the server log, and the caller receives a new
            ' LogSavedException in its place.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Only the method's own transaction and connection are closed. The caller's dbTrans is
            ' never committed, rolled back or closed here.
            Database.Item("DBCentral").CloseTransaction(dbTransExecuteSqlNi)
            Database.Item("DBCentral").CloseConnection(dbConn)

            ' Releases the command, helper and table references held by locals once the method
            ' ends.
            dbCmdSelectEncargantesDocumento = Nothing
            dbCmdSelectViewConceptosDocumento = Nothing
            dbCmdSelectViewConceptosTotalesDocumento = Nothing
            dbCmdSelectDocumento = Nothing
            dbCmdSelectColegiadoDocumento = Nothing
            dbCmdSelectSituacionExpediente = Nothing
            dbCmdSelectNifEntidad = Nothing
            dbCmdSelectDomiciliosEntidadSaliente = Nothing
            dbCmdSelectTelefonosEntidad = Nothing
            oArquitecto = Nothing
            dtTiposCliente = Nothing
        End Try

    End Sub

#End Region

End Class
