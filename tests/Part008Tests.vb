' Opens FormConfirmacionAvisado with a message and the flags True, False, then reads the form's
' state. It checks the shown recipient, the HTML message, that the message control is disabled,
' that the edit notice is hidden, and that the accept and confirm buttons follow the flags. A
' timer closes and counts any WinMsgForm that appears, so an error dialog neither blocks the test
' nor goes unnoticed.
Imports Gui.Forms
Imports SolteVan.TorneRa.Avisos

''' <summary>
''' 008 SolteVan.TorneRa.Avisos: in TorneRa an aviso's confirmation shows the aviso's message and
''' data for reading only, with its accept and confirm buttons enabled as its caller asks.
''' </summary>
Public Class Part008Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    <Test>
    Public Sub ConfirmacionMuestraElAvisoSinEditarlo()
        StandInDatabase.Create("DBCentral")
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             ' Exit For limits each tick to closing one message
                                             ' form, and each one closed adds to the count checked
                                             ' below.
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New FormConfirmacionAvisado(5, "colegiado@tortafen.test", "Visados", "Correo", 3, "<p>Visado listo</p>", True, False)
                frm.Show()
                GuiColores.Esperar()
                Check.AreEqual(0, iMensajes, "no error shown")
                Check.AreEqual("colegiado@tortafen.test", frm.Controls.Find("WinTextBoxDestinatario", True)(0).Text, "recipient")
                Check.IsTrue(frm.UcHtmlMensaje.DocumentHTML.Contains("Visado listo"), "message")
                Check.IsTrue(Not frm.UcHtmlMensaje.Enabled, "message not editable")
                Check.IsTrue(Not frm.WinLabelPuedeEditarElAviso.Visible, "no edit notice")
                ' Joining both Enabled values checks the pair in one assertion: "True False"
                ' matches the constructor's last two arguments.
                Check.AreEqual("True False", frm.Controls.Find("buttonAceptar", True)(0).Enabled & " " & frm.WinButtonConfirmar.Enabled, "accept and confirm as the caller asks")
            End Using
        End Using
    End Sub

End Class
