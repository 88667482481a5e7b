Imports System.Drawing
Imports System.Drawing.Printing
Imports SolteVan.ComponentesDeServicio

''' <summary>
''' 034 SolteVan.ComponentesDeServicio: reports built from their data set (here the transfers list
''' of a delegation) and printed one after another in one document. The texts file and the logo are
''' the settings ConfigRecursosXml and RutaImagenFacturasLogoTortafen, written here first.
''' </summary>
Public Class Part034Tests

    ''' <summary>Each report after the first starts a page; a bank named DESCONOCIDO is printed without its name.</summary>
    <Test>
    Public Sub RelacionesDeTransferenciasSeImprimenUnaPorPagina()
        RecursosDelInforme()
        Dim oConocido As New ContenidoInformesImpresion(Transferencias("Banco do Noroeste"))
        Dim oDesconocido As New ContenidoInformesImpresion(Transferencias("DESCONOCIDO"))

        Check.AreEqual("2080/0001:Banco do Noroeste,Oficina Praza", LineaDe(oConocido, "ANA PEREIRA SOUTO").GetContenido(3), "bank of the transfer")
        Check.AreEqual("2080/0001:,Oficina Praza", LineaDe(oDesconocido, "ANA PEREIRA SOUTO").GetContenido(3), "unknown bank")

        Check.AreEqual(2, New ImpresionEnMemoria(New ArrayList() From {oConocido, oDesconocido}).Imprimir(), "pages")
    End Sub

    ''' <summary>The debits list of the delegation: its total has the sign of the amounts printed above it.</summary>
    <Test>
    Public Sub DomiciliacionesSumanLosImportesQueImprimen()
        RecursosDelInforme()
        Dim dsInforme As DataSet = Transferencias("Banco do Noroeste")
        dsInforme.DataSetName = "DOMICILIACIONES"
        dsInforme.Tables("Transferencias").TableName = "Domiciliaciones"
        dsInforme.Tables("Domiciliaciones").Columns.Add("Factura_Num")
        Dim oDomiciliaciones As New ContenidoInformesImpresion(dsInforme)

        Dim oTotal As LineaPintableInformesImpresion = Nothing
        For i As Integer = 0 To oDomiciliaciones.NumeroLineas - 1
            If oDomiciliaciones(i).ElementosLinea = 4 AndAlso CStr(oDomiciliaciones(i).GetContenido(2)).EndsWith(": ") Then oTotal = oDomiciliaciones(i)
        Next
        Check.AreEqual(LineaDe(oDomiciliaciones, "ANA PEREIRA SOUTO").GetContenido(5), oTotal.GetContenido(3), "total of the one debit")
    End Sub

    ''' <summary>A report without lines (a data set that is no known report) ends its part of the printing: the next report prints on its own page.</summary>
    <Test>
    Public Sub InformeSinLineasNoDetieneLaImpresion()
        RecursosDelInforme()
        Dim oVacio As New ContenidoInformesImpresion(New DataSet("OTRO"))
        Dim oImpresion As New ImpresionEnMemoria(New ArrayList() From {oVacio, New ContenidoInformesImpresion(Transferencias("Banco do Noroeste"))})

        Dim tImprimir As System.Threading.Tasks.Task(Of Integer) = System.Threading.Tasks.Task.Run(Function() oImpresion.Imprimir())
        Check.IsTrue(tImprimir.Wait(30000), "printing ends")
        Check.AreEqual(2, tImprimir.Result, "pages")
    End Sub

    ''' <summary>
    ''' Prints the document's pages on A4 bitmaps, one after another as a preview does (Mono's
    ''' PrintDocument.Print wants an installed printer first); Imprimir gives the number of pages.
    ''' </summary>
    Private Class ImpresionEnMemoria
        Inherits InformesImpresion

        Public Sub New(ByVal aInformes As ArrayList)
            MyBase.New(aInformes)
        End Sub

        Public Function Imprimir() As Integer
            Dim iPaginas As Integer = 0
            Dim e As PrintPageEventArgs
            OnBeginPrint(New PrintEventArgs())
            Do
                Using oPagina As New Bitmap(827, 1169), g As Graphics = Graphics.FromImage(oPagina)
                    e = New PrintPageEventArgs(g, New Rectangle(40, 40, 747, 1089), New Rectangle(0, 0, 827, 1169), New PageSettings())
                    OnPrintPage(e)
                    iPaginas += 1
                End Using
            Loop While e.HasMorePages
            OnEndPrint(New PrintEventArgs())
            Return iPaginas
        End Function

    End Class

    ''' <summary>The report's line whose first box holds this text.</summary>
    Private Shared Function LineaDe(ByVal oContenido As ContenidoInformesImpresion, ByVal sTexto As String) As LineaPintableInformesImpresion
        For i As Integer = 0 To oContenido.NumeroLineas - 1
            If CStr(oContenido(i).GetContenido(0)) = sTexto Then Return oContenido(i)
        Next
        Throw New Exception("no line starts with " & sTexto)
    End Function

    ''' <summary>The transfers list of the delegation, one transfer to Ana Pereira's account at the bank named.</summary>
    Private Shared Function Transferencias(ByVal sBanco As String) As DataSet
        Dim dsInforme As New DataSet("TRANSFERENCIAS")
        dsInforme.Tables.Add("Colegio").Columns.Add("nombre")
        dsInforme.Tables("Colegio").Rows.Add("Colexio Oficial")
        dsInforme.Tables.Add("Delegacion").Columns.AddRange(New DataColumn() {New DataColumn("nombre"), New DataColumn("nif")})
        dsInforme.Tables("Delegacion").Rows.Add("Delegación da Coruña", "Q1500000A")
        dsInforme.Tables.Add("DireccionDelegacion").Columns.AddRange(New DataColumn() {New DataColumn("calle"), New DataColumn("CP"), New DataColumn("municipio")})
        dsInforme.Tables("DireccionDelegacion").Rows.Add("Rúa Real 1", "15001", "A Coruña")
        Dim dtTransferencias As DataTable = dsInforme.Tables.Add("Transferencias")
        For Each sColumna As String In New String() {"Nombre", "Cuenta", "Digito_Control", "Codigo_Banco", "Codigo_Oficina", "Banco", "Oficina"}
            dtTransferencias.Columns.Add(sColumna)
        Next
        dtTransferencias.Columns.Add("Importe", GetType(Double))
        dtTransferencias.Rows.Add("Ana Pereira Souto", "3456789012", "12", "2080", "0001", sBanco, "Oficina Praza", -120.5)
        Return dsInforme
    End Function

    ''' <summary>The report's texts file and logo where the settings say.</summary>
    Private Shared Sub RecursosDelInforme()
        Dim sTextos As String = System.Configuration.ConfigurationManager.AppSettings("ConfigRecursosXml")
        Directory.CreateDirectory(Path.GetDirectoryName(sTextos))
        File.WriteAllText(sTextos, "<Recursos><Textos><TextColegiado>Colegiado</TextColegiado></Textos></Recursos>")
        Using oLogo As New Bitmap(30, 30)
            oLogo.Save(System.Configuration.ConfigurationManager.AppSettings("RutaImagenFacturasLogoTortafen"), Imaging.ImageFormat.Png)
        End Using
    End Sub

End Class
