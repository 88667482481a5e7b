Imports System.Xml
Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' 009 SolteVan.ComponentesDeServidor on the database stand-in: Entidad saves and reads persons and
''' bank accounts, Utilidades keeps the preferences TorneRa's start reads, EnvioCorreoHtml mails
''' through the SMTP stand-in. DBCentral is the server (SQL Server); in TorneRa the same name is the
''' local Access file, which the tests reach in an application domain configured so (EnTorneRa).
''' </summary>
Public Class Part009Tests

    <Test>
    Public Sub PersonaGuardadaSeLeePorSuNif()
        StandInDatabase.Create("DBCentral")
        Dim oEntidad As New Entidad()

        Dim iIdEntidad As Integer = oEntidad.InsertPersona("32000111K", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, True, False, "", "prueba")

        Dim iEncontrada As Integer = -1
        Check.IsTrue(oEntidad.ExisteNIF("32000111K", iEncontrada), "ExisteNIF")
        Check.AreEqual(iIdEntidad, iEncontrada, "entity of the NIF")
        Check.AreEqual("Ana Pereira Souto", oEntidad.GetEntidadNombre(iIdEntidad), "name")
        Check.IsTrue(Not oEntidad.ExisteNIF("99999999R"), "unknown NIF")
    End Sub

    <Test>
    Public Sub CuentaBancariaGuardadaSeLeeEnElServidor()
        CuentaBancariaGuardadaSeLee()
    End Sub

    <Test>
    Public Sub CuentaBancariaGuardadaSeLeeEnTorneRa()
        EnTorneRa(AddressOf CuentaBancariaGuardadaSeLee)
    End Sub

    ''' <summary>A bank code that no bank has, with no fallback bank 385 either: nothing of the batch stays.</summary>
    <Test>
    Public Sub CuentaDeBancoDesconocidoDeshaceTodoElLote()
        BancoYTitular(StandInDatabase.Create("DBCentral"))
        Dim dtCuentas As DataTable = CuentasNuevas()
        dtCuentas.Rows.Add(-1, "9999", "0001", "34", "5555555555", "99990001345555555555", New Date(2021, 1, 1), DBNull.Value)

        Check.Throws(Of LogSavedException)(Sub() Call New Entidad().ActualizaCuentasBancariasEntidad(12, dtCuentas, New Object() {"prueba"}))

        Check.AreEqual(0, New Entidad().dSetGetEntidadCuentasBancarias(12).Tables("EntidadCuentas").Rows.Count, "accounts kept")
    End Sub

    <Test>
    Public Sub PreferenciasDeTorneRa()
        EnTorneRa(AddressOf Preferencias)
    End Sub

    <Test>
    Public Sub CorreoHtmlLlevaLaConfirmacionDeLectura()
        Using oServidor As New SmtpStandIn.SmtpServer(2525)
            Call New EnvioCorreoHtml().EnviaCorreoHtml("<html><body>Visado listo. <span id=""Receipt""></span></body></html>", "colegiado@tortafen.test",
                                                       Generic.Resources.LanguagesClass.Languages.Spanish, "http://localhost/leido?id=7")

            Check.AreEqual(1, oServidor.Mensajes.Count, "messages")
            Dim oMensaje As SmtpStandIn.MensajeRecibido = oServidor.Mensajes(0)
            Check.AreEqual("visados@tortafen.test", oMensaje.De, "from")
            Check.IsTrue(oMensaje.Para.Contains("colegiado@tortafen.test") AndAlso oMensaje.Para.Contains("archivo@tortafen.test"), "recipient and blind copy")
            Check.IsTrue(oMensaje.Cabeceras("Content-Type").StartsWith("text/html"), "HTML")
            Check.IsTrue(oMensaje.Cuerpo.Contains("<span id=""Receipt""><img width=1 height=0 src=""http://localhost/leido?id=7"">Por favor, pulse aquí para confirmar la lectura de este correo http://localhost/leido?id=7</span>"), "receipt block: " & oMensaje.Cuerpo)
        End Using
    End Sub

    ''' <summary>A mail without the Receipt marker is not sent: the error is logged and LogSavedException thrown.</summary>
    <Test>
    Public Sub CorreoSinMarcaDeConfirmacionNoSeEnvia()
        Using oServidor As New SmtpStandIn.SmtpServer(2525)
            Check.Throws(Of LogSavedException)(Sub() Call New EnvioCorreoHtml().EnviaCorreoHtml("<p>Sin marca</p>", "colegiado@tortafen.test",
                                                                                               Generic.Resources.LanguagesClass.Languages.Spanish, "http://localhost/leido"))
            Check.AreEqual(0, oServidor.Mensajes.Count, "messages")
        End Using
    End Sub

    ''' <summary>
    ''' A new account of the holder (entity 12) at office 0001 of bank 2080 is stored and read back
    ''' with its bank's and office's names, in the dialect DBCentral has.
    ''' </summary>
    Public Shared Sub CuentaBancariaGuardadaSeLee()
        BancoYTitular(StandInDatabase.Create("DBCentral"))
        Dim dtCuentas As DataTable = CuentasNuevas()
        dtCuentas.Rows.Add(-1, "2080", "0001", "12", "3456789012", "20800001123456789012", New Date(2020, 1, 1), DBNull.Value)

        Dim dtLeidas As DataTable = New Entidad().ActualizaCuentasBancariasEntidad(12, dtCuentas, New Object() {"prueba"}).Tables("EntidadCuentas")

        Check.AreEqual(1, dtLeidas.Rows.Count, "accounts")
        Dim drCuenta As DataRow = dtLeidas.Rows(0)
        Check.AreEqual("2080", CStr(drCuenta("Numero_Entidad")).Trim(), "bank code")
        Check.AreEqual("0001", CStr(drCuenta("Numero_Oficina")).Trim(), "office code")
        Check.AreEqual("3456789012", CStr(drCuenta("Numero_Cuenta")), "account")
        Check.AreEqual("Banco do Noroeste", CStr(drCuenta("Banco")), "bank")
        Check.AreEqual("Oficina Praza", CStr(drCuenta("Oficina")), "office")
    End Sub

    ''' <summary>TorneRa's start reads its preferences by name; saving one inserts it or updates it.</summary>
    Public Shared Sub Preferencias()
        StandInDatabase.Create("DBCentral")

        Check.AreEqual(1, Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", "2"), "inserted")
        Check.AreEqual(1, Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", "1"), "updated")

        Check.AreEqual("1", Utilidades.DameValorDeAtributo("IdiomaPredefinido"), "value")
        Check.IsTrue(Utilidades.DameValorDeAtributo("ConBakcup") Is Nothing, "a preference never saved")
    End Sub

    ''' <summary>Bank 2080 (entity 10) with its office 0001 (entity 11), and the account holder (entity 12).</summary>
    Private Shared Sub BancoYTitular(ByVal oDatabase As DBProvider)
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 2, 'A15000001');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (10, 'Banco do Noroeste', 7);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Bancos (Id_Entidad_Banco, Numero_Entidad) VALUES (10, '2080');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (11, 2, 'A15000002');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (11, 'Oficina Praza', 8);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Bancos_Oficinas (Id_Entidad_Oficina, Id_Entidad_Banco, Numero_Oficina) VALUES (11, 10, '0001');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (12, 1, '32000222L');" & vbLf)
    End Sub

    ''' <summary>The accounts grid of an entity as the client sends it: new rows have Id_Cuenta -1.</summary>
    Private Shared Function CuentasNuevas() As DataTable
        Dim dtCuentas As New DataTable("EntidadCuentas")
        dtCuentas.Columns.Add("Id_Cuenta", GetType(Integer))
        For Each sColumna As String In New String() {"Numero_Entidad", "Numero_Oficina", "Numero_Dc", "Numero_Cuenta", "Cuenta_Completa"}
            dtCuentas.Columns.Add(sColumna, GetType(String))
        Next
        dtCuentas.Columns.Add("Fecha_Inicial", GetType(Date))
        dtCuentas.Columns.Add("Fecha_Final", GetType(Date))
        Return dtCuentas
    End Function

    ''' <summary>
    ''' Runs the test in an application domain whose DBCentral is TorneRa's local Access file, as in
    ''' TorneRa's own configuration (the connection of DBCentralLocal under the name DBCentral).
    ''' </summary>
    Private Shared Sub EnTorneRa(ByVal oPrueba As CrossAppDomainDelegate)
        Dim oConfig As New XmlDocument()
        oConfig.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim oCentral As XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentral']"), XmlElement)
        Dim oLocal As XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentralLocal']"), XmlElement)
        oCentral.SetAttribute("providerName", oLocal.GetAttribute("providerName"))
        oCentral.SetAttribute("connectionString", oLocal.GetAttribute("connectionString"))
        Dim sConfig As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "TorneRa-" & Guid.NewGuid().ToString("N") & ".config")
        Directory.CreateDirectory(Path.GetDirectoryName(sConfig))
        oConfig.Save(sConfig)

        Dim oSetup As New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig}
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa", Nothing, oSetup)
        Try
            oDominio.DoCallBack(oPrueba)
        Finally
            AppDomain.Unload(oDominio)
        End Try
    End Sub

End Class
