Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.GestionEconomica

''' <summary>
''' 011 SolteVan.ComponentesDeServidor.GestionEconomica on the database stand-in: the invoice of an
''' external summary (minuta), advance payments on a summary, the search of TORTAFEN liquidations,
''' and Navision's treasury checks (DBCentralNavision).
''' </summary>
Public Class Part011Tests

    ''' <summary>
    ''' Returns the first column of the first row of sQuery. The Using block disposes the command
    ''' only after the scalar has been read.
    ''' </summary>
    Private Shared Function Escalar(ByVal oDatabase As DBProvider, ByVal sQuery As String) As Object
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sQuery)
            Return oDatabase.GetScalarFromQuery(dbCmd)
        End Using
    End Function

    ''' <summary>A member (entity 10, colegiado 7) and a client (entity 20) of delegation 1 (code C).</summary>
    Private Shared Function NuevaBaseEconomica() As DBProvider
        ' Seeds the fixtures every test here relies on: invoice counter 101 starting at 0,
        ' entities 10 and 20 with their NIFs, person data for entity 10, member 7 pointing at
        ' entity 10, delegation 1 with code C, and concept type 5 with 21 percent IVA marked as
        ' externally billable.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (101, 'Facturas', 0);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 1, '10000000A');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (20, 1, '20000000B');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (10, 'Ana', 'Pazos', 'Rial');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (7, 10, 1);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (1, 'C');" & vbLf &
            "INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, PorcentajeIva, Facturable_Externo) VALUES (5, 'Minuta', 5, 21, 1);" & vbLf)
        Return oDatabase
    End Function

    ''' <summary>An external summary of the member's minuta for the client, with one concept.</summary>
    Private Shared Sub NuevaMinuta(ByVal oDatabase As DBProvider, ByVal iId As Integer, ByVal dImporte As Double, ByVal dIrpf As Double, ByVal dIva As Double)
        ' Uses the same iId for the concept, the summary, the external summary and the link row.
        ' The summary amount is net plus IVA minus IRPF, so (1000, 150, 210) gives 1000 + 210 -
        ' 150 = 1060. The parameters come in the order IRPF then IVA, unlike the SQL column order.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Importe_Irpf, Iva, Estatus_Concepto) VALUES (" & iId & ", 5, 10, 20, " & dImporte & ", " & dIrpf & ", " & dIva & ", 'C');" & vbLf &
            "INSERT INTO Resumenes_Economicos (Id_Resumen, Importe, Estatus_Resumen, Id_Delegacion) VALUES (" & iId & ", " & (dImporte + dIva - dIrpf) & ", 'C', 1);" & vbLf &
            "INSERT INTO Resumenes_Externos (Id_Resumen_Externo, Id_Entidad_Colegiado, Id_Entidad_Encargante, Resumen_Num) VALUES (" & iId & ", 10, 20, 'M" & iId & "');" & vbLf &
            "INSERT INTO Resumenes_Conceptos_Economicos (Id_Resumen, Id_Concepto) VALUES (" & iId & ", " & iId & ");" & vbLf)
    End Sub

    ''' <summary>
    ''' Returns whatever GeneraFacturaDeResumen reports. The fixed invoice date in March 2014 is the
    ''' source of the 14 in the IVA numbers checked below.
    ''' </summary>
    Private Shared Function Facturar(ByVal oDatabase As DBProvider, ByVal iIdResumen As Integer) As Boolean
        Dim dbTrans As IDbTransaction = oDatabase.OpenTransaction()
        Facturar = New Facturacion().GeneraFacturaDeResumen(iIdResumen, "A", "1", New Date(2014, 3, 10), "test", dbTrans)
        dbTrans.Commit()
    End Function

    ''' <summary>
    ''' An external invoice: total = net + IVA - IRPF, and the member's IVA numbers count up per
    ''' delegation and year (code, two digits of the year, /n).
    ''' </summary>
    <Test>
    Public Sub ExternalSummaryInvoiceTotalsAndIvaNumbers()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        NuevaMinuta(oDatabase, 1, 1000, 150, 210)
        ' Summary 2 is for 200 net with 30 IRPF and 42 IVA. It is only there to take the second
        ' IVA number of delegation 1 in 2014.
        NuevaMinuta(oDatabase, 2, 200, 30, 42)

        Check.IsTrue(Facturar(oDatabase, 1), "first invoice reported inserted")
        ' The result of the second invoice is not checked. Its effects are read from the tables
        ' instead.
        Facturar(oDatabase, 2)

        ' Invoice 1 comes from summary 1: 1000 + 210 - 150 = 1060.
        Check.AreEqual(1060.0, CDbl(Escalar(oDatabase, "SELECT Importe_Total FROM Facturas WHERE Id_Factura = 1")), "total")
        Check.AreEqual(150.0, CDbl(Escalar(oDatabase, "SELECT Importe_Irpf FROM Facturas WHERE Id_Factura = 1")), "IRPF")
        ' The NIF is the client's (entity 20, the concept's destination), not that of the member
        ' who issued it.
        Check.AreEqual("20000000B", CStr(Escalar(oDatabase, "SELECT NIF_Entidad FROM Facturas WHERE Id_Factura = 1")), "client's NIF")
        ' Delegation 1 has code C, the invoice year 2014 gives 14, and this is the first invoice
        ' of that delegation and year, so the number is C14/1. The next invoice becomes C14/2.
        Check.AreEqual("C14/1", CStr(Escalar(oDatabase, "SELECT Num_Iva FROM Facturas_Externas WHERE Id_Factura = 1")), "first IVA number")
        Check.AreEqual("C14/2", CStr(Escalar(oDatabase, "SELECT Num_Iva FROM Facturas_Externas WHERE Id_Factura = 2")), "second IVA number")
        ' Invoicing writes the new invoice id back into the summary's concept link row.
        Check.AreEqual(2, CInt(Escalar(oDatabase, "SELECT Id_Factura FROM Resumenes_Conceptos_Economicos WHERE Id_Resumen = 2")), "summary's invoice")
    End Sub

    ''' <summary>An unknown summary is an error the component has logged.</summary>
    <Test>
    Public Sub InvoiceOfUnknownSummaryFails()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' Summary 99 has no rows in any table. The lambda lets Check.Throws catch the exception
        ' that Facturar raises.
        Check.Throws(Of Generic.Log.LogSavedException)(Sub() Facturar(oDatabase, 99))
    End Sub

    ''' <summary>The member's provisional liquidations: iSaldo 1 gives those to collect, -1 those to transfer.</summary>
    <Test>
    Public Sub LiquidationsSearchBySign()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' Both liquidations belong to entity 10 (member 7) and are in status P. Summary 31 is
        ' positive (120.5) and summary 32 is negative (-80), so each sign selects exactly one of
        ' them.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Resumenes_Economicos (Id_Resumen, Importe, Fecha, Estatus_Resumen, Id_Delegacion) VALUES (31, 120.5, '2014-03-01', 'P', 1);" & vbLf &
            "INSERT INTO Resumenes_Economicos (Id_Resumen, Importe, Fecha, Estatus_Resumen, Id_Delegacion) VALUES (32, -80, '2014-03-02', 'P', 1);" & vbLf &
            "INSERT INTO Resumenes_Tortafen_Liquidaciones (Id_Resumen_Tortafen, Id_Entidad_Colegiado, Liquidacion_Num) VALUES (31, 10, 'L31');" & vbLf &
            "INSERT INTO Resumenes_Tortafen_Liquidaciones (Id_Resumen_Tortafen, Id_Entidad_Colegiado, Liquidacion_Num) VALUES (32, 10, 'L32');" & vbLf)
        Dim oResumenes As New ResumenesEconomicos

        ' The search is by member number 7, not by entity 10. The eighth argument is the sign: 1
        ' keeps summary 31, and -1 on the next line keeps summary 32.
        Dim dTableCobrar As DataTable = oResumenes.dSetGetResumenesTortafenBusquedaGeneral(7, "P", "", False, Now, Now, 1, 1, False).Tables(ResumenesEconomicos.RESUMENES_GENERADOS)
        Dim dTableTransferir As DataTable = oResumenes.dSetGetResumenesTortafenBusquedaGeneral(7, "P", "", False, Now, Now, 1, -1, False).Tables(ResumenesEconomicos.RESUMENES_GENERADOS)

        Check.AreEqual(1, dTableCobrar.Rows.Count, "to collect")
        Check.AreEqual("L31", CStr(dTableCobrar.Rows(0)("Num_Liq")), "liquidation to collect")
        ' The name is built from the person row of entity 10 in the form "surname1 surname2, first
        ' name".
        Check.AreEqual("Pazos Rial, Ana", CStr(dTableCobrar.Rows(0)("Nombre")), "member's name")
        Check.AreEqual(1, dTableTransferir.Rows.Count, "to transfer")
        Check.AreEqual("L32", CStr(dTableTransferir.Rows(0)("Num_Liq")), "liquidation to transfer")
    End Sub

    ''' <summary>Advance payments on a summary: new rows (id -1) are added, changed rows updated, deleted rows removed.</summary>
    <Test>
    Public Sub AdvancePaymentsOnSummary()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        NuevaMinuta(oDatabase, 1, 1000, 150, 210)
        ' Counter 102 is added only here because only advance payments take their ids from it.
        StandInDatabase.Run(oDatabase, "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (102, 'Anticipos', 0);" & vbLf)
        Dim oCobros As New CobrosPagos
        ' Summary 1 has no advances yet, so this returns an empty table that still has the columns
        ' ActualizaAnticipos expects.
        Dim dTable As DataTable = oCobros.dSetGetAnticiposResumen(1).Tables(0)
        ' The columns are id, summary, amount and date. An id of -1 marks a row the update must
        ' insert.
        dTable.Rows.Add(-1, 1, 300.0, New Date(2014, 3, 1))
        dTable.Rows.Add(-1, 1, 50.0, New Date(2014, 3, 2))

        ' The returned table replaces the edited one, so the later delete and change are made on
        ' the rows as stored.
        dTable = oCobros.ActualizaAnticipos(1, dTable, "test").Tables(0)
        Check.AreEqual(2, dTable.Rows.Count, "advances added")
        ' Delete, rather than Rows.Remove, keeps the row in the table as Deleted so the update can
        ' see that it must remove it.
        dTable.Select("Importe = 50")(0).Delete()
        dTable.Select("Importe = 300")(0)("Importe") = 250.0
        dTable = oCobros.ActualizaAnticipos(1, dTable, "test").Tables(0)

        ' Of the 300 and 50 advances, the 50 was deleted and the 300 was changed to 250, so one
        ' row remains.
        Check.AreEqual(1, dTable.Rows.Count, "advances left")
        Check.AreEqual(250.0, CDbl(dTable.Rows(0)("Importe")), "changed amount")
    End Sub

    ''' <summary>A document's provisional concepts are those generated or pending (A, P), ASEMAS's (identificador 6) left out on request.</summary>
    <Test>
    Public Sub ProvisionalConceptsOfDocument()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' Concepts 41 (status A), 42 (status C) and 43 (status P, type 6 with Identificador 6) all
        ' hang on expedient 5, document 1.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Automatico) VALUES (6, 'ASEMAS', 6, 1);" & vbLf &
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Estatus_Concepto) VALUES (41, 5, 10, 20, 100, 'A');" & vbLf &
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Estatus_Concepto) VALUES (42, 5, 10, 20, 200, 'C');" & vbLf &
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Estatus_Concepto) VALUES (43, 6, 0, 10, 30, 'P');" & vbLf &
            "INSERT INTO Conceptos_Economicos_Visado (Id_Concepto, Id_Expediente, Id_Documento) VALUES (41, 5, 1);" & vbLf &
            "INSERT INTO Conceptos_Economicos_Visado (Id_Concepto, Id_Expediente, Id_Documento) VALUES (42, 5, 1);" & vbLf &
            "INSERT INTO Conceptos_Economicos_Visado (Id_Concepto, Id_Expediente, Id_Documento) VALUES (43, 5, 1);" & vbLf)
        Dim oResumenes As New ResumenesEconomicos

        ' Without the exclusion, 41 and 43 count as provisional. Concept 42 is left out by its
        ' status C.
        Check.AreEqual(2, oResumenes.dTableGetConceptosEconomicosProvisionalesDocumento(5, 1, False, Nothing).Rows.Count, "provisional")
        ' With True, concept 43 of the type with Identificador 6 is dropped, so only 41 is left.
        Dim dTable As DataTable = oResumenes.dTableGetConceptosEconomicosProvisionalesDocumento(5, 1, True, Nothing)
        Check.AreEqual(1, dTable.Rows.Count, "without ASEMAS")
        Check.AreEqual(41, CInt(dTable.Rows(0)("Id_Concepto")), "the member's concept")
    End Sub

    ''' <summary>A member's pending concepts of a document visado on channel 8 (web) are those of that channel.</summary>
    <Test>
    Public Sub PendingConceptsOfDocumentByChannel()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' The schema has no Id_Canal column, so it is added before document 1 of expedient 5 is
        ' registered for member 7 on channel 8.
        StandInDatabase.Run(oDatabase,
            "ALTER TABLE Documentos_Colegiados ADD Id_Canal int NULL;" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado, Id_Canal) VALUES (5, 1, 7, 8);" & vbLf &
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Estatus_Concepto, Id_Delegacion) VALUES (71, 5, 20, 10, 100, 'A', 1);" & vbLf &
            "INSERT INTO Conceptos_Economicos_Visado (Id_Concepto, Id_Expediente, Id_Documento) VALUES (71, 5, 1);" & vbLf)

        ' The first three arguments are entity 10, expedient 5 and document 1. The fifth is
        ' channel 8, which matches the document's registration.
        Dim dTable As DataTable = New ResumenesEconomicos().dSetGetConceptosEconomicosEntidadDocumentoPendientes(10, 5, 1, 1, 8, "test").Tables(0)

        Check.AreEqual(1, dTable.Rows.Count, "concepts on channel 8")
        Check.AreEqual(71, CInt(dTable.Rows(0)("Id_Concepto")), "the document's concept")
    End Sub

    ''' <summary>An edited concept in status A: its new type reaches Navision's concept table.</summary>
    <Test>
    Public Sub EditedConceptTypeReachesNavision()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' Concept 51 is in status A with type 5, both in DBCentral and in its TORTAFEN
        ' concept-table copy. Type 6 exists so that the edit has a valid target.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador) VALUES (6, 'Tasa', 6);" & vbLf &
            "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Importe, Estatus_Concepto) VALUES (51, 5, 0, 10, 100, 'A');" & vbLf &
            "INSERT INTO [TORTAFEN$TORTAFEN File Concept] ([Id Concepto Económico], [Id Tipo Concepto], [Id Entidad Emisora], [Id Entidad Destino], Importe, [Estatus Concepto]) VALUES (51, 5, 0, 10, 100, 'A');" & vbLf)
        ' The table is built by hand with the columns the update reads. Columns added by name
        ' alone are String columns.
        Dim dTable As New DataTable
        For Each sColumna As String In New String() {"Id_Concepto", "Id_Tipo_Concepto", "Id_Entidad_Emisora", "Id_Entidad_Destino", "Descripcion", "Importe", "Irpf", "Iva", "Estatus", "Fecha"}
            dTable.Columns.Add(sColumna)
        Next
        dTable.Rows.Add(51, 5, 0, 10, "Tasa", 100, 0, 0, "A", New Date(2014, 3, 1))
        ' AcceptChanges makes the row Unchanged, so the only edit the update sees is the type
        ' going from 5 to 6.
        dTable.AcceptChanges()
        dTable.Rows(0)("Id_Tipo_Concepto") = 6

        Call New ResumenesEconomicos().ActualizarConceptosEconomicosEditablesDocumento(dTable, "test", 1)

        ' The copy in the TORTAFEN concept table must now carry type 6.
        Check.AreEqual(6, CInt(Escalar(oDatabase, "SELECT [Id Tipo Concepto] FROM [TORTAFEN$TORTAFEN File Concept] WHERE [Id Concepto Económico] = 51")), "concept type")
    End Sub

    ''' <summary>In TorneRa (TORNERA) a document's new concept stays in Navision's concept table once the update ends.</summary>
    <Test>
    Public Sub CalculatedConceptKeptInTorneRa()
        Dim oDatabase As DBProvider = NuevaBaseEconomica()
        ' Counter 103 starts at 60, so the new concept should get id 61, as checked at the end.
        StandInDatabase.Run(oDatabase, "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (103, 'Conceptos_Economicos', 60);" & vbLf)
        Dim oNavision As DBProvider = Database.Item("DBCentralNavision")
        ' The Servidor.sql schema is loaded into DBCentralNavision before any write to its concept
        ' table.
        StandInDatabase.Run(oNavision, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        ' The columns of Navision's concept table that the schema leaves out and the insert writes.
        For Each sColumna As String In "Id Informativo|Importe inicial|Cantidad|ID Común|Forma de pago|Factura registrada|Delegación proyecto|Gestión cobro|Descripción 2|Minuta Num_|Cobro a Encargante|Req_ Eq_ Satisfechos|CIF_NIF Encargante|Nombre Encargante|Reseña|Expediente Código|Importe No Facturado|Fecha registro|Delegación cobro|Usuario NA|Importe Cobrado|Liquidable|Importe Liquidable|Facturable|Liquidar|Usuario CX|Retirado|Retirada aceptada|Cobrado|Facturado|Id Irpf|Editable|Porcentaje cuota|Nombre Colegiado|Tipo Entidad|Expediente Código BELLAREX|Tipo servicio".Split("|"c)
            ' Each missing column is added as nullable nvarchar(250), whatever it holds, with one
            ' ALTER per column.
            StandInDatabase.Run(oNavision, "ALTER TABLE [TORTAFEN$TORTAFEN File Concept] ADD [" & sColumna & "] nvarchar(250) NULL;" & vbLf)
        Next
        Dim dTable As New DataTable
        For Each sColumna As String In New String() {"Id_Concepto", "Id_Tipo_Concepto", "Id_Expediente", "Id_Documento", "Id_Entidad_Destino", "Importe", "Estatus", "Automatico", "Identificador", "Id_Informacion"}
            dTable.Columns.Add(sColumna)
        Next
        ' A null Id_Concepto marks a concept that does not exist yet and must be created.
        dTable.Rows.Add(DBNull.Value, 5, 5, 1, 10, 100, "A", 0, 0, 0)
        ' TORNERA is shared state. The old value is kept and restored in Finally so that a failure
        ' cannot leak True into other tests.
        Dim bTornera As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Try
            Call New ResumenesEconomicos().ActualizaConceptosEconomicosCalculadosDocumento(5, 1, dTable, Nothing, True, "test")
        Finally
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = bTornera
        End Try

        ' 60 + 1 = 61, the id taken from counter 103. This is read in DBCentralNavision, not in
        ' DBCentral.
        Check.AreEqual(1, CInt(Escalar(oNavision, "SELECT COUNT(*) FROM [TORTAFEN$TORTAFEN File Concept] WHERE [Id Concepto Económico] = 61")), "concept in Navision")
    End Sub

    ''' <summary>Navision's treasury flags of its customers: cash payment by NIF, blocked visa by member.</summary>
    <Test>
    Public Sub NavisionTreasuryChecks()
        ' This test needs only the TORTAFEN customer table, so it starts from a fresh
        ' DBCentralNavision and never touches DBCentral.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentralNavision")
        ' Customer C001 (member 7) has both flags set to 1, and C002 (member 8) has both set to 0.
        ' The two NIFs are the ones used for entities 10 and 20 elsewhere.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO [TORTAFEN$Customer] (No_, NumColegiado, [VAT Registration No_], [Pago Contado], [Visado bloqueado]) VALUES ('C001', 7, '10000000A', 1, 1);" & vbLf &
            "INSERT INTO [TORTAFEN$Customer] (No_, NumColegiado, [VAT Registration No_], [Pago Contado], [Visado bloqueado]) VALUES ('C002', 8, '20000000B', 0, 0);" & vbLf)
        Dim oNavision As New Navision

        Check.IsTrue(oNavision.bCompruebaEntidadConPagoContado("10000000A"), "cash payment")
        Check.IsTrue(Not oNavision.bCompruebaEntidadConPagoContado("20000000B"), "no cash payment")
        Check.AreEqual(1, oNavision.iEsColegiadoVisadoBloqueadoTesoreria(7), "member 7 blocked")
        Check.AreEqual(0, oNavision.iEsColegiadoVisadoBloqueadoTesoreria(8), "member 8 not blocked")
        ' The search by NIF finds C001, whose visa is blocked.
        Check.AreEqual(1, oNavision.dTableGetEntidadesVisadoBloqueadoTesoreria("10000000A").Rows.Count, "blocked customer by NIF")
    End Sub

End Class
