Imports SolteVan.ComponentesDeServidor.Entidades

''' <summary>
''' 013 SolteVan.ComponentesDeServidor.Entidades: the address screen's "validate reference" (EntidadGenerica.GetDatosCatastro)
''' asks the land registry's web service (the stand-in, at the proxy's configured address) for a cadastral reference
''' and turns its answer into the areas of the server's database and the street.
''' </summary>
Public Class Part013Tests

    ''' <summary>The registry's address: the one the WS_Catastro proxy's client endpoint is configured with.</summary>
    Private Shared Function DireccionCatastro() As String
        Dim oCliente As New WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoapClient()
        Dim sDireccion As String = oCliente.Endpoint.Address.Uri.ToString()
        oCliente.Abort()
        Return sDireccion
    End Function

    <Test>
    Public Sub DatosCatastroGivesTheAreasAndStreetOfTheReference()
        Dim oBase As Generic.Databases.DBProvider = StandInDatabase.Create("DBCentral")
        ' A town of the province of A Coruña (15, in Galicia, 71, in Spain, 100, as the server's places give them).
        StandInDatabase.Run(oBase, "INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (1578, 15, 4);" & vbLf &
            "INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Santiago de Compostela', 1578, 1);" & vbLf)
        Using oRegistro As New CatastroStandIn.ServidorCatastro(DireccionCatastro())
            oRegistro.Inmuebles.Add(New CatastroStandIn.Inmueble With {.RefCat = "1548506NH3414N0001WX", .Provincia = "A CORUÑA",
                .Municipio = "SANTIAGO DE COMPOSTELA", .TipoVia = "RUA", .NombreVia = "DO VILAR", .Numero = "12", .Planta = "02", .CodigoPostal = "15705"})
            Dim sError As String = ""
            Dim dSet As DataSet = New EntidadGenerica().GetDatosCatastro("1548506NH3414N0001WX", 1, sError)
            Check.AreEqual("", sError, "no error")
            Dim oFila As DataRow = dSet.Tables("DatosCatastro").Rows(0)
            Check.AreEqual(15, CInt(oFila("Id_Provincia")), "province")
            Check.AreEqual(1578, CInt(oFila("Id_Municipio")), "town")
            Check.AreEqual(71, CInt(oFila("Id_Region")), "region")
            Check.AreEqual(100, CInt(oFila("Id_Pais")), "country")
            Check.AreEqual("RUA DO VILAR", CStr(oFila("Calle")), "street")
            Check.AreEqual("12", CStr(oFila("Numero")), "number")
            Check.AreEqual("15705", CStr(oFila("Codigo_Postal")), "postcode")
        End Using
    End Sub

    ''' <summary>A reference the registry doesn't know: its error text comes back and no data.</summary>
    <Test>
    Public Sub DatosCatastroOfAnUnknownReferenceGivesTheRegistryError()
        Using oRegistro As New CatastroStandIn.ServidorCatastro(DireccionCatastro())
            Dim sError As String = ""
            Dim dSet As DataSet = New EntidadGenerica().GetDatosCatastro("9999999XX9999X0001AB", 1, sError)
            Check.IsTrue(dSet Is Nothing, "no data")
            Check.IsTrue(sError.Contains("9999999XX9999X0001AB"), "the registry's error: " & sError)
        End Using
    End Sub

    ''' <summary>
    ''' As TorneRa joins it (its own App.config: the WS_Catastro client endpoint, DBCentral the local Access file made from
    ''' schema/TorneRa.sql), the registry's stand-in holding the properties of its data file (Inmuebles.xml): each held
    ''' reference gives the local places (province and town) and its street; an unknown one the registry's error text.
    ''' </summary>
    <Test>
    Public Sub DatosCatastroInTorneRaGivesTheLocalPlacesOfTheHeldReferences()
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa-Catastro", Nothing, New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .ConfigurationFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolteVan.TorneRa.Aplicacion4.exe.config")})
        Try
            oDominio.DoCallBack(AddressOf DatosCatastroEnTorneRa)
        Finally
            AppDomain.Unload(oDominio)
        End Try
    End Sub

    Public Shared Sub DatosCatastroEnTorneRa()
        ' TorneRa's DBCentral is |DataDirectory|\..\Datos\mdb\TorneRa.mdb: a fresh folder holds the program's folder and Datos.
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "db-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sCarpeta, "TorneRa"))
        Directory.CreateDirectory(Path.Combine(sCarpeta, "Datos", "mdb"))
        AppDomain.CurrentDomain.SetData("DataDirectory", Path.Combine(sCarpeta, "TorneRa"))
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "TorneRa.sql")))
        Using oRegistro As New CatastroStandIn.ServidorCatastro(DireccionCatastro())
            oRegistro.Cargar(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Inmuebles.xml"))
            Check.IsTrue(oRegistro.Inmuebles.Count > 0, "the registry's properties")
            Dim sError As String = ""
            For Each oInmueble As CatastroStandIn.Inmueble In oRegistro.Inmuebles
                Dim oDatos As DataRow = New EntidadGenerica().GetDatosCatastro(oInmueble.RefCat, 1, sError).Tables("DatosCatastro").Rows(0)
                Check.AreEqual("", sError, "no error for " & oInmueble.RefCat)
                Check.IsTrue(CInt(oDatos("Id_Provincia")) <> 0 AndAlso CInt(oDatos("Id_Municipio")) <> 0, "a local province and town for " & oInmueble.RefCat)
            Next
            Dim oFila As DataRow = New EntidadGenerica().GetDatosCatastro("3652117NG2735S0001LW", 1, sError).Tables("DatosCatastro").Rows(0)
            Check.AreEqual(36, CInt(oFila("Id_Provincia")), "province")
            Check.AreEqual(36057, CInt(oFila("Id_Municipio")), "town")
            Check.AreEqual(71, CInt(oFila("Id_Region")), "region")
            Check.AreEqual(100, CInt(oFila("Id_Pais")), "country")
            Check.AreEqual("RUA DO PRINCIPE", CStr(oFila("Calle")), "street")
            Check.AreEqual("22", CStr(oFila("Numero")), "number")
            Check.IsTrue(New EntidadGenerica().GetDatosCatastro("9999999XX9999X0001AB", 1, sError) Is Nothing, "no data")
            Check.IsTrue(sError.Contains("9999999XX9999X0001AB"), "the registry's error: " & sError)
        End Using
    End Sub

End Class
