Imports Gui.Forms
Imports SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' 023 SolteVan.TorneRa.RegistroDocumental: the store dialog of a report (ExportarARtfODoc's FormAlmacenarRTF)
''' writes the report's RTF to the folder and name given and closes, and refuses a name holding a slash;
''' UtilidadesCE opens TorneRa's technical data screen that the document's entry date and work call for.
''' </summary>
Public Class Part023Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    Private Shared Function Control(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    Private Shared Function Dialogo(ByVal sRtf As String, ByVal sCarpeta As String, ByVal sNombre As String) As FormAlmacenarRTF
        Dim frm As New FormAlmacenarRTF(sRtf)
        frm.Show()
        Application.DoEvents()
        Control(Of TextBox)(frm, "textBoxCarpeta").Text = sCarpeta
        Control(Of TextBox)(frm, "textBoxNombreFichero").Text = sNombre
        Return frm
    End Function

    Private Shared Function Carpeta() As String
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Part023-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCarpeta)
        Return sCarpeta
    End Function

    <Test>
    Public Sub AlmacenarGuardaElRtfDelInforme()
        Dim sCarpeta As String = Carpeta()
        Dim frm As FormAlmacenarRTF = Dialogo("{\rtf1 Informe de visado}", sCarpeta, "informe")

        Control(Of Button)(frm, "butonAlmacenar").PerformClick()

        Check.AreEqual("{\rtf1 Informe de visado}", File.ReadAllText(Path.Combine(sCarpeta, "informe.rtf")), "file written")
        Check.IsTrue(frm.IsDisposed, "closed")
    End Sub

    ''' <summary>A name with a slash is refused with a message; nothing is written and the dialog stays open.</summary>
    <Test>
    Public Sub AlmacenarRechazaNombreConBarra()
        Dim sCarpeta As String = Carpeta()
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As FormAlmacenarRTF = Dialogo("{\rtf1 x}", sCarpeta, "sub/informe")
                Control(Of Button)(frm, "butonAlmacenar").PerformClick()
                Check.AreEqual(1, iMensajes, "message shown")
                Check.AreEqual(0, Directory.GetFiles(sCarpeta).Length, "nothing written")
                Check.IsTrue(Not frm.IsDisposed, "still open")
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Before the general calculation (entry in 2005) with no complexity calculation, a work other than
    ''' building (type 2) opens TorneRa's other-works screen; a building work (type 1) the building base screen.
    ''' </summary>
    <Test>
    Public Sub DatosTecnicosAnterioresAlCalculoGeneral()
        StandInDatabase.Create("DBCentral")
        Using frm As Gui.Forms.WinForm = UtilidadesCE.IrADatosTecnicos(#3/1/2005#, 1, 2, "E-1", 2, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado, 0, 5, 1)
            Check.IsTrue(TypeOf frm Is FormDatosTecnicosOtrosTrabajos, "other works: " & If(frm Is Nothing, "Nothing", frm.GetType().FullName))
        End Using
        Using frm As Gui.Forms.WinForm = UtilidadesCE.IrADatosTecnicos(#3/1/2005#, 1, 2, "E-1", 1, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado, 0, 5, 1)
            Check.IsTrue(TypeOf frm Is FormDatosTecnicosEdificacion, "building: " & If(frm Is Nothing, "Nothing", frm.GetType().FullName))
        End Using
    End Sub

End Class
