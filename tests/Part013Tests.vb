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
        StandInDatabase.Run(oBase, "INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (1, NULL, 1);" & vbLf &
            "INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (12, 1, 2);" & vbLf &
            "INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (15, 12, 3);" & vbLf &
            "INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (1578, 15, 4);" & vbLf &
            "INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('A Coruña', 15, 1);" & vbLf &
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
            Check.AreEqual(12, CInt(oFila("Id_Region")), "region")
            Check.AreEqual(1, CInt(oFila("Id_Pais")), "country")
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

End Class
