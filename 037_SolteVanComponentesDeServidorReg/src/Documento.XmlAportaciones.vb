' Fills a caller-supplied DataSet with the tables needed to build an economic notice for one
' document and one entity: the document row and its type, economic concepts and their total, fees,
' the professional, commissioning parties, case status, contact data, the processing delegation's
' data and configuration, pending and sent notices, and a copy count. The Documento row is read
' first because its case, document and delegation ids feed almost every later query. After the
' queries, computed tables (InfoAdicional, the direct-debit table, TiposCliente,
' ConvenioAdministracion) are added from the Navision, ConceptosEconomicos, Arquitecto and
' EstructuraDocumental helpers. Any failure is logged once and surfaces as LogSavedException.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports Generic.Reports
Imports System.io
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ZipForge
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Excepciones
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Obtener Procesos - Operaciones "

#Region " AvisosEconomicos "
    ''' <summary>
    ''' Each result lands in dSetResult under a fixed table name such as "Documento", "Conceptos",
    ''' "Colegiado" or "NumeroCopias", and later steps in this method look tables up by those names,
    ''' so renaming one means updating every lookup. iObjetoUnico selects the document and
    ''' iIdEntidad the entity the notice is for. When dbTrans is supplied it is attached to the
    ''' DBCentral commands, so those reads run inside the caller's transaction.
    ''' </summary>
    Private Sub ObtenDataSetXMLNotificacionAportaciones(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer)
        Dim dbCmdSelectConceptos As IDbCommand
        Dim dbCmdSelectConceptosTotal As IDbCommand
        Dim dbCmdSelectDocumento As IDbCommand
        Dim dbCmdSelectDocumentoHonorarios As IDbCommand
        Dim dbCmdSelectDocumentoColegiado As IDbCommand
        Dim dbCmdSelectDocumentoProfesional As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectSituacion As IDbCommand
        Dim dbCmdSelectDelegacion As IDbCommand
        Dim dbCmdSelectDelegacionDomicilio As IDbCommand
        Dim dbCmdSelectTelefonosEntidad As IDbCommand
        Dim dbCmdSelectFaxesEntidad As IDbCommand
        Dim dbCmdSelectTelefonosDelegacion As IDbCommand
        Dim dbCmdSelectAvisosPendientesEntidad As IDbCommand
        Dim dbCmdSelectAvisosEnviadosEntidad As IDbCommand
        Dim dbCmdSelectDireccionColegiadoEntidad As IDbCommand
        Dim dbCmdSelectDocumentoNumeroCopias As IDbCommand
        Dim dbCmdSelectConfiguracionDelegacion As IDbCommand
        Dim dbCmdSelectDocumentoTipoDocumento As IDbCommand
        Dim dTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Dim iIdDelegacionTramite As Integer
        Dim dTable As DataTable
        Dim dRowAviso As DataRow
        Dim dRow As DataRow
        Dim bNoHayConceptos As Boolean
        Dim oEntidad As Entidad
        Dim oEstructuraDocumental As EstructuraDocumental
        Dim iIdExpeProc As Integer
        Dim iIdDocumentoProc As Integer
        Dim bPagoContado As Byte
        Dim oNavision As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim oConceptoEconomico As ConceptosEconomicos
        Dim oArquitecto As Arquitecto
        Dim dtClientes As DataTable
        Dim bEsColegiado As Boolean
        Dim sIdConcepto As String
        Dim sUrlConceptos As String
        Dim dbCmdSelectTipoDocumentoTitulo As IDbCommand

        Try
            ' Commands that need only the method arguments are built up front; those that need the
            ' case, document or delegation id are built later, once the Documento row has supplied
            ' those ids.
            dbCmdSelectDocumento = Consultas.dbCmdSelectXMLDocumento(iObjetoUnico)
            dbCmdSelectDocumentoHonorarios = Consultas.dbCmdSelectXMLDocumentoHonorarios(iObjetoUnico)
            dbCmdSelectDocumentoColegiado = Consultas.dbCmdSelectXMLColegiadoDocumento(iObjetoUnico, iIdEntidad.Value)
            dbCmdSelectDocumentoProfesional = Consultas.dbCmdSelectXMLProfesionalDocumento(iObjetoUnico, iIdEntidad.Value)
            dbCmdSelectEncargantes = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            dbCmdSelectSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            dbCmdSelectTelefonosEntidad = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            dbCmdSelectFaxesEntidad = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
            ' The same builder with the same fixed arguments is used later for the delegation's
            ' address, so the entity and delegation address tables have the same shape.
            dbCmdSelectDireccionColegiadoEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidad.Value, 2, -1, False)
            dbCmdSelectAvisosPendientesEntidad = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iObjetoUnico, iIdEntidad.Value, -1, -1)
            dbCmdSelectAvisosEnviadosEntidad = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iObjetoUnico, iIdEntidad.Value, -1, -1)

            ' Caller-transaction branch: every DBCentral command below gets dbTrans before it
            ' runs.
            If Not dbTrans Is Nothing Then
                dbCmdSelectDocumento.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResult, "Documento")
                ' When no document row is found, the three ids keep their default of 0 and the
                ' later queries still run with them. For example, the concepts query is then built
                ' with case 0 and document 0 for the given entity.
                If (dSetResult.Tables("Documento").Rows.Count > 0) Then
                    ' Item returns Object and the value is converted implicitly to Integer, so a
                    ' DBNull in any of these three columns throws; the catch below logs that
                    ' error.
                    iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    iIdExpeProc = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumentoProc = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                    dbCmdSelectTipoDocumentoTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(iIdExpeProc, iIdDocumentoProc)
                    dbCmdSelectTipoDocumentoTitulo.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoDocumentoTitulo, dSetResult, "TipoDocumentoTitulo")
                End If
                ' Concepts and their total come from the separate DBCentralNavision database, so
                ' no transaction is attached to these two commands and they run outside the
                ' caller's transaction.
                dbCmdSelectConceptos = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoNav(iIdExpeProc, iIdDocumentoProc, iIdEntidad.Value)
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectConceptos, dSetResult, "Conceptos")
                dbCmdSelectConceptosTotal = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotalNav(iIdExpeProc, iIdDocumentoProc, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectConceptosTotal, dSetResult, "ConceptosTotal")
                If Not bNoHayConceptos Then
                    dbCmdSelectDocumentoHonorarios.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoHonorarios, dSetResult, "Honorarios")
                    dbCmdSelectDocumentoColegiado.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoColegiado, dSetResult, "Colegiado")
                    ' If the collegiate query returns no row for this entity, the empty
                    ' "Colegiado" table is dropped and the professional query fills a table with
                    ' the same name, so later code can always read "Colegiado". bEsColegiado
                    ' records that this fallback ran, and it later decides the client type.
                    If dSetResult.Tables("Colegiado").Rows.Count = 0 Then
                        bEsColegiado = True
                        dSetResult.Tables.Remove("Colegiado")
                        dbCmdSelectDocumentoProfesional.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoProfesional, dSetResult, "Colegiado")
                    End If
                    ' Contact and case data for the entity: its address, the commissioning
                    ' parties, the case status, phones and faxes, each in its own table.
                    dbCmdSelectDireccionColegiadoEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDireccionColegiadoEntidad, dSetResult, "DireccionColegiado")
                    dbCmdSelectEncargantes.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSetResult, "Encargantes")
                    dbCmdSelectSituacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacion, dSetResult, "Situacion")
                    dbCmdSelectTelefonosEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosEntidad, dSetResult, "Telefonos")
                    dbCmdSelectFaxesEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFaxesEntidad, dSetResult, "Faxes")


                    ' The delegation queries use the delegation id taken from the Documento row,
                    ' so the notice shows the issuing delegation's tax id, address, phone and
                    ' configuration.
                    dbCmdSelectDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
                    dbCmdSelectDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegacion, dSetResult, "Delegacion")
                    dbCmdSelectDelegacionDomicilio = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, 2, -1, False)
                    dbCmdSelectDelegacionDomicilio.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegacionDomicilio, dSetResult, "DireccionDelegacion")
                    dbCmdSelectTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
                    dbCmdSelectTelefonosDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                    dbCmdSelectConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, 2)
                    dbCmdSelectConfiguracionDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                    ' Pending and sent notices for this document and entity are both loaded; the
                    ' two -1 arguments are passed unchanged to the query builders.
                    dbCmdSelectAvisosPendientesEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosPendientesEntidad, dSetResult, "AvisosPendientes")
                    dbCmdSelectAvisosEnviadosEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosEnviadosEntidad, dSetResult, "AvisosEnviados")
                    ' A document attribute is read as the number of copies, using the case and
                    ' document ids from the Documento row.
                    dbCmdSelectDocumentoNumeroCopias = Consultas.dbCmdSelectValorAtributoDocumento("2", iIdDocumentoProc, iIdExpeProc)
                    dbCmdSelectDocumentoNumeroCopias.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoNumeroCopias, dSetResult, "NumeroCopias")
                    ' Makes sure "NumeroCopias" always has a first row with a usable value. An
                    ' empty Valor becomes "0". With no rows, a row holding "0" is added, which
                    ' relies on the table's first column being Valor.
                    If (dSetResult.Tables("NumeroCopias").Rows.Count > 0) Then
                        If (dSetResult.Tables("NumeroCopias").Rows(0).Item("Valor") = "") Then
                            dSetResult.Tables("NumeroCopias").Rows(0).Item("Valor") = "0"
                        End If
                    Else
                        dSetResult.Tables("NumeroCopias").Rows.Add(New Object() {"0"})
                    End If
                    ' Separate from "TipoDocumentoTitulo" read earlier; both come from the same
                    ' case and document ids but use different query builders.
                    dbCmdSelectDocumentoTipoDocumento = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpeProc, iIdDocumentoProc)
                    dbCmdSelectDocumentoTipoDocumento.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoTipoDocumento, dSetResult, "TipoDocumento")

                End If
            Else
                ' No-caller-transaction branch: it runs the same query sequence step by step, so
                ' any change to a query, argument or table name must be repeated in both branches
                ' to keep the DataSet shape the same.
                dbCmdSelectDocumento.Transaction = dTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResult, "Documento")
                If (dSetResult.Tables("Documento").Rows.Count > 0) Then
                    iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    iIdExpeProc = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumentoProc = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                    dbCmdSelectTipoDocumentoTitulo = Consultas.dbCmdSelectDocumentoTipoDocumentoParaAvisos(iIdExpeProc, iIdDocumentoProc)
                    dbCmdSelectTipoDocumentoTitulo.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoDocumentoTitulo, dSetResult, "TipoDocumentoTitulo")
                End If
                dbCmdSelectConceptos = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoNav(iIdExpeProc, iIdDocumentoProc, iIdEntidad.Value)
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectConceptos, dSetResult, "Conceptos")
                dbCmdSelectConceptosTotal = Consultas.dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotalNav(iIdExpeProc, iIdDocumentoProc, iIdEntidad.Value, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectConceptosTotal, dSetResult, "ConceptosTotal")
                If Not bNoHayConceptos Then
                    dbCmdSelectDocumentoHonorarios.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoHonorarios, dSetResult, "Honorarios")
                    dbCmdSelectDocumentoColegiado.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoColegiado, dSetResult, "Colegiado")
                    If dSetResult.Tables("Colegiado").Rows.Count = 0 Then
                        bEsColegiado = True
                        dSetResult.Tables.Remove("Colegiado")
                        dbCmdSelectDocumentoProfesional.Transaction = dTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoProfesional, dSetResult, "Colegiado")
                    End If
                    dbCmdSelectDireccionColegiadoEntidad.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDireccionColegiadoEntidad, dSetResult, "DireccionColegiado")
                    dbCmdSelectEncargantes.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSetResult, "Encargantes")
                    dbCmdSelectSituacion.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacion, dSetResult, "Situacion")
                    dbCmdSelectTelefonosEntidad.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosEntidad, dSetResult, "Telefonos")
                    dbCmdSelectFaxesEntidad.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFaxesEntidad, dSetResult, "Faxes")

                    ' The delegation id is read again from the Documento row. It is the same value
                    ' read when the document was loaded, and 0 when there is no row.
                    If dSetResult.Tables("Documento").Rows.Count > 0 Then
                        iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    End If

                    dbCmdSelectDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
                    dbCmdSelectDelegacion.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegacion, dSetResult, "Delegacion")
                    dbCmdSelectDelegacionDomicilio = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, 2, -1, False)
                    dbCmdSelectDelegacionDomicilio.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegacionDomicilio, dSetResult, "DireccionDelegacion")
                    dbCmdSelectTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
                    dbCmdSelectTelefonosDelegacion.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                    dbCmdSelectConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, 2)
                    dbCmdSelectConfiguracionDelegacion.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                    dbCmdSelectAvisosPendientesEntidad.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosPendientesEntidad, dSetResult, "AvisosPendientes")
                    dbCmdSelectAvisosEnviadosEntidad.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAvisosEnviadosEntidad, dSetResult, "AvisosEnviados")
                    dbCmdSelectDocumentoNumeroCopias = Consultas.dbCmdSelectValorAtributoDocumento("2", iIdDocumentoProc, iIdExpeProc)
                    dbCmdSelectDocumentoNumeroCopias.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoNumeroCopias, dSetResult, "NumeroCopias")
                    If (dSetResult.Tables("NumeroCopias").Rows.Count > 0) Then
                        If (dSetResult.Tables("NumeroCopias").Rows(0).Item("Valor") = "") Then
                            dSetResult.Tables("NumeroCopias").Rows(0).Item("Valor") = "0"
                        End If
                    Else
                        dSetResult.Tables("NumeroCopias").Rows.Add(New Object() {"0"})
                    End If
                    dbCmdSelectDocumentoTipoDocumento = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpeProc, iIdDocumentoProc)
                    dbCmdSelectDocumentoTipoDocumento.Transaction = dTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoTipoDocumento, dSetResult, "TipoDocumento")
                End If
            End If
            ' From here on the tables are computed rather than queried, and they depend on
            ' "Conceptos" and "Colegiado" already being in the DataSet.
            If Not bNoHayConceptos Then
                ' InfoAdicional holds a single row of string columns: notice date, first payment
                ' deadline, cash-payment and deferred-collection flags, payment URL and whether
                ' bank transfer is allowed.
                dTable = New DataTable("InfoAdicional")
                dTable.Columns.Add("Fecha_Aviso", Type.GetType("System.String"))
                dTable.Columns.Add("Fecha_Aviso_Plazo_Primero", Type.GetType("System.String"))
                dTable.Columns.Add("Pago_Contado", Type.GetType("System.String"))
                dTable.Columns.Add("Cobro_Aplazado", Type.GetType("System.String"))
                dTable.Columns.Add("Url", Type.GetType("System.String"))
                dTable.Columns.Add("Permitir_Transferencia", Type.GetType("System.String"))
                dRowAviso = dTable.NewRow()
                ' Day, month and year are joined without zero padding, so day 5 of month 3 gives
                ' "5/3/" followed by the four-digit year.
                dRowAviso("Fecha_Aviso") = Now.Day.ToString() & "/" & Now.Month.ToString() & "/" & Now.Year.ToString() 'cuando (fecha 0 dias)
                ' The deadline is today plus the number of days in the
                ' PlazoDiasPagosAvisosDevengo_Primero app setting, formatted the same way as the
                ' notice date. With a setting of 30, day 20 of a 30-day month gives day 20 of the
                ' next month. CInt throws if the setting is missing or not numeric.
                dRowAviso("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString() & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString() & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString()

                oNavision = New Navision
                'Pagos al contado y en efectivo
                oEntidad = New Entidad
                oArquitecto = New Arquitecto
                ' Both flags are found by looking up the entity's tax id and asking oNavision.
                ' They are stored as "1" or "0" strings, because every InfoAdicional column is a
                ' string.
                dRowAviso("Pago_Contado") = IIf(oNavision.bCompruebaEntidadConPagoContado(oEntidad.GetNifDeEntidad(iIdEntidad.Value)), "1", "0")
                'Cobro aplazado
                dRowAviso("Cobro_Aplazado") = IIf(oNavision.bCompruebaEntidadConCobroAplazado(oEntidad.GetNifDeEntidad(iIdEntidad.Value)), "1", "0")
                ' Transfer defaults to "0" and stays that way when there are no concepts to check.
                dRowAviso("Permitir_Transferencia") = "0"

                ' Builds a comma-separated list from the third column of each concept row. Rows
                ' with 12 and 15 give "12,15," and the trailing comma is then removed, leaving
                ' "12,15". Looking up "conceptos" in lower case still finds "Conceptos", because
                ' DataSet table lookup ignores case when only one name matches.
                sIdConcepto = ""
                For Each dRow In dSetResult.Tables("conceptos").Rows
                    sIdConcepto = sIdConcepto & dRow.Item(2).ToString & ","
                Next
                If sIdConcepto <> "" Then
                    sIdConcepto = sIdConcepto.Substring(0, sIdConcepto.Length - 1)
                End If
                ' The payment URL and the transfer permission are computed only when at least one
                ' concept exists. Otherwise Url stays DBNull and Permitir_Transferencia stays "0".
                If sIdConcepto <> "" Then
                    oConceptoEconomico = New ConceptosEconomicos
                    sUrlConceptos = oConceptoEconomico.daUrlPagoConceptos(sIdConcepto, iIdEntidad.Value)
                    dRowAviso("Url") = sUrlConceptos
                    dRowAviso("Permitir_Transferencia") = oConceptoEconomico.ComprobarSiTransferenciaPermitida(dSetResult.Tables("conceptos"))
                End If
                dTable.Rows.Add(dRowAviso)
                dSetResult.Tables.Add(dTable)
                oNavision = New Navision
                oArquitecto = New Arquitecto
                oConceptoEconomico = New ConceptosEconomicos
                ' TiposCliente gets one row: the client status and a byte flag saying whether cash
                ' payment applies.
                dtClientes = New DataTable("TiposCliente")
                dtClientes.Columns.Add("IdEstatus", Type.GetType("System.Byte"))
                dtClientes.Columns.Add("HayHabilitadoOrProfesional", Type.GetType("System.Byte"))
                ' bPagoContado is 1 only when the document does not use deferred collection and
                ' concepts have already been generated for it. Passing Nothing means that check
                ' runs without a transaction. Example: no deferral and generated concepts give 1,
                ' while deferral gives 0 whatever the concepts are.
                If Not bDocumentoComprobarCobroAplazado(Nothing, iIdExpeProc, iIdDocumentoProc) AndAlso oConceptoEconomico.bHayConceptosGeneradosEnDocumento(iIdExpeProc, iIdDocumentoProc) Then
                    bPagoContado = 1
                Else
                    bPagoContado = 0
                End If
                ' Collegiate path: the direct-debit table is requested for the row's id_colegiado,
                ' and the client status comes from the member's current qualification type. Any
                ' other case requests the direct-debit table for id 0 and uses a fixed client type
                ' with flag 0: Profesional when the fallback ran, otherwise NoColegiadoExtranjero.
                ' Because And is used, both conditions are always evaluated.
                If dSetResult.Tables("Colegiado").Rows.Count > 0 And Not bEsColegiado Then
                    ' Copy gives dSetResult its own table, since a DataTable that already belongs
                    ' to another DataSet cannot be added to a second one.
                    dSetResult.Tables.Add(oNavision.dTableSolicitaDomiciliacion(dSetResult.Tables("Colegiado").Rows(0).Item("id_colegiado")).Copy)
                    dtClientes.Rows.Add(oArquitecto.DameTipoHabilitadoVigente(dSetResult.Tables("Colegiado").Rows(0).Item("id_colegiado")), bPagoContado)
                Else
                    dSetResult.Tables.Add(oNavision.dTableSolicitaDomiciliacion(0).Copy)
                    If bEsColegiado Then
                        dtClientes.Rows.Add(ComponentesDeServidor.Constantes.TiposClientesParaAvisosEconomicos.Profesional, 0)
                    Else
                        dtClientes.Rows.Add(ComponentesDeServidor.Constantes.TiposClientesParaAvisosEconomicos.NoColegiadoExtranjero, 0)
                    End If
                End If
                ' A copy of the local table is added, so dtClientes itself never belongs to the
                ' result DataSet.
                dSetResult.Tables.Add(dtClientes.Copy)
                oEstructuraDocumental = New EstructuraDocumental
                ' ConvenioAdministracion gets one row with two "1"/"0" values: whether the case
                ' falls under an administration agreement, and whether downloading this document
                ' is authorised.
                dSetResult.Tables.Add(New DataTable("ConvenioAdministracion"))
                dSetResult.Tables("ConvenioAdministracion").Columns.Add("ConvenioAdministracion")
                dSetResult.Tables("ConvenioAdministracion").Columns.Add("Autorizado")
                dSetResult.Tables("ConvenioAdministracion").Rows.Add(New Object() {IIf(bCompruebaDocumentoConvenioAdministracion(iIdExpeProc), "1", "0"), IIf(oEstructuraDocumental.bDocumentoDescargaAutorizada(iIdExpeProc, iIdDocumentoProc), "1", "0")})
            Else
                dSetResult.Tables.Clear()
                dSetResult.AcceptChanges()
            End If

        Catch oExc As Generic.Log.LogSavedException
            If Not dTrans Is Nothing Then
                dTrans.Rollback()
            End If
            Throw oExc
        Catch ex As Exception
            If Not dTrans Is Nothing Then
                dTrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ' Runs after both success and failure: the DBCentral transaction and connection
            ' handles are passed to the database wrapper to be closed, and the command and helper
            ' references are released.
            Database.Item("DBCentral").CloseTransaction(dTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
            dbCmdSelectEncargantes = Nothing
            dbCmdSelectConceptos = Nothing
            dbCmdSelectConceptosTotal = Nothing
            dbCmdSelectDocumento = Nothing
            dbCmdSelectDocumentoColegiado = Nothing
            dbCmdSelectSituacion = Nothing
            dbCmdSelectDelegacion = Nothing
            dbCmdSelectDelegacionDomicilio = Nothing
            dbCmdSelectTelefonosDelegacion = Nothing
            oArquitecto = Nothing
            oNavision = Nothing
        End Try
    End Sub
#End Region


#End Region


End Class
