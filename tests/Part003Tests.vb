Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' 003 SolteVan.ComponentesDeServidor.Seguridad on the database stand-in: AdminSeguridad adds a
''' functionality, grants it to a user and checks it; it validates a user's password and tells owners
''' apart; Usuarios registers a user; FirmaDigital finds the entity of a certificate.
''' </summary>
Public Class Part003Tests

    ''' <summary>A new server database with the active user ana (password hash "h-ana") and the inactive baja.</summary>
    Private Shared Function NuevaBase() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad) VALUES ('ana', 'h-ana', 1, 10);" & vbLf &
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad) VALUES ('baja', 'h-baja', 0, 11);" & vbLf)
        Return oDatabase
    End Function

    ''' <summary>Functionalities are numbered by counter 4, keyed 2^id; the user holds only what was granted.</summary>
    <Test>
    Public Sub PermisoConcedidoSeCompruebaPorSuClave()
        NuevaBase()
        Dim oAdmin As New AdminSeguridad()
        oAdmin.AnadirFuncionalidad("Visar", 2, "Visado de documentos", "admin")
        oAdmin.AnadirFuncionalidad("Retener", 2, "Retención de documentos", "admin")

        oAdmin.ActualizarPermisos("ana", PermisoNuevo(1), Nothing, 1, "admin")

        Check.IsTrue(oAdmin.ExisteUsuario("ana"), "user exists")
        Check.IsTrue(oAdmin.bCompruebaFuncionalidadUsuario("ana", 2), "granted functionality (2^1)")
        Check.IsTrue(Not oAdmin.bCompruebaFuncionalidadUsuario("ana", 4), "functionality not granted (2^2)")
        Check.AreEqual(2L, CLng(oAdmin.GetPermisosDeUsuario("ana")), "sum of the user's keys")
    End Sub

    ''' <summary>Granting a permission the user already holds is refused with its own message.</summary>
    <Test>
    Public Sub PermisoRepetidoSeRechaza()
        NuevaBase()
        Dim oAdmin As New AdminSeguridad()
        oAdmin.AnadirFuncionalidad("Visar", 2, "Visado de documentos", "admin")
        oAdmin.ActualizarPermisos("ana", PermisoNuevo(1), Nothing, 1, "admin")

        Dim ex As LogSavedException = Check.Throws(Of LogSavedException)(Sub() oAdmin.ActualizarPermisos("ana", PermisoNuevo(1), Nothing, 1, "admin"))

        Check.AreEqual("Se esta intentando añadir un permiso que ya existe.", ex.Message, "message")
    End Sub

    ''' <summary>A new user is found by name and by entity, with its delegation's code; its name is taken once only.</summary>
    <Test>
    Public Sub UsuarioNuevoSeEncuentraConSuDelegacion()
        Dim oDatabase As DBProvider = NuevaBase()
        StandInDatabase.Run(oDatabase, "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (3, 'COR');" & vbLf)
        Dim oUsuarios As New Usuarios()

        Check.IsTrue(oUsuarios.NuevoUsuario("luis", "h-luis", 20, True, 3, "admin"), "stored")

        Check.IsTrue(oUsuarios.ExisteUsuarioByNombreUsuario("luis"), "by name")
        Check.IsTrue(oUsuarios.ExisteUsuarioByIdEntidad(20), "by entity")
        Check.AreEqual("luis", oUsuarios.GetUsuarioDeEntidad(20), "user of the entity")
        Check.AreEqual("COR", CStr(oUsuarios.ObtenerDatosUsuario("luis").Tables("Datos_Usuario").Rows(0)("codigo_delegacion")), "delegation")
        Check.Throws(Of LogSavedException)(Sub() oUsuarios.NuevoUsuario("luis", "otra", 21, True, 3, "admin"))
    End Sub

    ''' <summary>In the studio (TORNERA) the password hash alone decides; an inactive user never passes.</summary>
    <Test>
    Public Sub ContrasenaSeValidaContraLaBase()
        NuevaBase()
        Dim oAdmin As New AdminSeguridad()
        Dim bTornera As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Try
            Check.IsTrue(oAdmin.ValidaUsuarioYContrasena("ana", "h-ana"), "right hash")
            Check.IsTrue(Not oAdmin.ValidaUsuarioYContrasena("ana", "otra"), "wrong hash")
            Check.IsTrue(Not oAdmin.ValidaUsuarioYContrasena("baja", "h-baja"), "inactive user")
        Finally
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = bTornera
        End Try
    End Sub

    <Test>
    Public Sub PropietarioSeDistingueDeAutorizado()
        Dim oDatabase As DBProvider = NuevaBase()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO ARQ_Autorizados (Id_Colegiado, Id_Entidad, EsPropietario) VALUES (500, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Autorizados (Id_Colegiado, Id_Entidad, EsPropietario) VALUES (501, 11, 0);" & vbLf)
        Dim oAdmin As New AdminSeguridad()

        Check.IsTrue(oAdmin.EsPropietario(10), "owner")
        Check.IsTrue(Not oAdmin.EsPropietario(11), "authorised, not owner")
        Check.IsTrue(Not oAdmin.EsPropietario(12), "not in the studio")
    End Sub

    <Test>
    Public Sub CertificadoLlevaASuEntidad()
        Dim oDatabase As DBProvider = NuevaBase()
        Using dbCmd As IDbCommand = oDatabase.NewCommand("INSERT INTO Certificados (Id_Certificado, Id_Entidad, Numero_Serie, Id_Autoridad_Certificacion, Fecha_Inicio_Validez, Fecha_Fin_Validez, Id_Tipo_Uso_Certificado) VALUES (1, 10, '0A1B', 4, " &
                                                          oDatabase.QueryLiteral.FromDateTime(Date.Now.AddYears(-1)) & ", " & oDatabase.QueryLiteral.FromDateTime(Date.Now.AddYears(1)) & ", 5)")
            oDatabase.ExecuteQuery(dbCmd)
        End Using
        Dim oFirma As New FirmaDigital()

        Check.AreEqual(10, oFirma.DameIdEntidadDeNumeroSerie("0A1B"), "entity of the serial number")
        Check.AreEqual(-1, oFirma.DameIdEntidadDeNumeroSerie("FFFF"), "unknown serial number")
        Check.IsTrue(oFirma.ExisteCertificadoConEsteNumSerie("0A1B"), "valid today")
        Dim iAutoridad As Integer
        Dim sNumeroSerie As String = Nothing
        oFirma.DameCertificadoDeFirma(10, iAutoridad, sNumeroSerie)
        Check.AreEqual("0A1B", sNumeroSerie, "signing certificate")
        Check.AreEqual(4, iAutoridad, "its authority")
    End Sub

    ''' <summary>The "Permisos" table the screens hand over: one new row (functionality, comment).</summary>
    Private Shared Function PermisoNuevo(ByVal iIdFuncionalidad As Integer) As DataSet
        Dim dSet As New DataSet
        Dim dTable As DataTable = dSet.Tables.Add("Permisos")
        dTable.Columns.Add("Id_Funcionalidad", GetType(Integer))
        dTable.Columns.Add("Observaciones", GetType(String))
        dTable.Rows.Add(iIdFuncionalidad, "alta")
        Return dSet
    End Function

End Class
