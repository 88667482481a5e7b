' Builds and saves the economic data of one document within an expediente, as part of the partial
' ConceptosEconomicos class. WebCedSetGetConceptosEconomicosInformacion reads document, fee,
' colegiado, encargante and minuta data from DBCentral and concept rows from DBCentralNavision. It
' then derives payment types, statuses, payment URLs and transfer flags, and renames and reshapes
' the tables into one DataSet. GenerarUrlPagoConcepto and ComprobarSiTransferenciaPermitida are
' called once per concept row, each over the concepts of one destination entity.
' WebCeActualizarConceptosEconomicosInfo first writes colegiado percentages in one transaction and
' then stores the minutas after taxes are applied. Every method logs an unexpected error once and
' rethrows it as LogSavedException.
Imports Generic.Databases
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log.Server
Imports Generic.Reports
Imports System.Web.HttpUtility
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Constantes"
    'Constantes de Tablas
    'Constantes de campos de Tablas
    '   Caracteristicas del Documento
    '   Honorarios
    '   Colegiados
    '   Encargantes
    '   Conceptos Economicos
    '       Detalle
    '       Factura

#End Region

#Region "Webce"

    ''' <summary>
    ''' Fills one DataSet step by step, and later steps depend on columns added or renamed by
    ''' earlier ones. Concept rows are first gathered in CONCEPTOS_ECONOMICOS_DOCUMENTO. They are
    ''' then split by identificador: rows other than 5 go to the returned EfectosTramitados table,
    ''' and rows equal to 5 go to MinutasTramitadas.
    ''' </summary>
    Public Function WebCedSetGetConceptosEconomicosInformacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim dbCmdSelectConceptosEconomicosInfoColegiadoNombre As IDbCommand
        Dim dbCmdSelectConceptosEconomicosInfoEncargantesNombre As IDbCommand
        Dim dbCmdSelectConceptosEconomicosInfoDocumento As IDbCommand
        Dim dbCmdSelectConceptosEconomicosInfoHonorarios As IDbCommand
        Dim dbCmdSelect As IDbCommand
        Dim dbCmdSelectInfo As IDbCommand
        Dim dbCmdSelectConceptosEconomicosInfoMinutas As IDbCommand

        Dim oDataSet As DataSet
        Dim oDocumento As New Documento

        Dim dTablaConceptosEntidad As DataTable
        Dim dTablaConceptosEntidadPromotor As DataTable

        Dim bDocumentoTramitado As Byte
        Dim bMinutaFinalizada As Byte

        Dim oNavision As New GestionEconomica.Navision
        Dim oArquitecto As New Arquitectos.Arquitecto
        Dim oFila As DataRow
        Dim bUsuarioEsTitular As Boolean
        Dim iIdColegiado As Integer
        Dim dTableResumenEconomico As DataTable
        Dim sSociedadesColegiado As String
        Dim sSociedadNombre As String
        Dim iIdGrupoDocumental As Integer

        Dim oTablasTipos As TablasTipos

        Dim odViewEfectos As DataView
        Dim odViewMinutas As DataView
        Dim oDataViewEfectos As DataView
        Dim dTEfectosTramitados As DataTable

        Try
            oDataSet = New DataSet
            oDocumento = New Documento

            '1.- Caracteristicas del documento en registro
            dbCmdSelectConceptosEconomicosInfoDocumento = Consultas.dbCmdSelectDocumentoEnExpediente(iIdExpediente, iIdDocumento)
            ' The document query must return at least one row, because Rows(0) is written below.
            ' With no row, the exception is logged and a LogSavedException is thrown.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoDocumento, oDataSet, CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO)
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add("Tramitado", Type.GetType("System.Byte"))
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add("Requisitos_Economicos_Satisfechos", Type.GetType("System.Byte"))
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add("SePuede_EditarPorcentajeResena", Type.GetType("System.Byte"))
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add("SePuede_EditarMinuta", Type.GetType("System.Byte"))

            ' Each state check becomes 1 or 0 so that it fits the Byte columns just added.
            bDocumentoTramitado = IIf(oDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Tramitado), 1, 0)
            bMinutaFinalizada = IIf(oDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PreparadoParaRetirar), 1, 0)
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item("Tramitado") = bDocumentoTramitado
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item("Requisitos_Economicos_Satisfechos") = bMinutaFinalizada
            ' Both editing flags are the inverse of Tramitado. A processed document gets 0 and any
            ' other document gets 1.
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item("SePuede_EditarPorcentajeResena") = IIf(bDocumentoTramitado = 1, 0, 1)
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item("SePuede_EditarMinuta") = IIf(bDocumentoTramitado = 1, 0, 1)

            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns(ID_DOCUMENTO).ColumnName = "Id_Trabajo"

            '2.- Caracteristicas de los honorarios en el registro
            dbCmdSelectConceptosEconomicosInfoHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoHonorarios, oDataSet, CONCEPTOS_ECONOMICOS_INFO_HONORARIOS)
            ' The primary key is cleared here and on the colegiado and encargante tables, so no
            ' key constraint applies to these tables while their columns are reshaped later.
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).PrimaryKey = Nothing
            '3.- Informacion de los colegiados del registro
            dbCmdSelectConceptosEconomicosInfoColegiadoNombre = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoColegiadoNombre, oDataSet, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).PrimaryKey = Nothing

            'Comprobar si el colegiado tiene Pago al Contado o Domiciliado
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Columns.Add("Tipo_Pago_Actual")
            oTablasTipos = New TablasTipos

            ' The folder query runs only when the document maps to a group id above zero. A zero
            ' or negative result skips it.
            iIdGrupoDocumental = Database.Item("DBCentral").GetScalarFromQuery(ConsultasEstructuras.dbCmdSelectIdGrupoDocumentalDeDocumento(iIdExpediente, iIdDocumento))

            If iIdGrupoDocumental > 0 Then

                sSociedadNombre = oTablasTipos.GetFirmasRequeridasCarpeta(iIdGrupoDocumental, -1, CByte(oDocumento.bEsDocumentoModificado(Nothing, iIdExpediente, iIdDocumento)), CByte(2), Nothing)

                For Each oFila In oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows
                Next
            End If

            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).AcceptChanges()

            ' The checks are applied in priority order. A colegiado blocked in treasury (result
            ' above 0) is "Suspendido" whatever the payment setup. Otherwise the NIF decides
            ' between "Contado" and "Domiciliado".
            For Each oFila In oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows
                If oNavision.iEsColegiadoVisadoBloqueadoTesoreria(oFila("id_colegiado")) > 0 Then
                    oFila("Tipo_Pago_Actual") = "Suspendido"
                Else
                    If oNavision.bCompruebaEntidadConPagoContado(oArquitecto.GetNifFromIdColegiado(oFila("id_colegiado"))) Then
                        'Pago de Contado
                        oFila("Tipo_Pago_Actual") = "Contado"
                    Else
                        ' Domiciliado
                        oFila("Tipo_Pago_Actual") = "Domiciliado"
                    End If
                End If
            Next

            '4.- Informacion de los encargantes del registro
            dbCmdSelectConceptosEconomicosInfoEncargantesNombre = Consultas.dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoEncargantesNombre, oDataSet, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES).PrimaryKey = Nothing

            '4.5 Informacion de las minutas informadas en el registro
            dbCmdSelectConceptosEconomicosInfoMinutas = Consultas.dbCmdSelectConceptosEconomicosInfoMinutasNavisionWebCe(iIdExpediente, iIdDocumento)
            ' Both minuta queries, this one and the next, load into the same table name
            ' CONCEPTOS_ECONOMICOS_INFO_MINUTAS.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoMinutas, oDataSet, CONCEPTOS_ECONOMICOS_INFO_MINUTAS)

            dbCmdSelectConceptosEconomicosInfoMinutas = Consultas.dbCmdSelectConceptosEconomicosInfoMinutasWebCe(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosInfoMinutas, oDataSet, CONCEPTOS_ECONOMICOS_INFO_MINUTAS)

            ' Amounts are rounded to 2 decimals before they are returned.
            For Each oFila In oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_MINUTAS).Rows
                oFila("importe") = Utilities.Round(oFila("importe"), 2)
            Next

            ' Concept rows are loaded in three groups, in this order: rows for the owner entity,
            ' then rows for each company of the owner's current colegiado, then all remaining
            ' rows. For example, with owner 10 and companies 20 and 30, the last filter is "[Id
            ' Entidad Destino] <>10 And [Id Entidad Destino] <>20 And [Id Entidad Destino] <>30".
            dbCmdSelect = Consultas.dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServernav(iIdExpediente, iIdDocumento, "[Id Entidad Destino] =" & iIdEntidadPropietario.ToString)

            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelect, oDataSet, "Conceptos_Economicos_Documentodynamicsnav")

            sSociedadesColegiado = ""

            dTableResumenEconomico = oArquitecto.GetSociedadesDeColegiado(oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario))

            For Each oFila In dTableResumenEconomico.Rows
                dbCmdSelect = Consultas.dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServernav(iIdExpediente, iIdDocumento, "[Id Entidad Destino] =" & oFila("id_entidad").ToString)

                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelect, oDataSet, "Conceptos_Economicos_Documentodynamicsnav")

                ' Builds the exclusion suffix for the final query. Each company adds one " And [Id
                ' Entidad Destino] <>id" clause. With no companies, the suffix stays empty.
                sSociedadesColegiado = sSociedadesColegiado & " And [Id Entidad Destino] <>" & oFila("id_entidad").ToString
            Next


            dbCmdSelect = Consultas.dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServernav(iIdExpediente, iIdDocumento, "[Id Entidad Destino] <>" & iIdEntidadPropietario.ToString & sSociedadesColegiado)

            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelect, oDataSet, "Conceptos_Economicos_Documentodynamicsnav")

            '5.- Informacion de los conceptos economicos para el documento en el registro
            dbCmdSelect = Consultas.dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServer(iIdExpediente, iIdDocumento, "", False, False)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, oDataSet, CONCEPTOS_ECONOMICOS_DOCUMENTO)

            ' Constraints are switched off before rows from the DBCentralNavision table are
            ' appended, so rows that break the first table's constraints do not raise errors.
            oDataSet.EnforceConstraints = False

            Utilities.AppendRowsToDataTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), oDataSet.Tables("Conceptos_Economicos_Documentodynamicsnav"))

            ' These columns are unlocked and widened because the loops below overwrite Factura
            ' with "" and replace status codes with longer labels such as "Pendiente
            ' comprobación".
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns(IMPORTETOTAL).ReadOnly = False
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns("Factura").ReadOnly = False
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns(ESTATUS_CONCEPTO).ReadOnly = False
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns(ESTATUS_CONCEPTO).MaxLength = 50
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns("Forma_Pago").MaxLength = 50

            For Each oFila In oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows
                oFila("importe") = Utilities.Round(oFila("importe"), 2)
                oFila("iva") = Utilities.Round(oFila("iva"), 2)
                oFila("irpf") = Utilities.Round(oFila("irpf"), 2)
                oFila("total") = Utilities.Round(oFila("total"), 2)

                ' Only concepts addressed to the owner entity keep their invoice reference. Rows
                ' for companies or other entities show an empty Factura.
                If oFila(ID_ENTIDAD_DESTINO) <> iIdEntidadPropietario Then
                    oFila("Factura") = ""
                End If
            Next

            odViewEfectos = New DataView(oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO))
            odViewEfectos.RowFilter = "identificador<>" & 5

            ' ToTable gives an independent copy, so the status rewrites below do not alter
            ' CONCEPTOS_ECONOMICOS_DOCUMENTO.
            dTablaConceptosEntidadPromotor = odViewEfectos.ToTable

            dTablaConceptosEntidadPromotor.Columns.Add("Url_Pago")
            dTablaConceptosEntidadPromotor.Columns.Add("Permitir_Transferencia", Type.GetType("System.Byte"))

            For Each oFila In dTablaConceptosEntidadPromotor.Rows
                ' For each row, the view selects the rows of the same destination entity whose
                ' estatus is not 'Z', restricted to rows in Added state. Rows of one entity
                ' therefore share the same URL and transfer flag. This loop runs before the status
                ' loop, so the filter still sees the raw status codes.
                oDataViewEfectos = New DataView(dTablaConceptosEntidadPromotor, "estatus<>'Z' and id_entidad_destino=" & oFila("id_entidad_destino").ToString, "id_entidad_destino", DataViewRowState.Added)
                dTEfectosTramitados = oDataViewEfectos.ToTable

                oFila("url_pago") = GenerarUrlPagoConcepto(oFila("id_entidad_destino"), dTEfectosTramitados)
                oFila("permitir_transferencia") = ComprobarSiTransferenciaPermitida(dTEfectosTramitados)
            Next


            'Averiguar si los Efectos se han tramitado
            For Each oFila In dTablaConceptosEntidadPromotor.Rows
                bUsuarioEsTitular = False
                ' A destination entity with no current colegiado gives 0. In that case the titular
                ' check is skipped and the user is treated as not titular.
                iIdColegiado = oArquitecto.GetIdColegiadoActualFromIdEntidad(oFila(ID_ENTIDAD_DESTINO))

                If iIdColegiado > 0 Then
                    bUsuarioEsTitular = IIf(oArquitecto.DameTipoHabilitadoVigente(iIdColegiado) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Titular, True, False)
                End If

                ' The rules run in sequence on the same field. First, any status other than "A",
                ' or a Facturado value of 1, becomes "Facturado". For a titular colegiado whose
                ' Forma_Pago is not "PASARELA", that label is replaced by the pending-check label.
                If oFila(ESTATUS_CONCEPTO) <> "A" OrElse (oFila("Facturado") IsNot DBNull.Value AndAlso oFila("Facturado") = 1) Then
                    oFila(ESTATUS_CONCEPTO) = "Facturado"

                    'Dos caminos para el estado: facturado viejo o pendiente de comprobacion
                    If iIdColegiado > 0 And bUsuarioEsTitular And oFila("Forma_Pago") <> "PASARELA" Then
                        oFila(ESTATUS_CONCEPTO) = IIf((iIdioma = 1), "Pendiente comprobación", "Pendente comprobación")
                    End If
                End If

                ' A row still marked "A" becomes "Domiciliado" only when it has no cash payment,
                ' belongs to a colegiado and that colegiado is not titular.
                If oFila(ESTATUS_CONCEPTO) = "A" And oFila("Pago_Contado") = 0 And iIdColegiado > 0 And bUsuarioEsTitular = False Then
                    oFila(ESTATUS_CONCEPTO) = "Domiciliado"
                End If

                ' Any remaining "A" gets the pending label. iIdioma 1 picks "Pendiente" and any
                ' other value picks "Pendente". For example, status "A" with a null Facturado and
                ' no colegiado skips the first two rules and ends here.
                If oFila(ESTATUS_CONCEPTO) = "A" Then
                    oFila(ESTATUS_CONCEPTO) = IIf((iIdioma = 1), "Pendiente", "Pendente")
                End If
            Next

            odViewMinutas = New DataView(oDataSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO))
            odViewMinutas.RowFilter = "identificador =" & 5

            dTablaConceptosEntidad = odViewMinutas.ToTable

            ' Each output table's columns are shaped through Utilities.DeleteColumnsFromTable
            ' using the listed names. The names must still exist at this point, which is why the
            ' renames of ID_ENCARGANTE and the table names come afterwards.
            Utilities.DeleteColumnsFromTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO), ID_EXPEDIENTE, ID_DOCUMENTO, "Expediente_Codigo", "Titulo", FECHA_ENTRADA, "SePuede_EditarPorcentajeResena", "SePuede_EditarMinuta", "Tramitado", "Requisitos_Economicos_Satisfechos")
            Utilities.DeleteColumnsFromTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS), HONORARIOS_FINALES, PRECIO_FINAL)
            Utilities.DeleteColumnsFromTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS), ID_ENTIDAD, ID_COLEGIADO, "Nombre", "Porcentaje", RESENA, "Tipo_Pago_Actual")
            Utilities.DeleteColumnsFromTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES), ID_ENCARGANTE, "Nif", "Nombre")
            Utilities.DeleteColumnsFromTable(dTablaConceptosEntidadPromotor, ID_ENTIDAD_EMISORA, ID_ENTIDAD_DESTINO, ID_ENTIDAD_DESTINO_NOMBRE, DESCRIPCION, IMPORTE, IVA, "Irpf", IMPORTETOTAL, FECHA, ESTATUS_CONCEPTO, "Facturado", "Factura", "Url_Pago", "Permitir_Transferencia")

            Utilities.DeleteColumnsFromTable(dTablaConceptosEntidad, ID_ENTIDAD_EMISORA, ID_ENTIDAD_DESTINO, ID_ENTIDAD_EMISORA_NOMBRE, ID_ENTIDAD_DESTINO_NOMBRE, DESCRIPCION, IMPORTE, IVA, "Irpf", IMPORTETOTAL, FECHA, ESTATUS_CONCEPTO)
            Utilities.DeleteColumnsFromTable(oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_MINUTAS), ID_ENTIDAD_EMISORA, ID_ENTIDAD_DESTINO, "Colegiado", "Promotor", IMPORTE, ID_IRPF)

            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).TableName = "Precios"
            ' The intermediate concept tables are dropped. Their rows survive only in the two
            ' filtered copies built above.
            oDataSet.Tables.Remove("Conceptos_Economicos_Documentodynamicsnav")
            oDataSet.Tables.Remove(CONCEPTOS_ECONOMICOS_DOCUMENTO)
            ' The encargante key column is renamed to ID_ENTIDAD, so Promotores exposes the same
            ' key name as Colegiados.
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES).Columns(ID_ENCARGANTE).ColumnName = ID_ENTIDAD
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).TableName = "Colegiados"
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES).TableName = "Promotores"
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).TableName = "Caracteristicas"
            oDataSet.Tables(CONCEPTOS_ECONOMICOS_INFO_MINUTAS).TableName = "MinutasInformadas"

            ' An empty table gets one blank row. The primary key is cleared and every column is
            ' made nullable first, so that Rows.Add() with no values succeeds. Consumers therefore
            ' always receive at least one row in MinutasInformadas, EfectosTramitados and
            ' MinutasTramitadas.
            If oDataSet.Tables("MinutasInformadas").Rows.Count = 0 Then
                oDataSet.Tables("MinutasInformadas").PrimaryKey = Nothing

                For Each oColumn As DataColumn In oDataSet.Tables("MinutasInformadas").Columns
                    oColumn.AllowDBNull = True
                Next

                oDataSet.Tables("MinutasInformadas").Rows.Add()
            End If

            dTablaConceptosEntidadPromotor.TableName = "EfectosTramitados"
            dTablaConceptosEntidad.TableName = "MinutasTramitadas"

            If dTablaConceptosEntidadPromotor.Rows.Count = 0 Then
                dTablaConceptosEntidadPromotor.PrimaryKey = Nothing

                For Each oColumn As DataColumn In dTablaConceptosEntidadPromotor.Columns
                    oColumn.AllowDBNull = True
                Next

                dTablaConceptosEntidadPromotor.Rows.Add()
            End If

            If dTablaConceptosEntidad.Rows.Count = 0 Then
                dTablaConceptosEntidad.PrimaryKey = Nothing

                For Each oColumn As DataColumn In dTablaConceptosEntidad.Columns
                    oColumn.AllowDBNull = True
                Next

                dTablaConceptosEntidad.Rows.Add()
            End If

            ' Copies of the two standalone tables are added under the names EfectosTramitados and
            ' MinutasTramitadas.
            oDataSet.Tables.Add(dTablaConceptosEntidadPromotor.Copy)
            oDataSet.Tables.Add(dTablaConceptosEntidad.Copy)

            Return oDataSet

        Catch exLogged As LogSavedException
            ' An error that was already logged is rethrown unchanged. Any other exception is
            ' logged first and then replaced by a new LogSavedException, so each failure is
            ' written to the log once.
            Throw exLogged
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelectConceptosEconomicosInfoColegiadoNombre = Nothing
            dbCmdSelectConceptosEconomicosInfoEncargantesNombre = Nothing
            dbCmdSelect = Nothing
            dbCmdSelectInfo = Nothing
            dbCmdSelectConceptosEconomicosInfoDocumento = Nothing

            oNavision = Nothing
            oArquitecto = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The colegiado update commits in its own transaction before the minutas are saved. An error
    ''' in the minuta stage therefore leaves the colegiado changes in place.
    ''' </summary>
    Friend Sub WebCeActualizarConceptosEconomicosInfo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableColegiados As DataTable, ByVal dTableInfoMinutas As DataTable, ByVal sUsuario As String)
        Dim oResumenesEconomicos, oConceptosEconomicos As ResumenesEconomicos
        Dim oDatosTecnicos As New DatosTecnicos
        Dim iCodAplicacionOrigen As Integer = 9
        Dim iCodSistemaTributario As Integer = 9

        Try
            WebCeActualizarConceptosEconomicosInfoColegiados(iIdExpediente, iIdDocumento, dTableColegiados, sUsuario)

            oConceptosEconomicos = New ResumenesEconomicos

            GetCodigoDocumento(iIdExpediente, iIdDocumento)

            ' Runs as a chain, innermost call first: taxes are applied to the incoming minutas,
            ' the result is prepared for saving with origin code iCodAplicacionOrigen, and
            ' ResumenesEconomicos stores it for the document.
            oConceptosEconomicos.ActualizaConceptosEconomicosMinutasDocumento(iIdExpediente, iIdDocumento, PreparaMinutasProvisionalesParaGrabacion(AplicaImpuestosMinutasProvisionales(iIdExpediente, iIdDocumento, dTableInfoMinutas, dTableColegiados, Nothing, iCodSistemaTributario, SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.CASA), iIdExpediente, iIdDocumento, iCodAplicacionOrigen), sUsuario)


        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oConceptosEconomicos = Nothing
            oResumenesEconomicos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when dTableColegiados is Nothing. Otherwise every row is updated inside one
    ''' DBCentral transaction, so either all rows are saved or, on any error, none are.
    ''' </summary>
    Private Sub WebCeActualizarConceptosEconomicosInfoColegiados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableColegiados As DataTable, ByVal sUsuario As String)
        Dim i As Integer
        Dim oTransaction As IDbTransaction = Nothing
        Dim oFila As DataRow
        Dim dbCmdUpdate As IDbCommand
        Dim oConnection As IDbConnection = Nothing

        Try
            If dTableColegiados IsNot Nothing Then
                oTransaction = Database.Item("DBCentral").OpenTransaction
                oConnection = oTransaction.Connection

                For i = 0 To dTableColegiados.Rows.Count - 1
                    oFila = dTableColegiados.Rows(i)

                    ' Porcentaje is converted to Single and the colegiado id to Integer. A DBNull
                    ' resena is passed as Nothing. The three arguments 1, 0 and 1 are the same for
                    ' every row.
                    dbCmdUpdate = Consultas.dbCmdUpdateConceptoEconomicosInfoColegiados _
                     (iIdExpediente, iIdDocumento, CInt(oFila(ID_COLEGIADO)), _
                      CSng(oFila("Porcentaje")), 1, 0, 1, IIf(oFila(RESENA) Is DBNull.Value, Nothing, oFila(RESENA)), sUsuario)

                    ' Each command must be bound to the open transaction, so that the rollback
                    ' below also undoes it.
                    dbCmdUpdate.Transaction = oTransaction

                    Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                Next

                oTransaction.Commit()
            End If

        Catch exLogged As LogSavedException
            If oTransaction IsNot Nothing Then oTransaction.Rollback()

            Throw exLogged
        Catch ex As Exception
            If oTransaction IsNot Nothing Then oTransaction.Rollback()

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdUpdate = Nothing
            ' The transaction and connection are closed only when a transaction was actually
            ' opened, that is, when the table was not Nothing.
            If oTransaction IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(oTransaction)
                Database.Item("DBCentral").CloseConnection(oConnection)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Collects the value in column position 2 of each row whose facturado is set and not 1, joined
    ''' with commas. For example, rows with values 101 and 102 and facturado 0 give "101,102". Rows
    ''' with a null facturado are skipped. When nothing is collected, "" is returned without calling
    ''' daUrlPagoConceptos.
    ''' </summary>
    Private Function GenerarUrlPagoConcepto(ByVal iIdEntidad As Integer, ByVal dTableConceptosEntidad As DataTable) As String
        Dim oFila As DataRow
        Dim sConceptos As String = ""
        Dim sUrlPago As String = ""

        Try
            For Each oFila In dTableConceptosEntidad.Rows
                If oFila("facturado") IsNot DBNull.Value Then
                    If oFila("facturado") <> 1 Then
                        sConceptos = sConceptos & oFila(2).ToString & ","
                    End If
                End If
            Next
            ' Removes the trailing comma left after the last collected value.
            If sConceptos <> "" Then sConceptos = sConceptos.Substring(0, sConceptos.Length - 1)

            If sConceptos <> "" Then sUrlPago = daUrlPagoConceptos(sConceptos, iIdEntidad)

            Return sUrlPago

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns 1 when the sum of IMPORTETOTAL over the rows is strictly greater than 600, and 0
    ''' otherwise. For example, 250 + 400 = 650 gives 1, exactly 600 gives 0, and an empty table
    ''' gives 0.
    ''' </summary>
    Public Function ComprobarSiTransferenciaPermitida(ByVal dTableConceptosEntidad As DataTable) As Byte
        Dim oFila As DataRow
        Dim dbTotal As Double
        Dim bPermitirTansferencia As Byte

        Try
            For Each oFila In dTableConceptosEntidad.Rows
                dbTotal = dbTotal + oFila(IMPORTETOTAL)
            Next
            If dbTotal > 600 Then bPermitirTansferencia = 1

            Return bPermitirTansferencia

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

#End Region

End Class
