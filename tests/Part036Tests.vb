Imports System.Configuration
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.InformesEImpresion

''' <summary>
''' 036 InformesEImpresion: the state of a requested report, read from the files in the reports folder
''' (DirectorioDestinoDeInformes), and the label sheets' layouts kept on the database stand-in.
''' </summary>
Public Class Part036Tests

    ''' <summary>TEMP_ while it is made, its own name when done, FALLIDO_ when it failed (that file is then removed).</summary>
    <Test>
    Public Sub EstadoDeInforme_SegunElFicheroDelInforme()
        Dim sCarpeta As String = ConfigurationManager.AppSettings("DirectorioDestinoDeInformes")
        Directory.CreateDirectory(sCarpeta)
        For Each sFichero As String In Directory.GetFiles(sCarpeta)
            File.Delete(sFichero)
        Next
        Dim oGestor As New GestorInformes

        File.WriteAllText(Path.Combine(sCarpeta, "TEMP_Minutas.pdf"), "")
        Check.AreEqual(GestorInformes.EstadosDeInforme.EnProceso, oGestor.EstadoDeInforme(1, "Minutas.pdf"), "in progress")

        File.Delete(Path.Combine(sCarpeta, "TEMP_Minutas.pdf"))
        File.WriteAllText(Path.Combine(sCarpeta, "Minutas.pdf"), "%PDF")
        Check.AreEqual(GestorInformes.EstadosDeInforme.Acabado, oGestor.EstadoDeInforme(1, "Minutas.pdf"), "done")

        File.WriteAllText(Path.Combine(sCarpeta, "FALLIDO_Cobros.xls"), "")
        Check.AreEqual(GestorInformes.EstadosDeInforme.Fallido, oGestor.EstadoDeInforme(2, "Cobros.xls"), "failed")
        Check.IsTrue(Not File.Exists(Path.Combine(sCarpeta, "FALLIDO_Cobros.xls")), "failed file removed")
    End Sub

    ''' <summary>A layout is kept under the next number of its counter, listed by its type and deleted.</summary>
    <Test>
    Public Sub ConfiguracionImpresion_SeGuardaListaYBorra()
        StandInDatabase.Create("DBCentral")
        Dim oImpresion As New Impresion

        Dim iId As Integer = oImpresion.InsertaConfiguracionImpresion(2, 15, 1200, "Pegatinas A4 3x8", 5, 5, 70, 37, 3, 8, 1, 1, 9, "Regular", 1, 1, 10, 7, "visado")
        Check.AreEqual(1, iId, "first number of the counter")
        Dim dtConfiguraciones As DataTable = oImpresion.GetConfiguracionesImpresion(2)
        Check.AreEqual(1, dtConfiguraciones.Rows.Count, "layouts of type 2")
        Check.AreEqual("Pegatinas A4 3x8", CStr(dtConfiguraciones.Rows(0)("Descripcion_Configuracion")))
        Check.AreEqual(0, oImpresion.GetConfiguracionesImpresion(3).Rows.Count, "layouts of type 3")

        Check.AreEqual(1, oImpresion.EliminaConfiguracionImpresion(iId), "rows deleted")
        Check.AreEqual(0, oImpresion.GetConfiguracionesImpresion(2).Rows.Count, "after deleting")
    End Sub

End Class
