Imports System.IO
Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' Server component over the Navision accounting: its tables (dynamicsnav, read and written through
''' the DBCentralNavision connection with the queries of Consultas) and its web services
''' (TortafenWsNavs2009.COAGWSNav2009 and tortafenWSNav.COAGWService, at the addresses of the settings).
''' </summary>
Public Class Navision
    Inherits MarshalByRefObject

    ''' <summary>Value of [Tipo documento] in Navision's economic concept table (the journal's document type).</summary>
    Public Enum TiposDoc
        Factura = 2
    End Enum

    Private Const BD_NAVISION As String = "DBCentralNavision"
    Private Const TIPO_CLIENTE_COLEGIADO As Integer = 1
    Private Const RESULTADO_ERROR As String = "ERROR"
    Private Const RESULTADO_OK As String = "OK"

#Region "Servicios web"

    Private Shared Function ServicioNav2009() As TortafenWsNavs2009.COAGWSNav2009
        Dim oServicio As New TortafenWsNavs2009.COAGWSNav2009
        oServicio.Url = MySettings.Default.SolteVan_ComponentesDeServidor_GestionEconomica_TortafenWsNavs2009_COAGWSNav2009
        Return oServicio
    End Function

    Private Shared Function ServicioNas() As tortafenWSNav.COAGWService
        Dim oServicio As New tortafenWSNav.COAGWService
        oServicio.Url = MySettings.Default.SolteVan_ComponentesDeServidor_GestionEconomica_tortafenWsNas_COAGWService
        Return oServicio
    End Function

    ''' <summary>The member's invoices between the dates, as the service's XML. False when the service finds none.</summary>
    Public Function ConsultarCliente(ByVal iIdColegiado As Integer, ByVal dtFechaInicio As Date, ByVal dtFechaFinal As Date, ByRef sXml As String) As Boolean
        Try
            Return ServicioNav2009().ConsultarCliente(iIdColegiado, dtFechaInicio, dtFechaFinal, sXml)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The member's services (table servizocol of the service's XML).</summary>
    Public Function ConsultaInfoColegiacion(ByVal iIdColegiado As Integer) As DataSet
        Try
            Dim sXml As String = ""
            Dim dSet As New DataSet
            ServicioNav2009().ConsultaServiciosCliente(TIPO_CLIENTE_COLEGIADO, iIdColegiado, sXml)
            If Not String.IsNullOrEmpty(sXml) Then dSet.ReadXml(New StringReader(sXml))
            Return dSet
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The PDF of an invoice, printed by Navision.</summary>
    Public Function DamePdfFactura(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dtFechaFactura As Date) As Byte()
        Try
            Return ServicioNav2009().CX_Imprimir(sNumFactura, sCodigoCliente, dtFechaFactura)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The acceptance document of the documents of the table, printed by Navision.</summary>
    Public Function DamePdfAceptacion(ByVal dTableDocumentos As DataTable) As Byte()
        Try
            Dim dSet As New DataSet
            dSet.Tables.Add(dTableDocumentos.Copy())
            Return ServicioNav2009().CX_ImprimirAcepta(dSet)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>A PDF of Navision's file store ([PDF File Path] of a concept).</summary>
    Public Function DamePdfDeDocumento(ByVal sRutaPdf As String) As Byte()
        Try
            Return ServicioNas().GetPDFBinaryFile(sRutaPdf)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Sends the document's generated concepts (status A) to Navision's validation; nothing when it has none.</summary>
    Public Sub Validacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            Dim dSet As DataSet = LlenaDataSet(Consultas.dbCmdSelectConceptoEconomicosDocumentoParaValidar(iIdExpediente, iIdDocumento), "Conceptos")
            If dSet.Tables(0).Rows.Count > 0 Then ServicioNas().ValidationTrigger(dSet)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Registers the concepts in Navision on the date with the payment method and user. The result's
    ''' first table holds OK, or ERROR when Navision refuses them; then Liquidaciones, Facturas
    ''' and Historico of the concepts' members and documents.
    ''' </summary>
    Public Function Registrar(ByVal dTableConceptos As DataTable, ByVal dtFecha As Date, ByVal sFormaPago As String, ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As DataSet
        Try
            Dim dTableEnviar As DataTable = dTableConceptos.Copy()
            dTableEnviar.TableName = "Conceptos"
            For Each sColumna As String In New String() {"Fecha registro", "Forma de pago", "Usuario NA"}
                If Not dTableEnviar.Columns.Contains(sColumna) Then dTableEnviar.Columns.Add(sColumna)
            Next
            For Each dRow As DataRow In dTableEnviar.Rows
                dRow("Fecha registro") = dtFecha
                dRow("Forma de pago") = sFormaPago
                dRow("Usuario NA") = sUsuario
            Next
            Dim dSetEnviar As New DataSet
            dSetEnviar.Tables.Add(dTableEnviar)
            Dim bRegistrado As Boolean = ServicioNav2009().CX_ValidarConceptos(dSetEnviar)

            Dim dSetResultado As New DataSet
            Dim dTableResultado As DataTable = dSetResultado.Tables.Add("Resultado")
            dTableResultado.Columns.Add("Resultado")
            dTableResultado.Rows.Add(If(bRegistrado, RESULTADO_OK, RESULTADO_ERROR))
            If bRegistrado Then
                Dim iIdColegiado As Integer = -1
                If dTableConceptos.Columns.Contains("ID Colegiado") AndAlso dTableConceptos.Rows.Count > 0 Then iIdColegiado = CInt(dTableConceptos.Rows(0)("ID Colegiado"))
                Dim dSetDatos As DataSet = DameDatos("", "", If(iIdColegiado = -1, "", CStr(iIdColegiado)), "", False, False, iIdDelegacion.ToString())
                dSetResultado.Tables.Add(dSetDatos.Tables("Liquidaciones").Copy())
                dSetResultado.Tables.Add(dSetDatos.Tables("Historico").Copy())
                Dim dTableFacturas As DataTable = dSetDatos.Tables("Historico").Copy()
                dTableFacturas.TableName = "Facturas"
                dSetResultado.Tables.Add(dTableFacturas)
            End If
            Return dSetResultado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Clientes (Customer)"

    ''' <summary>The member's bank accounts (table Cuentas: Id_Colegiado, Cuenta, Tipo).</summary>
    Public Function DameCuentasColegiados(ByVal sIdColegiados As String) As DataSet
        Return LlenaDataSetDe(Consultas.dbCmdSelectCuentasColegiadosNavision(sIdColegiados), "Cuentas")
    End Function

    ''' <summary>Whether the members (a list of ids) ask for direct debit (Id_Colegiado, Solicita_Domiciliacion).</summary>
    Public Function dTableSolicitaDomiciliacion(ByVal sIdColegiados As String) As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectColegiadosSocilitanDomiciliacion(sIdColegiados), "Solicita_Domiciliacion").Tables(0)
    End Function

    ''' <summary>The members whose visa the treasury blocks (one when an id is given, all with -1).</summary>
    Public Function dTableGetColegiadosVisadoBloqueadoTesoreria(ByVal iIdColegiado As Integer) As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectColegiadosVisadoBloqueadoTesoreria(iIdColegiado), "Colegiados_Visado_Bloqueado").Tables(0)
    End Function

    Public Function dTableGetColegiadosVisadoBloqueadoTesoreria() As DataTable
        Return dTableGetColegiadosVisadoBloqueadoTesoreria(-1)
    End Function

    ''' <summary>The rows of the member whose visa the treasury blocks: more than 0 when blocked.</summary>
    Public Function iEsColegiadoVisadoBloqueadoTesoreria(ByVal iIdColegiado As Integer) As Integer
        Return dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado).Rows.Count
    End Function

    ''' <summary>The customers (by NIF, all with "") whose visa the treasury blocks.</summary>
    Public Function dTableGetEntidadesVisadoBloqueadoTesoreria(ByVal sNif As String) As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectEntidadVisadoBloqueadoTesoreria(sNif), "Entidades_Visado_Bloqueado").Tables(0)
    End Function

    Public Function dTableGetEntidadesVisadoBloqueadoTesoreria() As DataTable
        Return dTableGetEntidadesVisadoBloqueadoTesoreria("")
    End Function

    ''' <summary>Whether the customer with the NIF pays cash ([Pago Contado]).</summary>
    Public Function bCompruebaEntidadConPagoContado(ByVal sNif As String) As Boolean
        Return LlenaDataSetDe(Consultas.dbCmdSelectClientePagoContadoTesoreria(sNif), "Pago_Contado").Tables(0).Rows.Count > 0
    End Function

    ''' <summary>Whether the customer with the NIF has deferred collection ([Cobro Aplazado]).</summary>
    Public Function bCompruebaEntidadConCobroAplazado(ByVal sNif As String) As Boolean
        Return LlenaDataSetDe(Consultas.dbCmdSelectClienteCobroAplazadoTesoreria(sNif), "Cobro_Aplazado").Tables(0).Rows.Count > 0
    End Function

    ''' <summary>The code of the member's active configuration of the type, or "" when none.</summary>
    Public Function DameValorTipoConfiguracionColegiado(ByVal iIdColegiado As Integer, ByVal iTipoConfiguracion As Integer) As String
        Dim dTable As DataTable = LlenaDataSetDe(Consultas.dbCmdSelectValorTipoConfiguracionColegiado(iIdColegiado, iTipoConfiguracion), "Configuracion").Tables(0)
        If dTable.Rows.Count = 0 OrElse IsDBNull(dTable.Rows(0)(0)) Then Return ""
        Return CStr(dTable.Rows(0)(0))
    End Function

    ''' <summary>The payment methods of Navision (Code, Description); sFiltro "00" or "" is all of them, another value those of that code.</summary>
    Public Function DameCanalesPago(ByVal sFiltro As String) As DataSet
        Return LlenaDataSetDe(Consultas.dbCmdSelectMetodosPagoNavision(sFiltro), "Canales_Pago")
    End Function

#End Region

#Region "Conceptos (TORTAFEN File Concept)"

    ''' <summary>The concepts of Navision's concept table that meet the filter (a condition on its columns).</summary>
    Public Function dTableGetConceptosEconomicosDocumentoFiltroNav(ByVal sFiltro As String) As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectConceptoEconomicosDocumentoNav(sFiltro), "TORTAFEN File Concept").Tables(0)
    End Function

    ''' <summary>The document's concepts with no customer yet: those Navision has not validated (Id Expediente, Id Documento).</summary>
    Public Function DameEfectosSinValidar() As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectEfectosSinValidar(), "Efectos_Sin_Validar").Tables(0)
    End Function

    ''' <summary>Whether the withdrawal of the document's effects was accepted (any concept with [Retirada aceptada] 1).</summary>
    Public Function bDameEstadoAceptacionDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        For Each dRow As DataRow In LlenaDataSetDe(Consultas.dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada(iIdExpediente, iIdDocumento), "Retirada_Aceptada").Tables(0).Rows
            If Not IsDBNull(dRow(0)) AndAlso CInt(dRow(0)) = 1 Then Return True
        Next
        Return False
    End Function

    ''' <summary>Marks the withdrawal of the document's effects as accepted (1) or not (0).</summary>
    Public Sub ActualizaRetiradaAceptadaDeEfectosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAcepta As Byte)
        Ejecuta(Consultas.dbCmdUpdateRetiradaAceptadaEfectosdeDocumento(iIdExpediente, iIdDocumento, iAcepta))
    End Sub

    ''' <summary>Marks the effects of the workflow object's document as withdrawn (1) or not (0).</summary>
    Public Sub ActualizaRetiradoDeEfectosDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal iRetirado As Byte)
        Try
            Dim dSet As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow), dSet, "InfoFromWorkflow")
            If dSet.Tables(0).Rows.Count > 0 Then
                Ejecuta(Consultas.dbCmdUpdateRetiradoEfectosdeDocumento(CInt(dSet.Tables(0).Rows(0)("id_expediente")), CInt(dSet.Tables(0).Rows(0)("id_documento")), iRetirado))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The concepts of Navision for the search (expediente code, document, member, client, only
    ''' contributions or only minutas, delegation; "" or -1 for any): tables TORTAFEN File Concept,
    ''' Historico (registered documents) and Liquidaciones (the member's provisional liquidations).
    ''' </summary>
    Public Function DameDatos(ByVal sExpediente As String, ByVal sDocumento As String, ByVal sColegiado As String, ByVal sEncargante As String,
                              ByVal bSoloAportaciones As Boolean, ByVal bSoloMinutas As Boolean, ByVal sIdDelegacion As String) As DataSet
        Try
            Dim iIdColegiado As Integer = If(sColegiado.Trim() = "", -1, CInt(sColegiado))
            Dim sDelegacion As String = If(sIdDelegacion = "-1", "", "0" & sIdDelegacion)
            Dim sbFiltro As New StringBuilder("[Estatus Concepto]='A'")
            If sEncargante.Trim() <> "" Then sbFiltro.Append(" And [CIF_NIF Encargante]=" & Database.Item(BD_NAVISION).QueryLiteral.FromString(sEncargante.Trim().ToUpper()))
            If bSoloMinutas Then sbFiltro.Append(" And [Identificador Concepto]=" & CInt(ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta))
            If bSoloAportaciones Then sbFiltro.Append(" And [Identificador Concepto]<>" & CInt(ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta))

            Dim dSet As DataSet = LlenaDataSetDe(Consultas.dbCmdSelectConceptosEconomicosNavision(sDelegacion, iIdColegiado, Nothing, Nothing, sExpediente, sDocumento, sbFiltro.ToString()), "TORTAFEN File Concept")
            Database.Item(BD_NAVISION).GetDataSetFromQuery(Consultas.dbCmdSelectHistoricoDocumentosNavision(sDelegacion, "", iIdColegiado, Nothing, Nothing, sExpediente, sDocumento, "f.[Nº Cliente]<>''"), dSet, "Historico")
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectResumenesTORTAFENBusquedaGeneral(If(sIdDelegacion = "-1", 0, CInt(sIdDelegacion)), iIdColegiado, ComponentesDeServidor.Constantes.CODIGO_ESTATUS_RESUMEN_PROVISIONAL, "", False, Now, Now, 0, False, False), dSet, "Liquidaciones")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Facturas (TORTAFEN Economic Concept)"

    ''' <summary>The registration date of Navision's document (invoice) number, or "" when there is no such document.</summary>
    Public Function DameFechaDeFactura(ByVal sNumDocumento As String) As String
        Dim dTable As DataTable = LlenaDataSetDe(Consultas.dbCmdSelectDocumentoNavision(sNumDocumento), "Factura").Tables(0)
        If dTable.Rows.Count = 0 OrElse IsDBNull(dTable.Rows(0)("Fecha")) Then Return ""
        Return CDate(dTable.Rows(0)("Fecha")).ToShortDateString()
    End Function

    ''' <summary>The customer number of Navision's document (invoice) number, or "" when there is no such document.</summary>
    Public Function DameClienteDeFactura(ByVal sNumDocumento As String) As String
        Dim dTable As DataTable = LlenaDataSetDe(Consultas.dbCmdSelectDocumentoNavision(sNumDocumento), "Factura").Tables(0)
        If dTable.Rows.Count = 0 OrElse IsDBNull(dTable.Rows(0)("Cliente")) Then Return ""
        Return CStr(dTable.Rows(0)("Cliente"))
    End Function

    ''' <summary>
    ''' The registered documents of Navision (table Historico: document number, member, customer, date,
    ''' amount and PDF path) for the search of the history viewer (030 FormVisorNavHistorico): Navision's
    ''' document number, member, registration dates, expediente code and document, document type
    ''' ("" , -1 or Nothing for any) and delegation (-1 for any).
    ''' </summary>
    Public Function DameHistorico(ByVal sDocumentoNavision As String, ByVal sColegiado As String, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String,
                                  ByVal sExpediente As String, ByVal sDocumento As String, ByVal iTipoDocumento As Integer, ByVal sIdDelegacion As String) As DataSet
        Try
            Dim iIdColegiado As Integer = If(sColegiado.Trim() = "", -1, CInt(sColegiado))
            Dim sDelegacion As String = If(sIdDelegacion = "-1", "", "0" & sIdDelegacion)
            Dim sFiltro As String = "f.[Nº Cliente]<>''"
            If iTipoDocumento <> -1 Then sFiltro &= " And e.[Tipo documento]=" & iTipoDocumento
            Return LlenaDataSetDe(Consultas.dbCmdSelectHistoricoDocumentosNavision(sDelegacion, sDocumentoNavision.Trim(), iIdColegiado, sdtFechaInicial, sdtFechaFinal, sExpediente.Trim(), sDocumento.Trim(), sFiltro), "Historico")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Requisitos económicos satisfechos"

    ''' <summary>The satisfied economic requirements of the documents ('expediente,documento' values for an IN list).</summary>
    Public Function dTableDocumentoRequisitosEcoSatisfechos(ByVal sIdExpedienteIdDocumento As String) As DataTable
        Return LlenaDataSetDe(Consultas.dbCmdSelectDocumentosRequisitosEcoSatisfechos(sIdExpedienteIdDocumento), "RequisitosEconomicosDocumentoSatisfechos").Tables(0)
    End Function

    ''' <summary>Records today as the date the document's satisfied requirements were registered in the management system.</summary>
    Public Sub ActualizaFechaRegistroSatisfechosDocumentosSatisfechosEc(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Ejecuta(Consultas.dbCmdUpdateFechaRegistroDocumentosSatisfechosEc(iIdExpediente, iIdDocumento, sUsuario))
    End Sub

#End Region

#Region "Auxiliares"

    Private Shared Function LlenaDataSetDe(ByVal dbCmd As IDbCommand, ByVal sTabla As String) As DataSet
        Try
            Return LlenaDataSet(dbCmd, sTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Shared Function LlenaDataSet(ByVal dbCmd As IDbCommand, ByVal sTabla As String) As DataSet
        Dim dSet As New DataSet
        Database.Item(BD_NAVISION).GetDataSetFromQuery(dbCmd, dSet, sTabla)
        Return dSet
    End Function

    Private Shared Sub Ejecuta(ByVal dbCmd As IDbCommand)
        Try
            Database.Item(BD_NAVISION).ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
