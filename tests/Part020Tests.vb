Imports SolteVan.ComponentesDeServidor
Imports SolteVan.TorneRa

''' <summary>
''' 020 SolteVan.TorneRa on TorneRa's local Access file (DBCentral in TorneRa's configuration, see
''' Part009Tests.EnTorneRa): the login checks TorneRa's start makes (AutenticacionTorneRa, the last
''' synchronisation) and the safety copy of the local file around a synchronisation (BackUp).
''' The college's web services are not called.
''' </summary>
Public Class Part020Tests

    <Test>
    Public Sub PropietarioAutorizadoEntraYOtroNo()
        Part009Tests.EnTorneRa(AddressOf PropietarioAutorizado)
    End Sub

    <Test>
    Public Sub CopiaDeSincronizacionDevuelveElFicheroLocal()
        Part009Tests.EnTorneRa(AddressOf CopiaDeSincronizacion)
    End Sub

    <Test>
    Public Sub SinPropietarioSincronizadoNoHayFechaDeSincro()
        Part009Tests.EnTorneRa(AddressOf SinFechaDeSincro)
    End Sub

    <Test>
    Public Sub EncargantesNuevosParaEnviarSeLeen()
        Part009Tests.EnTorneRa(AddressOf EncargantesNuevos)
    End Sub

    ''' <summary>Outside a debugger both proxies of the college's web services wait at most 200 s for an answer.</summary>
    <Test>
    Public Sub ProxiesDelColegioConLimiteDeTiempoSinDepurador()
        Part009Tests.EnTorneRa(AddressOf ProxiesConLimiteDeTiempo)
    End Sub

    Public Shared Sub ProxiesConLimiteDeTiempo()
        Check.IsTrue(Not System.Diagnostics.Debugger.IsAttached, "no debugger")
        For Each oClase As Type In {GetType(MejoraAccesoWebService), GetType(AccesoWebService)}
            oClase.GetMethod("ObtenerConexionConfigurada", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
            Dim oProxy As Object = oClase.GetField("m_oEnviarRecibirServidor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            Check.AreEqual(200000, CInt(oProxy.Timeout), oClase.Name)
        Next
    End Sub

    <Test>
    Public Sub RutasAbsolutasPasanLasNulasYHacenRelativasLasDemas()
        Part009Tests.EnTorneRa(AddressOf RutasAbsolutas)
    End Sub

    ''' <summary>
    ''' The synchronisation's ActualizarRutasAbsolutas makes the routes under the program's folder relative, also
    ''' those that the query lists after a file without a route; that one keeps no route.
    ''' </summary>
    Public Shared Sub RutasAbsolutas()
        Dim oCentral As Generic.Databases.DBProvider = StandInDatabase.Create("DBCentral")
        Dim oCache As Generic.Databases.DBProvider = Generic.Databases.Database.Item("DBCache")
        StandInDatabase.Run(oCache, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "TorneRa.sql")))
        Dim sArchivos As String = "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (1, NULL);" & vbLf &
                                  "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (2, '" & Application.StartupPath & "\docs\memoria.pdf');" & vbLf
        StandInDatabase.Run(oCentral, sArchivos)
        StandInDatabase.Run(oCache, sArchivos &
                                    "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura) VALUES (40, 1, 5);" & vbLf &
                                    "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (5, 1);" & vbLf &
                                    "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (5, 2);" & vbLf)

        GetType(MejoraEnviarRecibir).GetMethod("ActualizarRutasAbsolutas", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New MejoraEnviarRecibir(), Nothing)

        Using dbCmd As IDbCommand = oCentral.NewCommand("SELECT Ruta FROM Archivos WHERE Id_Archivo = 2")
            Dim sRuta As String = CStr(oCentral.GetScalarFromQuery(dbCmd))
            Check.IsTrue(sRuta.EndsWith("docs\memoria.pdf") AndAlso Not sRuta.StartsWith(Application.StartupPath), "relative route: " & sRuta)
        End Using
        Using dbCmd As IDbCommand = oCentral.NewCommand("SELECT COUNT(*) FROM Archivos WHERE Id_Archivo = 1 AND Ruta IS NULL")
            Check.AreEqual(1, CInt(oCentral.GetScalarFromQuery(dbCmd)), "no route")
        End Using
    End Sub

    ''' <summary>An upload of more than 2 GB in all gets its time estimate (50 minutes for 3 GB at 1 MB/s).</summary>
    <Test>
    Public Sub EstimacionDeSubidaDeMasDe2GB()
        Dim lPendientes As Long = 3000000000L
        Check.AreEqual("50:0 min.", Util_EnviarRecibir.sEstimacionTemporal(1, 1000000, lPendientes, 0), "estimate")
    End Sub

    ''' <summary>
    ''' The owner (entity 12, member 3456, installation signed) is found and let in; entity 99, not
    ''' authorised on this installation, is refused and has no installation signature.
    ''' </summary>
    Public Shared Sub PropietarioAutorizado()
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO arq_autorizados (id_colegiado, id_entidad, esPropietario, Fecha_Ultima_Sincronizacion, Firma_Instalacion) VALUES (3456, 12, 1, '2024-03-01 10:00:00', 'FIRMA-12');" & vbLf)
        Dim oAutenticacion As New AutenticacionTorneRa()

        Check.IsTrue(oAutenticacion.ExistePropietario(), "owner registered")
        Check.IsTrue(oAutenticacion.CompruebaSiAutorizado(12), "owner authorised")
        Check.IsTrue(Not oAutenticacion.CompruebaSiAutorizado(99), "other entity refused")
        Check.AreEqual("FIRMA-12", oAutenticacion.DameHayFirmaInstalacionAutorizado(12), "installation signature")
        Check.IsTrue(oAutenticacion.DameHayFirmaInstalacionAutorizado(99) Is Nothing, "no signature for another entity")
        Check.AreEqual(New Date(2024, 3, 1, 10, 0, 0), CDate(Util_EnviarRecibir.GetFechaUltimaSincro()), "last synchronisation")
    End Sub

    ''' <summary>An owner who never synchronised has no date: the start's check fails, logged.</summary>
    Public Shared Sub SinFechaDeSincro()
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO arq_autorizados (id_colegiado, id_entidad, esPropietario) VALUES (3456, 12, 1);" & vbLf)

        Check.Throws(Of Generic.Log.LogSavedException)(Sub() Util_EnviarRecibir.GetFechaUltimaSincro())
    End Sub

    ''' <summary>The query of the new encargantes (and their representantes) that Enviar sends runs on the local file.</summary>
    Public Shared Sub EncargantesNuevos()
        Dim dSet As New DataSet
        Dim oLocal As Generic.Databases.DBProvider = StandInDatabase.Create("DBCentral")
        Using dbCmd As IDbCommand = SolteVan.TorneRa.Consultas.dbCmdSelectEncargantesNuevosEnviar()
            oLocal.GetDataSetFromQuery(dbCmd, dSet, "Encargantes")
        End Using
        Check.AreEqual(0, dSet.Tables("Encargantes").Rows.Count, "no new encargantes")
    End Sub

    ''' <summary>
    ''' The copy taken before a synchronisation ("TorneRaBackUp.mdb" beside the file) is put back at the
    ''' next start when the preference ConBakcup is set: the changes made since are gone, and so is the
    ''' preference.
    ''' </summary>
    Public Shared Sub CopiaDeSincronizacion()
        StandInDatabase.Create("DBCentral")
        Dim sCarpeta As String = CStr(AppDomain.CurrentDomain.GetData("DataDirectory"))
        Dim sActual As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(sCarpeta)
        Try
            Utilidades.ActualizaValorDeAtributo("ConBakcup", "1")
            Dim oBackUp As New BackUp()
            oBackUp.hacerBackupSincronizacion("TorneRa.mdb")
            Check.IsTrue(File.Exists(Path.Combine(sCarpeta, "TorneRaBackUp.mdb")), "copy beside the file")

            Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", "2")
            oBackUp.recuperaBackupSincronizacion("TorneRa.mdb")

            Check.IsTrue(Utilidades.DameValorDeAtributo("IdiomaPredefinido") Is Nothing, "change after the copy undone")
            Check.IsTrue(Utilidades.DameValorDeAtributo("ConBakcup") Is Nothing, "preference cleared")
        Finally
            Directory.SetCurrentDirectory(sActual)
        End Try
    End Sub

End Class
