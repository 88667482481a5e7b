' Tests FormProteccionContrasena against a new DBCentral in each test. Pantalla stores the
' ProteccionContrasena preference through Utilidades, or leaves it unset, then shows the form. The
' tests click its radio buttons and buttons and read the preference back with
' Utilidades.DameValorDeAtributo after each step.
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.TorneRa.Seguridad

''' <summary>
''' 024 SolteVan.TorneRa.Seguridad: the password protection screen shows the stored preference
''' ProteccionContrasena, saves each option clicked at once and, on Cancel, writes back the value it read.
''' </summary>
Public Class Part024Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' Passing Nothing stores no preference, which the last test uses to make the load fail. The
    ''' form is shown and pending messages run before it is returned, and the caller must close or
    ''' dispose it.
    ''' </summary>
    Private Shared Function Pantalla(ByVal sValorGuardado As String) As FormProteccionContrasena
        StandInDatabase.Create("DBCentral")
        If sValorGuardado IsNot Nothing Then Utilidades.ActualizaValorDeAtributo("ProteccionContrasena", sValorGuardado)
        Dim frm As New FormProteccionContrasena
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Private Shared Function Control(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        ' Looks only at the form's direct children, by name. ControlCollection returns Nothing for
        ' a missing key, so a wrong name fails later with a NullReferenceException.
        Return DirectCast(frm.Controls(sNombre), T)
    End Function

    <Test>
    Public Sub CancelarDevuelveElValorLeido()
        Dim frm As FormProteccionContrasena = Pantalla("1")
        Check.IsTrue(Control(Of RadioButton)(frm, "WinRadioHabilitar").Checked AndAlso Not Control(Of RadioButton)(frm, "WinRadioDeshabilitar").Checked, "enabled at load")

        Control(Of RadioButton)(frm, "WinRadioDeshabilitar").PerformClick()
        ' The radio click alone has saved "0", before any button is pressed.
        Check.AreEqual("0", Utilidades.DameValorDeAtributo("ProteccionContrasena"), "saved on click")

        Control(Of Button)(frm, "WinButtonCancelar").PerformClick()
        ' Cancel brings back "1", the value read at load, not the last option clicked.
        Check.AreEqual("1", Utilidades.DameValorDeAtributo("ProteccionContrasena"), "value read at load, back")
        Check.IsTrue(frm.IsDisposed, "closed")
    End Sub

    <Test>
    Public Sub AceptarDejaLaOpcionPulsada()
        Using frm As FormProteccionContrasena = Pantalla("0")
            Check.IsTrue(Control(Of RadioButton)(frm, "WinRadioDeshabilitar").Checked AndAlso Not Control(Of RadioButton)(frm, "WinRadioHabilitar").Checked, "disabled at load")

            Control(Of RadioButton)(frm, "WinRadioHabilitar").PerformClick()
            Control(Of Button)(frm, "WinButtonAceptar").PerformClick()
            Check.AreEqual("1", Utilidades.DameValorDeAtributo("ProteccionContrasena"), "kept")
        End Using
    End Sub

    ''' <summary>With no preference saved yet, the load fails (shown as an error) and leaves no option chosen.</summary>
    <Test>
    Public Sub SinPreferenciaGuardadaNoMarcaNinguna()
        Dim iErrores As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             ' Error boxes shown while Pantalla loads the form are
                                             ' counted and closed, so Show and DoEvents can
                                             ' return.
                                             If TypeOf frmAbierto Is WinMsgForm Then iErrores += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As FormProteccionContrasena = Pantalla(Nothing)
                Check.AreEqual(1, iErrores, "error shown")
                Check.IsTrue(Not Control(Of RadioButton)(frm, "WinRadioHabilitar").Checked AndAlso Not Control(Of RadioButton)(frm, "WinRadioDeshabilitar").Checked, "no option")
            End Using
        End Using
    End Sub

End Class
