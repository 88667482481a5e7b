Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' 026 SolteVan.EvlaRex.Arquitectos on the server's database stand-in: the member's ficha
''' (FormFichaArquitecto) shows a member opened by number, and the certificates screen's renewal
''' (FirmaDigital.Renovar, which FormGestionCertificados calls) issues the waiting certificate.
''' </summary>
Public Class Part026Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>Member 7 (entity 10, Ana Pazos Rial), an architect.</summary>
    Private Shared Function BaseConColegiado() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 1, '10000000A');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Sexo, EsEmpleado, EsArquitecto, EsEncargante) VALUES (10, 'Ana', 'Pazos', 'Rial', 'M', 0, 1, 0);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (7, 10, 7, 1);" & vbLf)
        Return oDatabase
    End Function

    Private Shared Function Campo(Of T As Control)(ByVal frm As Control, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>The ficha opened by the member's number shows the number, NIF and name it loads, and no error, also with no permission set loaded.</summary>
    <Test>
    Public Sub FichaArquitectoLoadsMember()
        Dim oDatabase As DBProvider = BaseConColegiado()
        ' The user's rights, which the program reads at login: managing architects (2); and a member in each
        ' numbering range the ficha reads the next free numbers from (pending architects and firms go negative).
        StandInDatabase.Run(oDatabase,
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (-1, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (-9000, 10, 2);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (10000, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (20000, 10, 3);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (30000, 10, 4);" & vbLf &
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (1, 'Arquitectos', 2);" & vbLf &
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad) VALUES ('ana', '', 1, 10);" & vbLf &
            "INSERT INTO SEG_Permisos (Id_Nombre_Usuario, Id_Funcionalidad) VALUES ('ana', 1);" & vbLf)
        SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = New SolteVan.EvlaRex.Seguridad.Permisos("ana")
        ' Navision's database, beside the college's, where the ficha asks whether the member's visa is blocked.
        StandInDatabase.Run(Database.Item("DBCentralNavision"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        Dim iErrores As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iErrores += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New FormFichaArquitecto(7)
                frm.Show()
                GuiColores.Esperar()
                Check.AreEqual(0, iErrores, "no error shown")
                Check.AreEqual("7", Campo(Of TextBox)(frm, "WinTextBoxNumColegiado").Text, "member number")
                Dim ucPersona As Control = Campo(Of Control)(frm, "UcDatosPersona1")
                Check.AreEqual("10000000A", Campo(Of TextBox)(ucPersona, "WinTextBoxNIF").Text, "NIF")
                Check.AreEqual("Ana", Campo(Of TextBox)(ucPersona, "WinTextBoxNombre").Text, "name")
                Check.AreEqual("Pazos", Campo(Of TextBox)(ucPersona, "WinTextBoxPApellido").Text, "first surname")
            End Using
            ' With no permission set loaded it opens as well, its menu built to the last group.
            SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = Nothing
            Using frm As New FormFichaArquitecto(7)
                frm.Show()
                GuiColores.Esperar()
                Check.AreEqual(0, iErrores, "no error shown without permissions")
                Check.AreEqual(1, frm.WinContextMenu.Controls.Find("WinXPContextMenuItemTextRefrescar", True).Length, "the Otros group")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Renewal issues the entity's waiting certificate under the next number and empties the waiting
    ''' table; with none waiting it answers -1 and changes nothing.
    ''' </summary>
    <Test>
    Public Sub RenovarIssuesWaitingCertificate()
        Dim oDatabase As DBProvider = BaseConColegiado()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Certificados (Id_Certificado, Id_Entidad, Numero_Serie, Fecha_Inicio_Validez, Fecha_Fin_Validez) VALUES (4, 10, 'AA01', '2012-01-01', '2014-01-01');" & vbLf &
            "INSERT INTO Certificados_Renovacion (Id_Entidad, Numero_Serie, Fecha_Inicio_Validez, Fecha_Fin_Validez, Ruta_Certificado) VALUES (10, 'BB02', '2014-01-01', '2016-01-01', 'bb02.cer');" & vbLf)
        Dim oFirma As New FirmaDigital

        Check.AreEqual(-1, oFirma.Renovar(20, "test"), "nothing waiting for entity 20")
        Check.AreEqual(1, oFirma.Renovar(10, "test"), "renewed")

        Dim dSet As DataSet = oFirma.DameCertificados(10, False)
        Check.AreEqual(2, dSet.Tables("Certificados").Rows.Count, "certificates")
        Check.AreEqual("BB02", CStr(dSet.Tables("Certificados").Rows(1)("Numero_Serie")), "new serial")
        Check.AreEqual(5, CInt(dSet.Tables("Certificados").Rows(1)("Id_Certificado")), "next number")
        Check.AreEqual(0, dSet.Tables("CertificadosRenovacion").Rows.Count, "nothing left waiting")
        Check.AreEqual(-1, oFirma.Renovar(10, "test"), "nothing more to renew")
    End Sub

End Class
