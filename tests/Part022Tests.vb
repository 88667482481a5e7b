' Drives the person card FormFichaPersona against a freshly created DBCentral. Each test inserts a
' person with Entidad.InsertPersona, opens the card, fires one context-menu item and then checks
' the database and what the card showed. A 100 ms WinForms timer counts and closes the WinMsgForm
' boxes that appear while the click runs, so the click returns and the test knows how many
' messages came. The user-creation test also sets shared static user state and the TORNERA flag
' before opening the card, and resets the flag and the owner state in Finally.
Imports System.Reflection
Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.TorneRa.Entidades

''' <summary>
''' 022 SolteVan.TorneRa.Entidades: TorneRa's person card deletes a stored person from its menu, and
''' keeps one that is an architect; for an owner it gives the person a system user through TorneRa's
''' new-user dialog.
''' </summary>
Public Class Part022Tests

    ''' <summary>
    ''' Runs before any test of the class touches it, so GuiColores.Cargar has run before any card
    ''' is built.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>Opens the person's card, clicks its menu item Eliminar; returns the messages shown and whether the card closed.</summary>
    Private Shared Function Eliminar(ByVal iIdEntidad As Integer, ByRef bCerrada As Boolean) As Integer
        ' Counts the WinMsgForm boxes the timer closes, and is returned as the number of messages
        ' the deletion showed.
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            ' Each tick closes at most one box. Exit For stops the loop right after Close, because
            ' Close removes the form from Application.OpenForms and a For Each that went on over
            ' the changed collection would fail.
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            ' Started before the card opens, because the message comes during the click. A
            ' WinForms timer ticks on the UI thread only while messages are pumped, such as inside
            ' the loop of a box shown with ShowDialog.
            oCierre.Start()
            Using frm As New FormFichaPersona(iIdEntidad)
                frm.Show()
                GuiColores.Esperar()
                ' Controls.Find with True also searches nested controls. Taking (0) throws if the
                ' item is missing, so a renamed item fails here instead of the click being
                ' skipped.
                Dim oItem As Control = frm.WinContextMenu.Controls.Find("WinXPContextMenuItemTextEliminar", True)(0)
                ' The menu item is held as a plain Control, so its protected OnClick is invoked
                ' through reflection to raise Click as a user's click would.
                GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oItem, New Object() {EventArgs.Empty})
                GuiColores.Esperar()
                ' Read inside the Using, before its Dispose runs, so IsDisposed is True only if
                ' the card closed itself after the deletion.
                bCerrada = frm.IsDisposed
            End Using
        End Using
        Return iMensajes
    End Function

    ''' <summary>
    ''' Counts the rows in DATOS_ENTIDADES_Personas. CInt converts whatever numeric type the
    ''' provider returns for COUNT(*).
    ''' </summary>
    Private Shared Function Personas(ByVal oDatabase As DBProvider) As Integer
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM DATOS_ENTIDADES_Personas")
            Return CInt(oDatabase.GetScalarFromQuery(dbCmd))
        End Using
    End Function

    <Test>
    Public Sub FichaPersonaEliminaLaPersona()
        ' A fresh DBCentral per test, so after the deletion the count starts from the one person
        ' inserted next.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim iIdEntidad As Integer = New Entidad().InsertPersona("32000111K", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, False, False, "", "prueba")
        Dim bCerrada As Boolean

        Check.AreEqual(1, Eliminar(iIdEntidad, bCerrada), "deletion told")
        Check.AreEqual(0, Personas(oDatabase), "person deleted")
        Check.IsTrue(bCerrada, "card closed")
    End Sub

    ''' <summary>A person who is an architect (ARQ_Colegiados) is kept, and the card says so and stays open.</summary>
    <Test>
    Public Sub FichaPersonaNoEliminaUnArquitecto()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' Same person as in the first test except the eighth argument, which is True here.
        Dim iIdEntidad As Integer = New Entidad().InsertPersona("32000111K", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, True, False, "", "prueba")
        ' Ties this entity's id to a row in ARQ_Colegiados; it is this link that the deletion must
        ' respect.
        StandInDatabase.Run(oDatabase, "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (7, " & iIdEntidad & ", 1);" & vbLf)
        Dim bCerrada As Boolean

        Check.AreEqual(1, Eliminar(iIdEntidad, bCerrada), "architect told")
        Check.AreEqual(1, Personas(oDatabase), "person kept")
        Check.IsTrue(Not bCerrada, "card open")
    End Sub

    ''' <summary>The owner gives a stored person a login: the dialog comes with the person's NIF, and the user is saved.</summary>
    <Test>
    Public Sub FichaPersonaCreaElUsuarioDelSistema()
        ' Only creates DBCentral; the provider is not kept because the result is read through
        ' Usuarios instead of SQL.
        StandInDatabase.Create("DBCentral")
        ' The client's cache (local file), where the dialog reads the college's branches, beside it.
        StandInDatabase.Run(Database.Item("DBCache"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "TorneRa.sql")))
        Dim iIdEntidad As Integer = New Entidad().InsertPersona("32000111K", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, False, False, "", "prueba")
        Dim sNifDelDialogo As String = Nothing
        Dim iMensajes As Integer
        ' Static state that the card reads when it offers user creation. It stays set until
        ' Finally resets the owner flag.
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "prueba"
        Constantes.TORNERA = True
        Try
            Using oDialogo As New Timer With {.Interval = 100}
                AddHandler oDialogo.Tick, Sub()
                                              For Each frmAbierto As Form In Application.OpenForms
                                                  ' Only the visible dialog is filled. The handler
                                                  ' reads the NIF the card passed in, types user,
                                                  ' password and its confirmation, then presses
                                                  ' Aceptar. A later tick closes the message that
                                                  ' follows.
                                                  If TypeOf frmAbierto Is SolteVan.TorneRa.Seguridad.FormAltaUsuarioTorneRa AndAlso frmAbierto.Visible Then
                                                      sNifDelDialogo = frmAbierto.Controls.Find("WinTextBoxNIF", True)(0).Text
                                                      frmAbierto.Controls.Find("WinTextBoxUsuario", True)(0).Text = "apereira"
                                                      frmAbierto.Controls.Find("WinTextBoxContrasena", True)(0).Text = "clave1"
                                                      frmAbierto.Controls.Find("WinTextBoxConfirmar", True)(0).Text = "clave1"
                                                      DirectCast(frmAbierto.Controls.Find("WinButtonAceptar", True)(0), Button).PerformClick()
                                                      Exit For
                                                  ElseIf TypeOf frmAbierto Is WinMsgForm Then
                                                      iMensajes += 1 : frmAbierto.Close() : Exit For
                                                  End If
                                              Next
                                          End Sub
                oDialogo.Start()
                Using frm As New FormFichaPersona(iIdEntidad)
                    frm.Show()
                    GuiColores.Esperar()
                    ' Same reflection click as in Eliminar, here on the CrearUsuario item.
                    Dim oItem As Control = frm.WinContextMenu.Controls.Find("WinXPContextMenuItemTextCrearUsuario", True)(0)
                    GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oItem, New Object() {EventArgs.Empty})
                    GuiColores.Esperar()
                End Using
            End Using
        Finally
            ' Reset even if the card throws, since these statics are shared by every later test.
            Constantes.TORNERA = False
            SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = False
        End Try

        Check.AreEqual("32000111K", sNifDelDialogo, "NIF of the person")
        Check.AreEqual(1, iMensajes, "user created told")
        ' Checks through the server component that the login typed in the dialog is now tied to
        ' the entity id.
        Check.AreEqual("apereira", New SolteVan.ComponentesDeServidor.Seguridad.Usuarios().GetUsuarioDeEntidad(iIdEntidad), "user of the person")
    End Sub

End Class
