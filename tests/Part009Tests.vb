' Exercises the server components: Entidad's persons, professionals and bank accounts;
' CacheBDServidor's change lists for a client's cache; TablasTipos' lookups; TextosPredefinidos;
' FiltrosPredefinidosServidor's saved searches; Utilidades' preferences and response zipping;
' LogSincronizacion; and EnvioCorreoHtml through an SMTP listener on port 2525. Database tests
' start from StandInDatabase.Create("DBCentral"). They seed rows with StandInDatabase.Run or the
' helpers BancoYTitular and TiposDeMail, and CacheDelCliente and CuentasNuevas build the tables a
' client would send. Tests that must run on DBCentralLocal's connection pass a Shared body to
' EnTorneRa, which runs it in a separate application domain whose configuration maps DBCentral to
' that connection.
Imports System.Xml
Imports Generic.Databases
Imports Generic.Log
Imports Generic.ServiceComponents.Utilities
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

        ' InsertPersona returns the new entity id, and ExisteNIF must hand the same id back
        ' through its ByRef argument.
        Dim iIdEntidad As Integer = oEntidad.InsertPersona("32000111K", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, True, False, "", "prueba")

        Dim iEncontrada As Integer = -1
        Check.IsTrue(oEntidad.ExisteNIF("32000111K", iEncontrada), "ExisteNIF")
        Check.AreEqual(iIdEntidad, iEncontrada, "entity of the NIF")
        ' The expected name is the given name and both surnames joined by single spaces.
        Check.AreEqual("Ana Pereira Souto", oEntidad.GetEntidadNombre(iIdEntidad), "name")
        ' This NIF was never inserted, and the one-argument overload answers only whether it
        ' exists.
        Check.IsTrue(Not oEntidad.ExisteNIF("99999999R"), "unknown NIF")
    End Sub

    ''' <summary>TorneRa's cache gets the changed search criteria of expedientes (entity 1), all but the archive code (56).</summary>
    <Test>
    Public Sub CacheDeTorneRaRecibeLosCriteriosDeExpedientes()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' The ALTER adds the modification-date column that the created criteria table lacks;
        ' otherwise ADD would fail. Criteria 12 and 56 both carry the same later date, yet only 12
        ' must come back.
        StandInDatabase.Run(oDatabase,
            "ALTER TABLE TIPOS_Entidades_Criterios ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "INSERT INTO TIPOS_Criterios_Entidades_Buscables (Id_Criterio_Busqueda, Nombre_Campo_Real, EsNumerico) VALUES (12, 'expedientes.titulo', 0);" & vbLf &
            "INSERT INTO TIPOS_Criterios_Entidades_Buscables (Id_Criterio_Busqueda, Nombre_Campo_Real, EsNumerico) VALUES (56, 'Expedientes.Expediente_Codigo_Archivo', 0);" & vbLf &
            "INSERT INTO TIPOS_Entidades_Criterios (Id_Entidad, Id_Criterio_Busqueda, Ultima_Modificacion_Fecha) VALUES (1, 12, '2024-03-01');" & vbLf &
            "INSERT INTO TIPOS_Entidades_Criterios (Id_Entidad, Id_Criterio_Busqueda, Ultima_Modificacion_Fecha) VALUES (1, 56, '2024-03-01');" & vbLf &
            "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('Tipos_Entidades_Criterios', '2024-03-01');" & vbLf)
        ' The cache claims an earlier date than the server's last change, so
        ' Tipos_Entidades_Criterios counts as changed.
        Dim dsCache As DataSet = CacheDelCliente(New Date(2022, 1, 1))
        ' Rows.Add here relies on the primary key that CacheDelCliente sets on Id_Nombre_Tabla; a
        ' second row for the same table would throw ConstraintException.
        dsCache.Tables("Tipos_Ultimas_Modificaciones").Rows.Add("Tipos_Entidades_Criterios", New Date(2022, 1, 1))

        ' The empty string array fills the second parameter; CacheRecibeSoloLoCambiado uses the
        ' overload without it.
        Dim dtCriterios As DataTable = New CacheBDServidor().CompruebaTablas(dsCache, New String() {}).Tables("Tipos_Entidades_Criterios")

        ' Criterion 56 maps to the archive-code field and is the one expected to be excluded,
        ' which leaves a count of one.
        Check.AreEqual(1, dtCriterios.Rows.Count, "changed criteria")
        Check.AreEqual(12, CInt(dtCriterios.Rows(0)("Id_Criterio_Busqueda")), "criterion of expedientes")
    End Sub

    ''' <summary>A folder signed by one of some functions and by all of others lists them all: "ARQ | PRO+COL".</summary>
    <Test>
    Public Sub FirmasRequeridasDeCarpetaConAmbasFormas()
        Dim dsTipos As New DataSet()
        Dim dtFunciones As DataTable = dsTipos.Tables.Add("Tipos_Grupos_Documentales_Documentacion_Funciones")
        dtFunciones.Columns.Add("Id_Grupo_Documental", GetType(Integer))
        dtFunciones.Columns.Add("Id_Funcion", GetType(Integer))
        dtFunciones.Columns.Add("Firma", GetType(Integer))
        ' Function 1 has Firma 2, and functions 2 and 3 have Firma 3. The expected text puts the
        ' Firma 2 function first, joins the Firma 3 functions with "+", and separates the two
        ' forms with " | ", giving "ARQ | PRO+COL".
        dtFunciones.Rows.Add(7, 1, 2)
        dtFunciones.Rows.Add(7, 2, 3)
        dtFunciones.Rows.Add(7, 3, 3)
        Dim dtNombres As DataTable = dsTipos.Tables.Add("TIPOS_Documentos_Funciones_Colegiados_Idiomas")
        dtNombres.Columns.Add("Id_Funcion", GetType(Integer))
        dtNombres.Columns.Add("Id_Idioma", GetType(Integer))
        dtNombres.Columns.Add("Nombre_Corto", GetType(String))
        dtNombres.Columns.Add("Nombre", GetType(String))
        ' The result shows Nombre_Corto values in language 1, so ARQ, PRO and COL appear rather
        ' than the long names.
        dtNombres.Rows.Add(1, 1, "ARQ", "Arquitecto")
        dtNombres.Rows.Add(2, 1, "PRO", "Promotor")
        dtNombres.Rows.Add(3, 1, "COL", "Colexio")

        Check.AreEqual("ARQ | PRO+COL", New TablasTipos().GetFirmasRequeridasCarpeta(7, 0, 1, 1, dsTipos), "required signatures")
    End Sub

    ''' <summary>A professional updated with a mail has that mail as its current one.</summary>
    <Test>
    Public Sub ProfesionalActualizadoGuardaSuCorreo()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (8, 'Mails', 0);" & vbLf)
        Dim oEntidad As New Entidad()
        Dim iIdEntidad As Integer = oEntidad.InsertPersona("32000333M", "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, True, False, "", "prueba")

        oEntidad.WebCeActualizaEntidadProfesional(Nothing, iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Personas, "Ana", "Pereira", "Souto", 0, "",
                                                  "ana@tortafen.test", SolteVan.ComponentesDeServidor.Constantes.TiposProfesionales.Arquitecto, "", "prueba")

        Dim dsMail As New DataSet()
        ' Only links with no fecha_final count as current, so the update must leave exactly one
        ' open link and it must carry the new mail.
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT m.mail FROM datos_entidades_mail m INNER JOIN datos_entidades_entidades_mail em ON em.ID_MAIL = m.id_mail WHERE em.fecha_final IS NULL")
            oDatabase.GetDataSetFromQuery(dbCmd, dsMail, "Mail")
        End Using
        Check.AreEqual(1, dsMail.Tables("Mail").Rows.Count, "current mails")
        Check.AreEqual("ana@tortafen.test", CStr(dsMail.Tables("Mail").Rows(0)("mail")), "mail")
    End Sub

    <Test>
    Public Sub CuentaBancariaGuardadaSeLeeEnElServidor()
        ' The same Shared body runs here on DBCentral's own connection and, in the next test,
        ' inside EnTorneRa's domain. Being Shared, the CrossAppDomainDelegate needs no instance to
        ' cross domains.
        CuentaBancariaGuardadaSeLee()
    End Sub

    <Test>
    Public Sub CuentaBancariaGuardadaSeLeeEnTorneRa()
        EnTorneRa(AddressOf CuentaBancariaGuardadaSeLee)
    End Sub

    ''' <summary>A bank code that no bank has, with no fallback bank 385 either: the whole batch is undone, its good account too.</summary>
    <Test>
    Public Sub CuentaDeBancoDesconocidoDeshaceTodoElLote()
        ' No bank with code 9999 is seeded, and no bank 385 either, so the second account cannot
        ' be resolved.
        BancoYTitular(StandInDatabase.Create("DBCentral"))
        Dim dtCuentas As DataTable = CuentasNuevas()
        ' New rows carry Id_Cuenta -1 and a DBNull Fecha_Final, so they have no end date.
        dtCuentas.Rows.Add(-1, "2080", "0001", "12", "3456789012", "20800001123456789012", New Date(2020, 1, 1), DBNull.Value)
        dtCuentas.Rows.Add(-1, "9999", "0001", "34", "5555555555", "99990001345555555555", New Date(2021, 1, 1), DBNull.Value)

        ' The failure reaches the caller as LogSavedException, not as the underlying database
        ' error.
        Check.Throws(Of LogSavedException)(Sub() Call New Entidad().ActualizaCuentasBancariasEntidad(12, dtCuentas, New Object() {"prueba"}))

        ' No accounts remain for entity 12, so the valid first row was undone together with the
        ' bad one, not saved on its own.
        Check.AreEqual(0, New Entidad().dSetGetEntidadCuentasBancarias(12).Tables("EntidadCuentas").Rows.Count, "accounts kept")
    End Sub

    <Test>
    Public Sub PreferenciasDeTorneRa()
        EnTorneRa(AddressOf Preferencias)
    End Sub

    <Test>
    Public Sub CorreoHtmlLlevaLaConfirmacionDeLectura()
        ' The listener on port 2525 is disposed when the block ends;
        ' CorreoSinMarcaDeConfirmacionSeEnviaSinElla opens another on the same port.
        Using oServidor As New SmtpStandIn.SmtpServer(2525)
            ' The body holds an empty span with id Receipt. The assertion below expects it filled
            ' with a 1x0 image pointing at the receipt address plus a Spanish prompt repeating
            ' that address.
            Call New EnvioCorreoHtml().EnviaCorreoHtml("<html><body>Visado listo. <span id=""Receipt""></span></body></html>", "colegiado@tortafen.test",
                                                       Generic.Resources.LanguagesClass.Languages.Spanish, "http://localhost/leido?id=7")

            Check.AreEqual(1, oServidor.Mensajes.Count, "messages")
            Dim oMensaje As SmtpStandIn.MensajeRecibido = oServidor.Mensajes(0)
            ' The sender is not an argument of EnviaCorreoHtml, so the component itself supplies
            ' it, like the second recipient checked next.
            Check.AreEqual("visados@tortafen.test", oMensaje.De, "from")
            Check.IsTrue(oMensaje.Para.Contains("colegiado@tortafen.test") AndAlso oMensaje.Para.Contains("archivo@tortafen.test"), "recipient and blind copy")
            Check.IsTrue(oMensaje.Cabeceras("Content-Type").StartsWith("text/html"), "HTML")
            ' The whole received body goes into the failure message so a mismatch shows what was
            ' actually sent.
            Check.IsTrue(oMensaje.Cuerpo.Contains("<span id=""Receipt""><img width=1 height=0 src=""http://localhost/leido?id=7"">Por favor, pulse aquí para confirmar la lectura de este correo http://localhost/leido?id=7</span>"), "receipt block: " & oMensaje.Cuerpo)
        End Using
    End Sub

    ''' <summary>A mail without the Receipt marker is sent as it is, with no receipt block.</summary>
    <Test>
    Public Sub CorreoSinMarcaDeConfirmacionSeEnviaSinElla()
        Using oServidor As New SmtpStandIn.SmtpServer(2525)
            Call New EnvioCorreoHtml().EnviaCorreoHtml("<p>Sin marca</p>", "colegiado@tortafen.test",
                                                       Generic.Resources.LanguagesClass.Languages.Spanish, "http://localhost/leido")
            Check.AreEqual(1, oServidor.Mensajes.Count, "messages")
            ' The receipt address must not appear anywhere in the body, so no block was added
            ' outside a marker either.
            Check.IsTrue(oServidor.Mensajes(0).Cuerpo.Contains("<p>Sin marca</p>") AndAlso Not oServidor.Mensajes(0).Cuerpo.Contains("http://localhost/leido"), "body as given: " & oServidor.Mensajes(0).Cuerpo)
        End Using
    End Sub

    <Test>
    Public Sub TextoPredefinidoGuardadoCambiaDeTipo()
        StandInDatabase.Create("DBCentral")
        Dim oTextos As New TextosPredefinidos()

        ' The new text's id is not taken from this call; the test reads it back from the listing
        ' of type 1.
        oTextos.GrabarNuevoTexto("Aviso de visado", "<p>Su visado está listo.</p>", 1, TiposFormatoTexto.Html, "prueba")

        Check.IsTrue(oTextos.ExisteNombreDeTextoPredefinido("Aviso de visado", 1), "name taken in type 1")
        Dim drTexto As DataRow = oTextos.GetNombreDeTextosPredefinidos(1).Tables("Textos").Rows(0)
        Check.AreEqual("<p>Su visado está listo.</p>", oTextos.GetTextoPredefinido(CInt(drTexto("id_texto"))), "text")
        ' After the update, type 1's listing is empty and type 2 lists the text under its new
        ' name, so the update moved it between types.
        oTextos.ActualizaTextoPredefinido(CInt(drTexto("id_texto")), "Aviso", "<p>Listo.</p>", TiposFormatoTexto.Html, 1, 2, True)
        Check.AreEqual(0, oTextos.GetNombreDeTextosPredefinidos(1).Tables("Textos").Rows.Count, "texts of type 1")
        Check.AreEqual("Aviso", CStr(oTextos.GetNombreDeTextosPredefinidos(2).Tables("Textos").Rows(0)("nombre")), "text of type 2")
    End Sub

    ''' <summary>A type closed (Fecha_Final set) is left out of the table in a language.</summary>
    <Test>
    Public Sub TablaDeTiposEnIdiomaSinLosCerrados()
        TiposDeMail(StandInDatabase.Create("DBCentral"))

        ' Language 2 selects the names seeded with Id_Idioma 2. Type 2 has Fecha_Final set, so
        ' only type 1 should come back.
        Dim dtTipos As DataTable = New TablasTipos().DameTablaEnIdioma(New DataSet(), "TIPOS_Mail", "Id_Tipo_Mail", 2, "")

        Check.AreEqual(1, dtTipos.Rows.Count, "types")
        Check.AreEqual("Correo do colexio", CStr(dtTipos.Rows(0)("Nombre")), "name in Galician")
    End Sub

    ''' <summary>A client's cache gets the rows changed since its date, and the whole of a table it lacks.</summary>
    <Test>
    Public Sub CacheRecibeSoloLoCambiado()
        TiposDeMail(StandInDatabase.Create("DBCentral"))

        ' The cache lists TIPOS_Mail at an older date and has no row for TIPOS_Mail_Idiomas; the
        ' server's last change for both is later.
        Dim dsCambios As DataSet = New CacheBDServidor().CompruebaTablas(CacheDelCliente(New Date(2022, 1, 1)))

        ' Type 2's Ultima_Modificacion_Fecha predates the cache date and type 1's does not, so
        ' only type 1 is sent.
        Check.AreEqual(1, dsCambios.Tables("TIPOS_Mail").Rows.Count, "changed types")
        Check.AreEqual(1, CInt(dsCambios.Tables("TIPOS_Mail").Rows(0)("Id_Tipo_Mail")), "changed type")
        ' All four name rows arrive, closed type 2's included, because a table missing from the
        ' cache is sent whole, not filtered by date.
        Check.AreEqual(4, dsCambios.Tables("TIPOS_Mail_Idiomas").Rows.Count, "names, a table the cache lacks")
    End Sub

    ''' <summary>A table name that is not a plain name never reaches the SQL.</summary>
    <Test>
    Public Sub CacheRechazaNombreDeTablaNoValido()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' The registered table name is followed by a WHERE clause, so building SQL from it as it
        ' stands would change the query; the test expects LogSavedException instead.
        StandInDatabase.Run(oDatabase, "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('Preferencias WHERE 1 = 1', '2024-03-01');" & vbLf)

        Check.Throws(Of LogSavedException)(Sub() Call New CacheBDServidor().CompruebaTablas(CacheDelCliente(New Date(2022, 1, 1))))
    End Sub

    ''' <summary>A search a user saved is listed for its entity and run, in the entity's default order.</summary>
    <Test>
    Public Sub FiltroGuardadoBuscaBancos()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' Entity 10 is bank 2080, and entity 13 below is a second bank with code 2095, so the
        ' saved filter must pick out exactly one.
        BancoYTitular(oDatabase)
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (13, 2, 'A15000003');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (13, 'Abanca', 7);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Bancos (Id_Entidad_Banco, Numero_Entidad) VALUES (13, '2095');" & vbLf)
        Dim oFiltros As New FiltrosPredefinidosServidor()

        ' The filter is stored as SQL text with a readable form; ObtenerResultados later runs the
        ' stored consulta column.
        oFiltros.GuardarFiltro(TiposEntidadesBuscables.Bancos, "admin", "Banco 2080", "DATOS_ENTIDADES_Bancos.Numero_Entidad = '2080'", "Código = 2080")

        Dim drFiltro As DataRow = oFiltros.ObtenerFiltros(TiposEntidadesBuscables.Bancos).Rows(0)
        Check.AreEqual("Banco 2080", CStr(drFiltro("descripcion_filtro")), "saved search")
        Dim iColumna As Integer = 0
        Dim eOrden As DataOrdering
        ' iColumna and eOrden go in ByRef; after the call iColumna holds the entity's default
        ' ordering column, 3 here.
        Dim dtBancos As DataTable = oFiltros.ObtenerResultados(TiposEntidadesBuscables.Bancos, CStr(drFiltro("consulta")), 2, iColumna, eOrden)
        Check.AreEqual(1, dtBancos.Rows.Count, "banks found")
        Check.AreEqual("Banco do Noroeste", CStr(dtBancos.Rows(0)("Nombre")), "bank found")
        Check.AreEqual(3, iColumna, "default order column")
        ' An empty condition returns every bank, and Descending is passed directly, so the two
        ' names come back in reverse alphabetical order.
        dtBancos = oFiltros.ObtenerResultados(TiposEntidadesBuscables.Bancos, "", 2, iColumna, DataOrdering.Descending)
        Check.AreEqual("Banco do Noroeste", CStr(dtBancos.Rows(0)("Nombre")), "first by name descending")
        Check.AreEqual("Abanca", CStr(dtBancos.Rows(1)("Nombre")), "second by name descending")
        ' Entity 13 is expected among Sociedades only once this colegiado row refers to it.
        StandInDatabase.Run(oDatabase, "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (5, 13, 5, 2);" & vbLf)
        iColumna = 0
        Dim dtSociedades As DataTable = oFiltros.ObtenerResultados(TiposEntidadesBuscables.Sociedades, "", 2, iColumna, eOrden)
        Check.AreEqual(1, dtSociedades.Rows.Count, "societies found")
        Check.AreEqual("Abanca", CStr(dtSociedades.Rows(0)("Nombre_Sociedad")), "society found")
        ' The Expedientes search needs this attribute table, which the created schema lacks, since
        ' CREATE would fail otherwise.
        StandInDatabase.Run(oDatabase, "CREATE TABLE Expedientes_Atributos (Id_Expediente int NOT NULL, Id_Tipo_Atributo int NOT NULL, Valor nvarchar(255) NULL);" & vbLf)
        iColumna = 0
        ' The title holds a dollar sign and a closing parenthesis; the search must run and return
        ' nothing rather than fail on them.
        Dim dtExpedientes As DataTable = oFiltros.ObtenerResultados(TiposEntidadesBuscables.Expedientes, "Expedientes.Titulo = 'Local 2$ B)'", 2, iColumna, eOrden)
        Check.AreEqual(0, dtExpedientes.Rows.Count, "works of a title with a dollar sign")
    End Sub

    ''' <summary>An answer zipped for the wire (in the setting CompressionPath's folder) unzips to the same text.</summary>
    <Test>
    Public Sub RespuestaComprimidaSeDescomprime()
        Dim sRespuesta As String = "<Expedientes><Expediente Codigo=""2024/0001"">Vivenda unifamiliar</Expediente></Expedientes>"

        ' A zip archive starts with the two ASCII bytes PK, which the next check reads.
        Dim aComprimida() As Byte = Utilidades.zip_Response(sRespuesta)

        Check.AreEqual("PK", Text.Encoding.ASCII.GetString(aComprimida, 0, 2), "a zip")
        ' The round trip must return the identical string.
        Check.AreEqual(sRespuesta, Utilidades.UnzipResponse(aComprimida), "unzipped")
    End Sub

    ''' <summary>A zip whose entry would land outside the compression folder is refused.</summary>
    <Test>
    Public Sub ZipConRutaFueraDelDirectorioSeRechaza()
        Dim oZip As New MemoryStream()
        ' leaveOpen True keeps oZip usable after the archive is disposed, and disposal writes the
        ' central directory, so ToArray sees a complete zip.
        Using oArchivo As New IO.Compression.ZipArchive(oZip, IO.Compression.ZipArchiveMode.Create, True)
            ' The entry name climbs one folder above wherever it would be extracted.
            Using oEscritor As New StreamWriter(oArchivo.CreateEntry("../fuera.xml").Open())
                oEscritor.Write("<fuera/>")
            End Using
        End Using

        Check.Throws(Of LogSavedException)(Sub() Utilidades.UnzipResponse(oZip.ToArray()))
        ' The check looks in the directory part of the configured CompressionPath, where a "../"
        ' entry would land if its name were followed.
        Check.IsTrue(Not File.Exists(Path.Combine(Path.GetDirectoryName(System.Configuration.ConfigurationManager.AppSettings("CompressionPath")), "fuera.xml")), "nothing written outside")
    End Sub

    ''' <summary>A synchronisation step is logged with its message; a data value that is no number loses the entry, silently.</summary>
    <Test>
    Public Sub SincronizacionQuedaEnElLog()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")

        LogSincronizacion.InsertarLog(12, "colegiado", "EnviarRecibirServidor", "Recibir", "Expedientes")
        ' The sixth argument is the data value; it is not a number, so this entry is not stored
        ' and no exception reaches the test.
        LogSincronizacion.InsertarLog(12, "colegiado", "RemoteFileServer", "Subir", "plano.pdf", "sin número")

        Dim dsLog As New DataSet()
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Descripcion, Datos FROM LogSincronizacion")
            oDatabase.GetDataSetFromQuery(dbCmd, dsLog, "Log")
        End Using
        ' A single row, the first call's, shows the second call was dropped.
        Check.AreEqual(1, dsLog.Tables("Log").Rows.Count, "entries")
        ' The description joins the class, method and action as labelled parts separated by "; ".
        Check.AreEqual("Clase: EnviarRecibirServidor; Método: Recibir; Acción: Expedientes", CStr(dsLog.Tables("Log").Rows(0)("Descripcion")), "message")
        ' The first call passed no data value, so Datos stays NULL.
        Check.IsTrue(dsLog.Tables("Log").Rows(0)("Datos") Is DBNull.Value, "no data value")
    End Sub

    ''' <summary>
    ''' A new account of the holder (entity 12) at office 0001 of bank 2080 is stored and read back
    ''' with its bank's and office's names, in the dialect DBCentral has.
    ''' </summary>
    Public Shared Sub CuentaBancariaGuardadaSeLee()
        BancoYTitular(StandInDatabase.Create("DBCentral"))
        Dim dtCuentas As DataTable = CuentasNuevas()
        dtCuentas.Rows.Add(-1, "2080", "0001", "12", "3456789012", "20800001123456789012", New Date(2020, 1, 1), DBNull.Value)

        ' ActualizaCuentasBancariasEntidad saves the rows and returns the entity's accounts as
        ' read back, in table EntidadCuentas.
        Dim dtLeidas As DataTable = New Entidad().ActualizaCuentasBancariasEntidad(12, dtCuentas, New Object() {"prueba"}).Tables("EntidadCuentas")

        Check.AreEqual(1, dtLeidas.Rows.Count, "accounts")
        Dim drCuenta As DataRow = dtLeidas.Rows(0)
        ' Trim lets the test accept codes that come back padded with spaces.
        Check.AreEqual("2080", CStr(drCuenta("Numero_Entidad")).Trim(), "bank code")
        Check.AreEqual("0001", CStr(drCuenta("Numero_Oficina")).Trim(), "office code")
        Check.AreEqual("3456789012", CStr(drCuenta("Numero_Cuenta")), "account")
        ' The bank and office names come from the organismo rows of entities 10 and 11, joined
        ' through the codes in the account.
        Check.AreEqual("Banco do Noroeste", CStr(drCuenta("Banco")), "bank")
        Check.AreEqual("Oficina Praza", CStr(drCuenta("Oficina")), "office")
    End Sub

    ''' <summary>TorneRa's start reads its preferences by name; saving one inserts it or updates it.</summary>
    Public Shared Sub Preferencias()
        StandInDatabase.Create("DBCentral")

        ' The return is 1 both when the name is new and when it already exists, so the count alone
        ' does not show which path ran.
        Check.AreEqual(1, Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", "2"), "inserted")
        Check.AreEqual(1, Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", "1"), "updated")

        ' The later save replaces the earlier value.
        Check.AreEqual("1", Utilidades.DameValorDeAtributo("IdiomaPredefinido"), "value")
        ' A name never saved yields Nothing, not an empty string.
        Check.IsTrue(Utilidades.DameValorDeAtributo("ConBakcup") Is Nothing, "a preference never saved")
    End Sub

    ''' <summary>Bank 2080 (entity 10) with its office 0001 (entity 11), and the account holder (entity 12).</summary>
    Private Shared Sub BancoYTitular(ByVal oDatabase As DBProvider)
        ' Entities 10 and 11 have type 2 and organismo rows. The office row links office 11 to
        ' bank 10, and entity 12, type 1, holds the accounts.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 2, 'A15000001');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (10, 'Banco do Noroeste', 7);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Bancos (Id_Entidad_Banco, Numero_Entidad) VALUES (10, '2080');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (11, 2, 'A15000002');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (11, 'Oficina Praza', 8);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Bancos_Oficinas (Id_Entidad_Oficina, Id_Entidad_Banco, Numero_Oficina) VALUES (11, 10, '0001');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (12, 1, '32000222L');" & vbLf)
    End Sub

    ''' <summary>Mail types 1 (open, changed in 2024) and 2 (closed in 2020), named in Spanish and Galician.</summary>
    Private Shared Sub TiposDeMail(ByVal oDatabase As DBProvider)
        ' Both TIPOS_Mail and TIPOS_Mail_Idiomas get a last-change row, which CompruebaTablas
        ' compares with the cache's dates.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial, Fecha_Final, Ultima_Modificacion_Fecha) VALUES (1, '2000-01-01', NULL, '2024-03-01');" & vbLf &
            "INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial, Fecha_Final, Ultima_Modificacion_Fecha) VALUES (2, '2000-01-01', '2020-01-01', '2020-01-01');" & vbLf &
            "INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (1, 1, 'Correo del colegio');" & vbLf &
            "INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (1, 2, 'Correo do colexio');" & vbLf &
            "INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (2, 1, 'Fax');" & vbLf &
            "INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (2, 2, 'Fax');" & vbLf &
            "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Mail', '2024-03-01');" & vbLf &
            "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Mail_Idiomas', '2024-03-01');" & vbLf)
    End Sub

    ''' <summary>A client's cache that holds TIPOS_Mail as of the date given.</summary>
    Private Shared Function CacheDelCliente(ByVal dtFecha As Date) As DataSet
        Dim dsCache As New DataSet()
        ' The table lists TIPOS_Mail only, so any other table registered on the server counts as
        ' missing from this cache.
        Dim dtModificaciones As DataTable = dsCache.Tables.Add("Tipos_Ultimas_Modificaciones")
        dtModificaciones.Columns.Add("Id_Nombre_Tabla", GetType(String))
        dtModificaciones.Columns.Add("Ultima_Modificacion", GetType(Date))
        ' The key on Id_Nombre_Tabla allows one row per table name.
        dtModificaciones.PrimaryKey = New DataColumn() {dtModificaciones.Columns("Id_Nombre_Tabla")}
        dtModificaciones.Rows.Add("TIPOS_Mail", dtFecha)
        Return dsCache
    End Function

    ''' <summary>The accounts grid of an entity as the client sends it: new rows have Id_Cuenta -1.</summary>
    Private Shared Function CuentasNuevas() As DataTable
        Dim dtCuentas As New DataTable("EntidadCuentas")
        dtCuentas.Columns.Add("Id_Cuenta", GetType(Integer))
        ' The string columns hold the account's parts and the complete number, in the form the
        ' accounts grid sends them.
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
    Friend Shared Sub EnTorneRa(ByVal oPrueba As CrossAppDomainDelegate)
        Dim oConfig As New XmlDocument()
        ' Starting from the running domain's own config file keeps every other setting the same in
        ' the new domain.
        oConfig.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim oCentral As XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentral']"), XmlElement)
        Dim oLocal As XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentralLocal']"), XmlElement)
        ' Copying the provider and connection string from DBCentralLocal makes the name DBCentral
        ' resolve to the local connection in the new domain.
        oCentral.SetAttribute("providerName", oLocal.GetAttribute("providerName"))
        oCentral.SetAttribute("connectionString", oLocal.GetAttribute("connectionString"))
        ' A GUID in the file name gives each call its own config file, so calls never overwrite
        ' one another's file.
        Dim sConfig As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "TorneRa-" & Guid.NewGuid().ToString("N") & ".config")
        Directory.CreateDirectory(Path.GetDirectoryName(sConfig))
        oConfig.Save(sConfig)

        ' The same ApplicationBase lets the new domain load the same assemblies; only the
        ' configuration file differs.
        Dim oSetup As New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig}
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa", Nothing, oSetup)
        Try
            ' DoCallBack runs the Shared test body inside the new domain, whose configuration is
            ' read from sConfig.
            oDominio.DoCallBack(oPrueba)
        Finally
            ' Unloading in Finally removes the domain even when a check inside it throws, and the
            ' exception still propagates to the test runner.
            AppDomain.Unload(oDominio)
        End Try
    End Sub

End Class
