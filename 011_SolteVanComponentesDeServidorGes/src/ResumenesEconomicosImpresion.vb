Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' The data of the printed summaries the EvlaRex screens ask ResumenesEconomicos for and no file
''' held: the tables that SolteVan.ComponentesDeServicio.ContenidoInformesImpresion reads for its
''' reports (LIQUIDACION DE HONORARIOS, MINUTA, FACTURA DE DESCUENTOS and the heading of the others),
''' from the queries of Consultas, as Facturacion builds the invoice's.
''' </summary>
Partial Public Class ResumenesEconomicos

    Private Const IDIOMA_DOMICILIOS As Integer = 2
    Private Const ENTIDAD_COLEGIO As Integer = 0

    ''' <summary>The heading of the reports: the college (Colegio), the delegation (Delegacion) and its address (DireccionDelegacion).</summary>
    Public Function dSetGetInfoEncabezadoInforme(ByVal iIdDelegacion As Integer) As DataSet
        Dim dSet As DataSet = LlenaDataSet("DBCentral", Consultas.dbCmdSelectNifEntidad(ENTIDAD_COLEGIO), "Colegio", Nothing)
        Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectNifEntidad(iIdDelegacion), dSet, "Delegacion")
        Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDomiciliosEntidad(iIdDelegacion, IDIOMA_DOMICILIOS, -1, False), dSet, "DireccionDelegacion")
        Return dSet
    End Function

    ''' <summary>The printed invoice of the summary (Facturacion's data); only an empty Facturas table when it has none.</summary>
    Public Function dSetGetResumenFacturaImpresionInfo(ByVal iIdResumen As Integer, ByVal iIdDelegacion As Integer, ByVal iIdioma As Integer, ByVal sUsuario As String) As DataSet
        Dim iIdFactura As Integer = IdFacturaDeResumen(iIdResumen)
        If iIdFactura > 0 Then Return New Facturacion().dSetGetFacturaImpresionInfo(Nothing, iIdFactura, iIdDelegacion, iIdioma, sUsuario)
        Dim dSet As New DataSet
        dSet.Tables.Add("Facturas")
        Return dSet
    End Function

    ''' <summary>
    ''' The liquidation of fees (a TORTAFEN summary): the heading, Resumen, Colegiado, its concepts
    ''' (Descuentos billable, Suplidos, CargosAbonos), the collected minutas it pays (Minutas), its
    ''' files (Expedientes, DocumentosEncargantes), its invoice (Facturas), the member's bank account
    ''' (CuentaBancaria) and its reseña.
    ''' </summary>
    Public Function dSetGetResumenImpresionInfo(ByVal iIdResumen As Integer, ByVal iIdDelegacion As Integer, ByVal iIdioma As Integer) As DataSet
        Try
            Dim dSet As DataSet = dSetGetInfoEncabezadoInforme(iIdDelegacion)
            Dim oBase As DBProvider = Database.Item("DBCentral")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectResumenesTORTAFENGenerados(iIdResumen), dSet, "Resumen")
            Dim iIdEntidad As Integer = If(dSet.Tables("Resumen").Rows.Count > 0, CInt(dSet.Tables("Resumen").Rows(0)("id_Entidad_colegiado")), -1)
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectNifEntidadColegiadoEnResumen(iIdEntidad, iIdResumen), dSet, "Colegiado")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectResumenConceptosEconomicosFacturables(iIdResumen), dSet, "Descuentos")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectResumenConceptosEconomicosSuplidos(iIdResumen), dSet, "Suplidos")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectResumenConceptosEconomicosNoFacturablesTortafen(iIdResumen), dSet, "CargosAbonos")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectMinutasOriginalesResumenTORTAFEN(iIdResumen), dSet, "Minutas")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectDomiciliosExpedientesResumen(iIdResumen, iIdioma), dSet, "Expedientes")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosEncargantesEnResumen(iIdResumen), dSet, "DocumentosEncargantes")
            AñadeFacturaYResena(dSet, iIdResumen)
            Dim dTableCuenta As DataTable = New CobrosPagos().dTableGetCanalPagoCobroEntidad(iIdEntidad, CStr(CInt(ComponentesDeServidor.Constantes.iTiposPagos.Liquidaciones)), "", Now, iIdDelegacion, Nothing).Copy()
            dTableCuenta.TableName = "CuentaBancaria"
            dSet.Tables.Add(dTableCuenta)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' A minuta (an external summary): the heading, Resumen, Colegiado, Encargante, its lines
    ''' (Minutas: amounts, number, status, document, the member's IVA number), Expedientes, its
    ''' invoice (Facturas) and its reseña.
    ''' </summary>
    Public Function dSetGetMinutaImpresionInfo(ByVal iIdResumen As Integer, ByVal iIdDelegacion As Integer, ByVal iIdioma As Integer) As DataSet
        Try
            Dim dSet As DataSet = dSetGetInfoEncabezadoInforme(iIdDelegacion)
            Dim oBase As DBProvider = Database.Item("DBCentral")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectResumenesExternosGenerados(iIdResumen), dSet, "Resumen")
            Dim iIdEntidad As Integer = -1
            Dim iIdEncargante As Integer = -1
            If dSet.Tables("Resumen").Rows.Count > 0 Then
                iIdEntidad = CInt(dSet.Tables("Resumen").Rows(0)("id_Entidad_colegiado"))
                iIdEncargante = CInt(dSet.Tables("Resumen").Rows(0)("id_Entidad_Encargante"))
            End If
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectNifEntidadColegiadoEnResumen(iIdEntidad, iIdResumen), dSet, "Colegiado")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectNifEntidad(iIdEncargante), dSet, "Encargante")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectLineasMinuta(iIdResumen), dSet, "Minutas")
            oBase.GetDataSetFromQuery(Consultas.dbCmdSelectDomiciliosExpedientesResumen(iIdResumen, iIdioma), dSet, "Expedientes")
            AñadeFacturaYResena(dSet, iIdResumen)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Facturas (the summary's invoice, none when it has no invoice yet) and resena (the summary's reseña).</summary>
    Private Sub AñadeFacturaYResena(ByVal dSet As DataSet, ByVal iIdResumen As Integer)
        Dim iIdFactura As Integer = IdFacturaDeResumen(iIdResumen)
        Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectFacturaTortafen(iIdFactura), dSet, "Facturas")
        Dim dTableResena As DataTable = dSet.Tables.Add("resena")
        dTableResena.Columns.Add("Resena")
        dTableResena.Rows.Add(New Facturacion().DamaResenaResumen(iIdResumen))
    End Sub

    ''' <summary>The invoice of the summary's concepts, 0 when none.</summary>
    Private Function IdFacturaDeResumen(ByVal iIdResumen As Integer) As Integer
        Dim oIdFactura As Object = EscalarDe("DBCentral", Consultas.dbCmdSelectFacturaDeResumen(iIdResumen), Nothing)
        If oIdFactura Is Nothing OrElse IsDBNull(oIdFactura) Then Return 0
        Return CInt(oIdFactura)
    End Function

End Class
