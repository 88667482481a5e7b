Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.Avisos

''' <summary>
''' 027 SolteVan.EvlaRex.Avisos: the acuse de recibo of an aviso (FormAvisosAcuseRecibo) saved in the
''' queue and in the avisos sent, and the automatic series screen (FormSecuenciaAvisosAutomatica)
''' opened with its range, on the server's database stand-in.
''' </summary>
Public Class Part027Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    Private Shared Function Campo(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>Picks the acuse state, ticks or unticks the follow-up aviso and accepts; returns the errors shown.</summary>
    Private Shared Function Acuse(ByVal frm As FormAvisosAcuseRecibo, ByVal sEstado As String, ByVal bAvisoAlColegiado As Boolean) As Integer
        Dim iErrores As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iErrores += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            frm.Show()
            GuiColores.Esperar()
            Campo(Of WinComboBox)(frm, "WinComboBoxTipoAcuse").SelectedValue = sEstado
            Campo(Of CheckBox)(frm, "WinCheckBoxGenerarAvisoAlColegiado").Checked = bAvisoAlColegiado
            Campo(Of Button)(frm, "buttonAceptar").PerformClick()
            GuiColores.Esperar()
        End Using
        Return iErrores
    End Function

    Private Shared Function AcuseGuardado(ByVal oDatabase As DBProvider, ByVal sTabla As String) As Object
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Acuse_Recibo FROM " & sTabla & " WHERE Id_Aviso = 5")
            Return oDatabase.GetScalarFromQuery(dbCmd)
        End Using
    End Function

    Private Shared Function NuevaBase() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO COLA_AVISOS_PENDIENTES (Id_Aviso) VALUES (5);" & vbLf &
            "INSERT INTO HISTO_AVISOS (Id_Aviso) VALUES (5);" & vbLf)
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        Return oDatabase
    End Function

    ''' <summary>The state picked is saved on the aviso, waiting or sent, and the dialog closes with OK.</summary>
    <Test>
    Public Sub AcuseReciboIsSavedOnTheAviso()
        Dim oDatabase As DBProvider = NuevaBase()
        Using frm As New FormAvisosAcuseRecibo(1, 5, 7, 2, "REF", "Destino", "Serie", "")
            Check.AreEqual(0, Acuse(frm, "2", False), "no error shown")
            Check.AreEqual(DialogResult.OK, frm.DialogResult, "accepted")
        End Using
        Check.AreEqual(2, CInt(AcuseGuardado(oDatabase, "COLA_AVISOS_PENDIENTES")), "in the queue")
        Check.AreEqual(2, CInt(AcuseGuardado(oDatabase, "HISTO_AVISOS")), "in the avisos sent")
    End Sub

    ''' <summary>A follow-up aviso to the member asks for a positive or negative acuse: with none, nothing is saved.</summary>
    <Test>
    Public Sub AvisoAlColegiadoWithoutAcuseIsRefused()
        Dim oDatabase As DBProvider = NuevaBase()
        Using frm As New FormAvisosAcuseRecibo(1, 5, 7, 2, "REF", "Destino", "Serie", "")
            Check.AreEqual(1, Acuse(frm, "0", True), "error shown")
            Check.IsTrue(frm.DialogResult <> DialogResult.OK, "the dialog stays open")
        End Using
        Check.IsTrue(IsDBNull(AcuseGuardado(oDatabase, "COLA_AVISOS_PENDIENTES")), "nothing saved")
    End Sub

    ''' <summary>The automatic series opens on the colegiados' first aviso, back from today by the configured days.</summary>
    <Test>
    Public Sub SecuenciaAutomaticaOpensOnTheConfiguredDays()
        ' The number box writes its number in the currency format of the college's culture.
        Dim oCultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Using frm As New FormSecuenciaAvisosAutomatica
                frm.Show()
                GuiColores.Esperar()
                Check.AreEqual("30", Campo(Of TextBox)(frm, "textboxNumeroDias").Text, "days from the configuration")
                Check.AreEqual(Today.AddDays(-30), Campo(Of DateTimePicker)(frm, "dtFechaPartida").Value.Date, "from")
                Check.AreEqual(Today, Campo(Of DateTimePicker)(frm, "dtFechaHasta").Value.Date, "to")
                Check.IsTrue(Campo(Of RadioButton)(frm, "WinRadioButtonColegiado").Checked, "colegiados")
                Check.IsTrue(Campo(Of RadioButton)(frm, "RadioPrimerAviso").Checked, "first aviso")
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCultura
        End Try
    End Sub

End Class
