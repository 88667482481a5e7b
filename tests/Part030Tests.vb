Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.GestionEconomica

''' <summary>
''' 030 SolteVan.EvlaRex.GestionEconomica: the bank files FormGeneracionCSB writes, direct debits
''' (CSB19) for the receipts FormCobro selects and transfers (CSB) for the payments FormPago selects.
''' </summary>
Public Class Part030Tests

    Private Shared ReadOnly CARPETA As String = "/tmp/TorneRa.Tests/Part030CSB"

    ''' <summary>The college's data and an empty table of lines, as FormCobro and FormPago hand them over.</summary>
    Private Shared Function Datos(ByVal sTabla As String, ByVal ParamArray asColumnas() As String) As DataSet
        Dim dSet As New DataSet
        Dim dTable As DataTable = dSet.Tables.Add("EntidadNombreNif")
        dTable.Columns.Add("Nif") : dTable.Columns.Add("Nombre")
        dTable.Rows.Add("Q1500000A", "COLEGIO DE ARQUITECTOS")
        dTable = dSet.Tables.Add(sTabla)
        For Each sColumna As String In asColumnas
            dTable.Columns.Add(sColumna, If(sColumna = "Importe", GetType(Double), GetType(String)))
        Next
        Directory.CreateDirectory(CARPETA)
        For Each sFichero As String In Directory.GetFiles(CARPETA)
            File.Delete(sFichero)
        Next
        Return dSet
    End Function

    ''' <summary>
    ''' Two receipts give the ordering party's header, one 5680 line per receipt (NIF, member, account,
    ''' amount in cents, reference) and the totals: 5880 with the sum, 2 debits and 4 records, 5980
    ''' with 2 debits and 6 records; the file is named year_counter_day-month.
    ''' </summary>
    <Test>
    Public Sub Csb19WritesDebitsAndTotals()
        Dim dSet As DataSet = Datos("Domiciliaciones", "id_colegiado", "Nombre", "codigo_banco", "codigo_Oficina", "digito_control", "cuenta", "Importe", "Documento_Codigo", "Factura_Num")
        dSet.Tables("Domiciliaciones").Rows.Add("7", "PAZOS RIAL, ÁNA", "2080", "0001", "12", "1234567890", 12.5, "E14/1", "F1")
        dSet.Tables("Domiciliaciones").Rows.Add("9", "OTERO, LUIS", "2100", "0002", DBNull.Value, "0987654321", 30.25, "E14/2", "F2")

        Dim sFichero As String = New CSB19().GenerarArchivoCSB(dSet, New Date(2014, 3, 10), "2080", "0500", "33", "1111111111", 7)

        Check.AreEqual(CARPETA & "\14_007_10-03.txt", sFichero, "file name")
        Dim asLineas() As String = File.ReadAllLines(CARPETA & "/14_007_10-03.txt")
        Check.AreEqual(6, asLineas.Length, "records")
        Check.AreEqual("5180Q1500000A100100314" & Space(6) & "COLEGIO DE ARQUITECTOS".PadRight(40) & Space(20) & "20800500", asLineas(0), "presenter")
        Check.IsTrue(asLineas(1).StartsWith("5380Q0000000A100100314100314"), "ordering party")
        Check.IsTrue(asLineas(1).EndsWith("20800500331111111111" & Space(8) & "01"), "ordering party's account")
        Check.AreEqual("5680Q0000000A100" & "7".PadRight(12) & "PAZOS RIAL, ANA".PadRight(40) & "20800001121234567890" & "0000001250" & "1".PadLeft(16) & "Exp:E14/1 Fac:F1", asLineas(2).TrimEnd(), "first debit")
        Check.IsTrue(asLineas(3).Contains("21000002  0987654321" & "0000003025"), "second debit: no check digit, 30.25 in cents")
        Check.IsTrue(asLineas(4).StartsWith("5880Q0000000A100" & Space(72) & "0000004275" & Space(6) & "00000000020000000004"), "ordering party's totals")
        Check.IsTrue(asLineas(5).EndsWith("0000004275" & Space(6) & "00000000020000000006"), "file totals")
    End Sub

    ''' <summary>Without the table of receipts no file is written and the error has been logged.</summary>
    <Test>
    Public Sub Csb19WithoutReceiptsFails()
        Dim dSet As DataSet = Datos("Otros", "Importe")
        Check.Throws(Of Generic.Log.LogSavedException)(Sub() Call New CSB19().GenerarArchivoCSB(dSet, New Date(2014, 3, 10), "2080", "0500", "33", "1111111111", 7))
        Check.AreEqual(0, Directory.GetFiles(CARPETA).Length, "no file")
    End Sub

    ''' <summary>
    ''' A transfer gives the ordering party's records 001 and 002, the payee's 010 (amount in cents and
    ''' account) and 011 (name), and the total record with the sum, 1 payee and 5 records, 72 characters each.
    ''' </summary>
    <Test>
    Public Sub CsbWritesTransfersAndTotals()
        Dim dSet As DataSet = Datos("Transferencias", "Nif_Colegiado", "Nombre", "Codigo_Banco", "Codigo_Oficina", "Digito_Control", "Cuenta", "Importe")
        dSet.Tables("Transferencias").Rows.Add("10000000A", "PAZOS RIAL, ANA", "2080", "0001", "12", "1234567890", 1234.56)

        Dim sFichero As String = New CSB().GenerarArchivoCSB(dSet, New Date(2014, 3, 10), "2080", "0500", "33", "1111111111")

        Dim asLineas() As String = File.ReadAllLines(sFichero.Replace("\", "/"))
        Check.AreEqual(5, asLineas.Length, "records")
        For Each sLinea As String In asLineas
            Check.AreEqual(72, sLinea.Length, "record length")
        Next
        Check.AreEqual("0356Q1500000A" & Space(13) & "001100314100314208005001111111111" & "0   33" & Space(7), asLineas(0), "ordering party")
        Check.AreEqual("0656Q1500000A 10000000A   010000000123456208000011234567890" & "19  12" & Space(7), asLineas(2), "payee's amount and account")
        Check.IsTrue(asLineas(3).Contains("011PAZOS RIAL, ANA"), "payee's name")
        Check.AreEqual("0856Q1500000A " & Space(15) & "000000123456" & "00000001" & "0000000005" & Space(13), asLineas(4), "totals")
    End Sub

    ''' <summary>
    ''' The history viewer opens listing the documents registered in Navision for the user's delegation,
    ''' and narrows them to a member (Enter in its box) and to a document type.
    ''' </summary>
    <Test>
    Public Sub HistoricoListsTheDelegationsDocumentsByMemberAndType()
        GuiColores.Cargar()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentralNavision")
        Dim sDocumentos As New Text.StringBuilder
        For Each asDoc As String() In {New String() {"L1", "7", "01", "1"}, New String() {"F1", "7", "01", "2"}, New String() {"F2", "8", "01", "2"}, New String() {"F3", "7", "05", "2"}}
            sDocumentos.Append("INSERT INTO [TORTAFEN$TORTAFEN File Concept] ([Id Concepto Económico], [Nº Cliente], [ID Colegiado], [Delegación Tramitación], [PDF File Path]) VALUES ('C" & asDoc(0) & "', 'CL" & asDoc(1) & "', '" & asDoc(1) & "', '" & asDoc(2) & "', '\\nas\" & asDoc(0) & ".pdf');" & vbLf)
            sDocumentos.Append("INSERT INTO [TORTAFEN$TORTAFEN Economic Concept] ([Nº documento TORTAFEN], [Nº Documento Navision], [Nº Cliente], [Tipo documento], [Fecha registro], Importe) VALUES ('C" & asDoc(0) & "', '" & asDoc(0) & "', 'CL" & asDoc(1) & "', " & asDoc(3) & ", '2024-05-10 00:00:00', 10.5);" & vbLf)
        Next
        StandInDatabase.Run(oDatabase, sDocumentos.ToString())
        SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = 1
        Using frm As New FormVisorNavHistorico()
            frm.Show()
            GuiColores.Esperar()
            Dim oRegistros As Control = frm.Controls.Find("textboxregistros", True)(0)
            Check.AreEqual("3", oRegistros.Text, "the delegation's documents")
            Dim oColegiado As Control = frm.Controls.Find("textboxColegiado", True)(0)
            oColegiado.Text = "7"
            GetType(FormVisorNavHistorico).GetMethod("textboxColegiado_KeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, New Object() {oColegiado, New KeyEventArgs(Keys.Enter)})
            Check.AreEqual("2", oRegistros.Text, "member 7's")
            DirectCast(frm.Controls.Find("combotipo", True)(0), WinComboBox).SelectedValue = 2
            Check.AreEqual("1", oRegistros.Text, "member 7's invoices")
            Check.AreEqual("F1", DirectCast(frm.Controls.Find("gridHistorico", True)(0), WinDataGrid)(1, 1).Text, "the invoice")
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A provisional minuta's advance saved, then changed again in the grid and saved once more in the
    ''' same window: the second save stores the second amount, with no error shown.
    ''' </summary>
    <Test>
    Public Sub AnticiposSavedTwiceStoreTheSecondChange()
        GuiColores.Cargar()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Resumenes_Economicos (Id_Resumen, Importe, Fecha, Estatus_Resumen, Id_Delegacion) VALUES (5, 300, '2024-05-10 00:00:00', 'P', 1);" & vbLf &
            "INSERT INTO Anticipos (Id_Anticipo, Id_Resumen, Importe, Fecha) VALUES (1, 5, 100, '2024-05-10 00:00:00');" & vbLf)
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New FormAnticipos(5, "M1", "P")
                frm.Show()
                GuiColores.Esperar()
                Dim oGrid As WinDataGrid = DirectCast(frm.Controls.Find("GridAnticipos", True)(0), WinDataGrid)
                Dim oGuardar As Button = DirectCast(frm.Controls.Find("buttonGuardar", True)(0), Button)
                DirectCast(oGrid.DataSource, DataTable).Rows(0)("Importe") = 150.0
                oGuardar.PerformClick()
                DirectCast(oGrid.DataSource, DataTable).Rows(0)("Importe") = 200.0
                oGuardar.PerformClick()
                frm.Close()
            End Using
        End Using
        Check.AreEqual(0, iMensajes, "no error shown")
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Importe FROM Anticipos WHERE Id_Anticipo = 1")
            Check.AreEqual(200.0, CDbl(oDatabase.GetScalarFromQuery(dbCmd)), "the second amount stored")
        End Using
    End Sub

End Class
