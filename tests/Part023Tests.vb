' Exercises TorneRa's document-register screens on their own. Each test builds a form, fills its
' controls by name, presses buttons with PerformClick or calls a private method by reflection,
' then checks files or database rows. Store tests work in a new temporary folder from Carpeta and
' open FormAlmacenarRTF through Dialogo. The route and professional tests load schema\Servidor.sql
' into DBCentral next to a freshly created DBCache and insert only the rows each case needs.
' Message boxes raised during a click are closed or answered by a 100 ms timer so that the click
' can return.
Imports Gui.Forms
Imports SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' 023 SolteVan.TorneRa.RegistroDocumental: the store dialog of a report (ExportarARtfODoc's FormAlmacenarRTF)
''' writes the report's RTF to the folder and name given and closes, and refuses a name holding a slash;
''' UtilidadesCE opens TorneRa's technical data screen that the document's entry date and work call for.
''' </summary>
Public Class Part023Tests

    ''' <summary>
    ''' Runs before any test of the class, so GuiColores.Cargar precedes every form built here.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' Finds a control by name anywhere under the form and casts it to T. A missing name throws
    ''' IndexOutOfRangeException and a wrong T throws InvalidCastException, so a test fails at the
    ''' lookup.
    ''' </summary>
    Private Shared Function Control(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>
    ''' Builds the store dialog around the RTF text, shows it, then fills the folder and file name.
    ''' The caller owns the returned form and must close or dispose it.
    ''' </summary>
    Private Shared Function Dialogo(ByVal sRtf As String, ByVal sCarpeta As String, ByVal sNombre As String) As FormAlmacenarRTF
        Dim frm As New FormAlmacenarRTF(sRtf)
        frm.Show()
        ' Lets the messages queued by Show run before the text boxes are set.
        Application.DoEvents()
        Control(Of TextBox)(frm, "textBoxCarpeta").Text = sCarpeta
        Control(Of TextBox)(frm, "textBoxNombreFichero").Text = sNombre
        Return frm
    End Function

    Private Shared Function Carpeta() As String
        ' Makes a new folder on each call under the temp path's TorneRa.Tests. The GUID in "N"
        ' format (32 hex digits, no hyphens) keeps tests from seeing each other's files, so each
        ' folder starts empty.
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Part023-" & Guid.NewGuid().ToString("N"))
        ' CreateDirectory also creates the TorneRa.Tests parent when it is missing, and does
        ' nothing if the folder already exists.
        Directory.CreateDirectory(sCarpeta)
        Return sCarpeta
    End Function

    <Test>
    Public Sub AlmacenarGuardaElRtfDelInforme()
        Dim sCarpeta As String = Carpeta()
        ' The name is given without an extension, while the file expected below is informe.rtf, so
        ' the dialog adds .rtf itself.
        Dim frm As FormAlmacenarRTF = Dialogo("{\rtf1 Informe de visado}", sCarpeta, "informe")

        Control(Of Button)(frm, "butonAlmacenar").PerformClick()

        Check.AreEqual("{\rtf1 Informe de visado}", File.ReadAllText(Path.Combine(sCarpeta, "informe.rtf")), "file written")
        ' Not in a Using: the dialog is expected to close itself after storing, and IsDisposed
        ' shows whether it did.
        Check.IsTrue(frm.IsDisposed, "closed")
    End Sub

    ''' <summary>A name with a slash is refused with a message; nothing is written and the dialog stays open.</summary>
    <Test>
    Public Sub AlmacenarRechazaNombreConBarra()
        Dim sCarpeta As String = Carpeta()
        Dim iMensajes As Integer
        ' Counts and closes the message the slash causes, one box per tick, leaving the loop after
        ' Close because OpenForms has changed.
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As FormAlmacenarRTF = Dialogo("{\rtf1 x}", sCarpeta, "sub/informe")
                Control(Of Button)(frm, "butonAlmacenar").PerformClick()
                ' Read after PerformClick returns, so the message had to appear and be closed
                ' during the click.
                Check.AreEqual(1, iMensajes, "message shown")
                ' Carpeta created the folder empty, so any file here would come from the refused
                ' store.
                Check.AreEqual(0, Directory.GetFiles(sCarpeta).Length, "nothing written")
                Check.IsTrue(Not frm.IsDisposed, "still open")
            End Using
        End Using
    End Sub

    ''' <summary>Answering No to overwriting an existing file keeps the file, and the dialog stays open.</summary>
    <Test>
    Public Sub AlmacenarNoSobrescribeSiSeRespondeNo()
        ' An existing informe.rtf with known text, so that an overwrite would show in the check
        ' below.
        Dim sFichero As String = Path.Combine(Carpeta(), "informe.rtf")
        File.WriteAllText(sFichero, "anterior")
        Using oRespuesta As New Timer With {.Interval = 100}
            AddHandler oRespuesta.Tick, Sub()
                                            For Each frmAbierto As Form In Application.OpenForms
                                                ' DialogResult is set to No before Close, so the
                                                ' code that asked about overwriting reads No as the
                                                ' answer.
                                                If TypeOf frmAbierto Is WinMsgForm Then frmAbierto.DialogResult = DialogResult.No : frmAbierto.Close() : Exit For
                                            Next
                                        End Sub
            oRespuesta.Start()
            ' Same folder and name as the existing file, so the store has to ask about
            ' overwriting.
            Using frm As FormAlmacenarRTF = Dialogo("{\rtf1 nuevo}", Path.GetDirectoryName(sFichero), "informe")
                Control(Of Button)(frm, "butonAlmacenar").PerformClick()
                Check.AreEqual("anterior", File.ReadAllText(sFichero), "file kept")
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
        ' Both calls share every argument except the fifth, the work type: 2 here and 1 below.
        ' #3/1/2005# is 1 March 2005, because VB date literals put the month first.
        Using frm As Gui.Forms.WinForm = UtilidadesCE.IrADatosTecnicos(#3/1/2005#, 1, 2, "E-1", 2, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado, 0, 5, 1)
            ' TypeOf on Nothing is False, so a missing screen fails here, and the message names
            ' the type actually returned or Nothing. Using skips Dispose when the value is
            ' Nothing.
            Check.IsTrue(TypeOf frm Is FormDatosTecnicosOtrosTrabajos, "other works: " & If(frm Is Nothing, "Nothing", frm.GetType().FullName))
        End Using
        Using frm As Gui.Forms.WinForm = UtilidadesCE.IrADatosTecnicos(#3/1/2005#, 1, 2, "E-1", 1, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado, 0, 5, 1)
            Check.IsTrue(TypeOf frm Is FormDatosTecnicosEdificacion, "building: " & If(frm Is Nothing, "Nothing", frm.GetType().FullName))
        End Using
    End Sub

    ''' <summary>
    ''' After a save, the case file's routes under the program's folder become relative, also those that
    ''' the query lists after a file without a route; that one keeps no route.
    ''' </summary>
    <Test>
    Public Sub ActualizarRutasAbsolutasPasaLasRutasNulas()
        ' DBCache is created fresh. DBCentral is then taken from Database.Item and given the
        ' server schema.
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        Dim oCentral As Generic.Databases.DBProvider = Generic.Databases.Database.Item("DBCentral")
        StandInDatabase.Run(oCentral, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        ' File 1 has a NULL route and file 2 an absolute route under Application.StartupPath. The
        ' same rows go to both databases, and the cache links both files to structure 5 of case
        ' file 40.
        Dim sArchivos As String = "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (1, NULL);" & vbLf &
                                  "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (2, '" & Application.StartupPath & "\docs\memoria.pdf');" & vbLf
        StandInDatabase.Run(oCentral, sArchivos)
        StandInDatabase.Run(oCache, sArchivos &
                                    "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura) VALUES (40, 1, 5);" & vbLf &
                                    "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (5, 1);" & vbLf &
                                    "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (5, 2);" & vbLf)

        Using frm As New FormEstructuraDocumental()
            ' Selects case file 40, whose structure lists files 1 and 2.
            frm.m_iIdExpediente = 40
            ' ActualizarRutasAbsolutas is a private instance method of
            ' FormEstructuraDocumentalCode, so it is called by reflection on an instance that
            ' wraps the form. Invoke is passed Nothing because the method takes no arguments.
            GetType(FormEstructuraDocumentalCode).GetMethod("ActualizarRutasAbsolutas", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New FormEstructuraDocumentalCode(frm), Nothing)
        End Using
        Using dbCmd As IDbCommand = oCentral.NewCommand("SELECT Ruta FROM Archivos WHERE Id_Archivo = 2")
            ' Application.StartupPath and its separator are removed from the route, leaving it
            ' relative to the program folder.
            Check.AreEqual("docs\memoria.pdf", CStr(oCentral.GetScalarFromQuery(dbCmd)), "relative route")
        End Using
        Using dbCmd As IDbCommand = oCentral.NewCommand("SELECT COUNT(*) FROM Archivos WHERE Id_Archivo = 1 AND Ruta IS NULL")
            ' The NULL route is still NULL and the row still exists.
            Check.AreEqual(1, CInt(oCentral.GetScalarFromQuery(dbCmd)), "no route")
        End Using
    End Sub

    ''' <summary>
    ''' A fixed professional handed to the form. Its id of 77 is what the last check expects in
    ''' Documentos_Profesionales.
    ''' </summary>
    Private Class Profesional
        Implements SolteVan.EvlaRex.Entidades.IProfesional
        Public ReadOnly Property IdProfesional() As Integer Implements SolteVan.EvlaRex.Entidades.IProfesional.IdProfesional
            Get
                Return 77
            End Get
        End Property
    End Class

    ''' <summary>
    ''' TorneRa's registration of a professional on a document offers the studio's types of professional
    ''' (a red prive document, its own), and registers the professional on the document.
    ''' </summary>
    <Test>
    Public Sub AltaProfesionalRegistersTheProfessionalOnTheDocument()
        ' Both databases in one folder: the cache's, and the server's beside it.
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        Dim oCentral As Generic.Databases.DBProvider = Generic.Databases.Database.Item("DBCentral")
        ' Case file 40 with the code E40, which the form later shows in textboxExpediente as
        ' E40,1.
        StandInDatabase.Run(oCentral, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")) &
                                      "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (40, 'E40');" & vbLf)
        Dim sTipos As New Text.StringBuilder
        ' Each array holds the id, the name and the Red_Prive flag: type 1 has flag 0, and types 2
        ' and 3 have flag 1. The names are stored under ResourcesPool.ActualLanguage.
        For Each asTipo As String() In {New String() {"1", "Proyectista", "0"}, New String() {"2", "Director", "1"}, New String() {"3", "Otro", "1"}}
            sTipos.Append("INSERT INTO TIPOS_Profesionales (Id_Tipo_Profesional, Red_Prive, Bitacora_Previa, Fecha_Inicial) VALUES (" & asTipo(0) & ", " & asTipo(2) & ", 0, '2000-01-01 00:00:00');" & vbLf)
            sTipos.Append("INSERT INTO TIPOS_Profesionales_Idiomas (Nombre, Id_Tipo_Profesional, id_idioma) VALUES ('" & asTipo(1) & "', " & asTipo(0) & ", " & Generic.Resources.ResourcesPool.ActualLanguage & ");" & vbLf)
        Next
        ' Types 1 and 2 are grouped under agrupador 10; type 3 belongs to no group.
        sTipos.Append("INSERT INTO TIPOS_Profesionales_Agrupados (Id_Tipo_Profesional, Id_Agrupador_De_tipos) VALUES (1, 10);" & vbLf)
        sTipos.Append("INSERT INTO TIPOS_Profesionales_Agrupados (Id_Tipo_Profesional, Id_Agrupador_De_tipos) VALUES (2, 10);" & vbLf)
        StandInDatabase.Run(oCache, sTipos.ToString())
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"

        Using frm As New FormAltaProfesional(New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente(), New Profesional(), New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento())
            frm.IdExpediente = 40
            frm.IdDocumento = 1
            ' Setting IsRedPrive before Show is the only difference from the second form below.
            frm.IsRedPrive = True
            frm.Show()
            Application.DoEvents()
            ' The combo's first item is its empty choice.
            Check.AreEqual(3, Control(Of WinComboBox)(frm, "ComboSubTipo").Items.Count, "the red prive types")
            ' Index 1 is the first real type after the empty choice.
            Check.AreEqual("Director", Control(Of WinComboBox)(frm, "ComboSubTipo").Items(1).ToString(), "the red prive's first type")
        End Using
        Using frm As New FormAltaProfesional(New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente(), New Profesional(), New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento())
            frm.IdExpediente = 40
            frm.IdDocumento = 1
            frm.Show()
            Application.DoEvents()
            ' The document box joins the case file's code and the document id with a comma.
            Check.AreEqual("E40,1", Control(Of TextBox)(frm, "textboxExpediente").Text, "the document")
            Dim oCombo As WinComboBox = Control(Of WinComboBox)(frm, "ComboSubTipo")
            Check.AreEqual(3, oCombo.Items.Count, "the studio's types")
            Check.AreEqual("Proyectista", oCombo.Items(1).ToString(), "the studio's first type")
            ' Selects by value: 2 is Director's Id_Tipo_Profesional in the rows inserted above.
            oCombo.SelectedValue = 2
            Control(Of Button)(frm, "buttonAceptar").PerformClick()
            Check.IsTrue(frm.IsDisposed, "closed")
        End Using
        Using dbCmd As IDbCommand = oCentral.NewCommand("SELECT Id_Profesional FROM Documentos_Profesionales WHERE Id_Expediente = 40 AND Id_Documento = 1")
            ' 77 comes from Profesional.IdProfesional, so the row was written for the professional
            ' passed to the form.
            Check.AreEqual(77, CInt(oCentral.GetScalarFromQuery(dbCmd)), "registered on the document")
        End Using
    End Sub

End Class
