Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' 037 SolteVan.ComponentesDeServidor.RegistroDocumental on the database stand-in: a document is signed
''' (its signed element, and the signatures by certificate that 003's FirmaDigital stores), a professional
''' is put on a document with his functions, and PdfManager tells protected PDFs from open ones.
''' </summary>
Public Class Part037Tests

    ''' <summary>A new server database with document 2 of expediente 1.</summary>
    Private Shared Function ConDocumento() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO Documentos (Id_Expediente, Id_Documento) VALUES (1, 2);" & vbLf)
        Return oDatabase
    End Function

    Private Shared Function Tabla(ByVal oDatabase As DBProvider, ByVal sSql As String) As DataTable
        Dim dSet As New DataSet
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sSql)
            oDatabase.GetDataSetFromQuery(dbCmd, dSet, "T")
        End Using
        Return dSet.Tables("T")
    End Function

    ''' <summary>Signs document 2 with the certificate, in a transaction of the caller's, as the server does.</summary>
    Private Shared Sub Firmar(ByVal oDatabase As DBProvider, ByVal iIdCertificado As Integer, ByVal sFirma As String)
        Dim dbTrans As IDbTransaction = oDatabase.OpenTransaction()
        Dim dbConn As IDbConnection = dbTrans.Connection
        Try
            Call New Documento().FirmarDocumento(dbTrans, 10, New Object() {"prueba"}, 1, 2, 3, iIdCertificado, sFirma)
            dbTrans.Commit()
        Finally
            oDatabase.CloseTransaction(dbTrans)
            oDatabase.CloseConnection(dbConn)
        End Try
    End Sub

    ''' <summary>
    ''' The retention notice (series 3) of a document lists its retaining incidences as Incidencias and the
    ''' others as Observaciones, and counts each.
    ''' </summary>
    <Test>
    Public Sub AvisoDeRetencionSeparaIncidenciasDeObservaciones()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "ALTER TABLE Documentos ADD Id_Aplicacion_Origen int NULL;" & vbLf &
            "ALTER TABLE Tipos_Documentos_Titulos ADD Custodia int NULL;" & vbLf &
            "ALTER TABLE Tipos_Documentos_Titulos ADD Visado int NULL;" & vbLf &
            "ALTER TABLE Documentos_Encargantes ADD IRPF float NULL;" & vbLf &
            "ALTER TABLE Tipos_Telefonos ADD Descripcion nvarchar(100) NULL;" & vbLf &
            "ALTER TABLE Incidencias_Documentos ADD Id_Incidencia int NULL;" & vbLf &
            "ALTER TABLE Incidencias_Documentos ADD Texto nvarchar(255) NULL;" & vbLf &
            "ALTER TABLE Incidencias_Documentos ADD Fecha_Alta datetime NULL;" & vbLf &
            "CREATE TABLE Tipos_Incidencias_Incidencias (Id_Incidencia int NOT NULL PRIMARY KEY, Retiene int NULL);" & vbLf &
            "CREATE TABLE Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia int NOT NULL, Id_Idioma int NOT NULL, Titulo nvarchar(255) NULL);" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Titulo) VALUES (1, 'E1', 'Obra');" & vbLf &
            "UPDATE Documentos SET Id_Objeto_Unico_Avisable = 50, Id_Delegacion_Tramite = 0, Titulo = 'Proyecto' WHERE Id_Documento = 2;" & vbLf &
            "INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene) VALUES (5, 1);" & vbLf &
            "INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene) VALUES (6, 0);" & vbLf &
            "INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo) VALUES (5, 2, 'Retiene');" & vbLf &
            "INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo) VALUES (6, 2, 'Observa');" & vbLf &
            "INSERT INTO Incidencias_Documentos (Id_Expediente, Id_Documento, Num_Incidencia, Id_Incidencia, Texto, Fecha_Alta) VALUES (1, 2, 1, 5, 'FALTA EL PLANO', '2024-01-01 10:00:00');" & vbLf &
            "INSERT INTO Incidencias_Documentos (Id_Expediente, Id_Documento, Num_Incidencia, Id_Incidencia, Texto, Fecha_Alta) VALUES (1, 2, 2, 6, 'REVISE LA COTA', '2024-01-01 10:00:00');" & vbLf)

        Dim dSet As DataSet = New Documento().DameDatosParaAviso(50, New Generic.ServiceComponents.Number(3), New Generic.ServiceComponents.Number(7))

        Dim fTextos As Func(Of String, String) = Function(sTabla) String.Join("|", dSet.Tables(sTabla).Rows.Cast(Of DataRow)().Select(Function(dRow) dRow("texto").ToString()).ToArray())
        Check.AreEqual("FALTA EL PLANO", fTextos("Incidencias"), "incidences")
        Check.AreEqual("REVISE LA COTA", fTextos("Observaciones"), "observations")
        Check.AreEqual("1|1", dSet.Tables("InfoAdicional").Rows(0)("NumeroIncidencias").ToString() & "|" & dSet.Tables("InfoAdicional").Rows(0)("NumeroObservaciones").ToString(), "counts")

        ' Given the transaction of a caller that added an incidence and has not committed it, the notice is read
        ' in that transaction (on another thread, which the stand-in takes for another session): it lists it.
        Dim dbTrans As IDbTransaction = oDatabase.OpenTransaction()
        Dim dbConn As IDbConnection = dbTrans.Connection
        Try
            Using dbCmd As IDbCommand = oDatabase.NewCommand("INSERT INTO Incidencias_Documentos (Id_Expediente, Id_Documento, Num_Incidencia, Id_Incidencia, Texto, Fecha_Alta) VALUES (1, 2, 3, 5, 'FALTA LA FIRMA', '2024-01-02 10:00:00')")
                dbCmd.Transaction = dbTrans
                oDatabase.ExecuteQuery(dbCmd)
            End Using
            Dim oError As Exception = Nothing
            Dim oHilo As New Threading.Thread(Sub()
                                                  Try
                                                      dSet = New Documento().DameDatosParaAviso(dbTrans, 50, New Generic.ServiceComponents.Number(3), New Generic.ServiceComponents.Number(7))
                                                  Catch ex As Exception
                                                      oError = ex
                                                  End Try
                                              End Sub)
            oHilo.Start()
            oHilo.Join()
            Check.IsTrue(oError Is Nothing, "read in the caller's transaction")
            Check.AreEqual("FALTA EL PLANO|FALTA LA FIRMA", fTextos("Incidencias"), "the uncommitted incidence")
        Finally
            dbTrans.Rollback()
            oDatabase.CloseTransaction(dbTrans)
            oDatabase.CloseConnection(dbConn)
        End Try
    End Sub

    ''' <summary>
    ''' Two deletions saved in one structure: the first records its previous structure as an action; the second,
    ''' with no action type, is only deleted and records nothing.
    ''' </summary>
    <Test>
    Public Sub BorradoSinTipoDeAccionNoTomaLaAccionDelAnterior()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "CREATE TABLE Archivos_Historico_Envios (Id_Archivo int NULL, Fecha_Baja datetime NULL);" & vbLf &
            "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (103, 'tp_acciones_por_estructura', 0);" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Titulo) VALUES (40, 1, 2, 'A');" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Titulo) VALUES (41, 1, 2, 'B');" & vbLf)

        Call New EstructuraDocumental().ConsolidaEstructuraDocumental("<Expediente ID=""1""><Borrado ID=""40"" IDTIPOACCION=""2"" IDESTRUCTURAANTERIOR0=""30"" /><Borrado ID=""41"" /></Expediente>", New Object() {"prueba"})

        Dim dtAcciones As DataTable = Tabla(oDatabase, "SELECT Id_Estructura, Id_Estructura_Anterior FROM TP_Acciones_Estructura_Documental ORDER BY Id_Accion")
        Check.AreEqual(1, dtAcciones.Rows.Count, "actions")
        Check.AreEqual("40|30", dtAcciones.Rows(0)(0).ToString() & "|" & dtAcciones.Rows(0)(1).ToString(), "action of the first deletion")
        Check.IsTrue(Not IsDBNull(Tabla(oDatabase, "SELECT Fecha_Final FROM Estructura_Documental WHERE Id_Estructura = 41").Rows(0)(0)), "second structure deleted")
    End Sub

    ''' <summary>
    ''' The first signature creates the signed element and links the document to it; the same certificate
    ''' again replaces its signature; another certificate adds one after it.
    ''' </summary>
    <Test>
    Public Sub DocumentoFirmadoGuardaUnaFirmaPorCertificado()
        Dim oDatabase As DBProvider = ConDocumento()

        Firmar(oDatabase, 5, "FIRMA-1")
        Dim oElemento As Object = Tabla(oDatabase, "SELECT Id_Elemento_Firmado FROM Documentos WHERE Id_Expediente = 1 AND Id_Documento = 2").Rows(0)(0)
        Check.IsTrue(Not IsDBNull(oElemento) AndAlso CInt(oElemento) > 0, "document linked to its signed element")
        Check.AreEqual(3, CInt(Tabla(oDatabase, "SELECT Id_Transformacion FROM Elementos_Firmados WHERE Id_Elemento_Firmado = " & CInt(oElemento)).Rows(0)(0)), "transformation")

        Firmar(oDatabase, 5, "FIRMA-2")
        Firmar(oDatabase, 6, "FIRMA-3")

        Dim dtFirmas As DataTable = Tabla(oDatabase, "SELECT Id_Certificado, Id_Orden, Firma FROM Instancias_Firmas WHERE Id_Elemento_Firmado = " & CInt(oElemento) & " ORDER BY Id_Orden")
        Check.AreEqual(2, dtFirmas.Rows.Count, "signatures")
        Check.AreEqual("5|1|FIRMA-2", dtFirmas.Rows(0)(0).ToString() & "|" & dtFirmas.Rows(0)(1).ToString() & "|" & dtFirmas.Rows(0)(2).ToString(), "replaced")
        Check.AreEqual("6|2|FIRMA-3", dtFirmas.Rows(1)(0).ToString() & "|" & dtFirmas.Rows(1)(1).ToString() & "|" & dtFirmas.Rows(1)(2).ToString(), "added")
    End Sub

    ''' <summary>A document that is not in the expediente cannot be signed: the error is logged, LogSavedException thrown.</summary>
    <Test>
    Public Sub DocumentoInexistenteNoSeFirma()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase, "DELETE FROM Documentos;" & vbLf)

        Check.Throws(Of LogSavedException)(Sub() Firmar(oDatabase, 5, "FIRMA"))
        Check.AreEqual(0, Tabla(oDatabase, "SELECT * FROM Instancias_Firmas").Rows.Count, "signatures")
    End Sub

    ''' <summary>A work for an expediente that does not exist is not stored: the reason comes back as a message, not thrown.</summary>
    <Test>
    Public Sub TrabajoEnExpedienteInexistenteSeRechaza()
        Dim oDatabase As DBProvider = ConDocumento()

        Dim dSet As DataSet = New Documento().WebCeInsertTrabajo(99, Now, 1, 1, 1, 2, 7, "", 1, 0, 0, 0, 0, Nothing, Nothing, Nothing, 10, 1, True, "prueba")

        Check.IsTrue(dSet.Tables("Trabajos") Is Nothing, "no work returned")
        Dim dtMensajes As DataTable = dSet.Tables("MensajesProcesado")
        Check.AreEqual(1, dtMensajes.Rows.Count, "messages")
        Check.AreEqual(425, CInt(dtMensajes.Rows(0)("IdTipo")), "error of the expediente")
        Check.IsTrue(CStr(dtMensajes.Rows(0)("Mensaje")).EndsWith(" 99"), "names the expediente: " & CStr(dtMensajes.Rows(0)("Mensaje")))
        Check.AreEqual(1, Tabla(oDatabase, "SELECT * FROM Documentos").Rows.Count, "documents")
    End Sub

    ''' <summary>
    ''' A professional not yet on the document is added with his functions; updating him then keeps only the
    ''' functions listed (the others are closed).
    ''' </summary>
    <Test>
    Public Sub ProfesionalDelDocumentoConSusFunciones()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase, "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo) VALUES (3, 'DO');" & vbLf &
                                       "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo) VALUES (4, 'DEO');" & vbLf)
        Dim oDocumento As New Documento()

        Check.IsTrue(Not oDocumento.ActualizarProfesionalDeDocumento(Nothing, 1, 2, 7, 50, 1, "3", "prueba"), "not on the document yet")
        oDocumento.InsertarProfesionalDeDocumento(Nothing, 1, 2, 7, 1, 50, 1, "3,4", New Object() {"prueba"})
        Check.AreEqual(2, Tabla(oDatabase, "SELECT * FROM Documentos_Profesionales_Funciones WHERE Fecha_Final IS NULL").Rows.Count, "functions")

        Check.IsTrue(oDocumento.ActualizarProfesionalDeDocumento(Nothing, 1, 2, 7, 100, 0, "3", "prueba"), "updated")
        Dim dtProfesional As DataTable = Tabla(oDatabase, "SELECT Porcentaje, Firma FROM Documentos_Profesionales WHERE Id_Profesional = 7")
        Check.AreEqual(1, dtProfesional.Rows.Count, "one row")
        Check.AreEqual(100.0, CDbl(dtProfesional.Rows(0)("Porcentaje")), "share")
        Dim dtFunciones As DataTable = Tabla(oDatabase, "SELECT Id_Funcion FROM Documentos_Profesionales_Funciones WHERE Fecha_Final IS NULL")
        Check.AreEqual(1, dtFunciones.Rows.Count, "functions in force")
        Check.AreEqual(3, CInt(dtFunciones.Rows(0)(0)), "function kept")
    End Sub

    ''' <summary>
    ''' The case file's card (Expediente.GetExpediente on TorneRa's local file): member 1234, with the entity the first start
    ''' takes from start.sh's server seed, Proyectista on the case file's document, is listed once with her name and PRO.
    ''' </summary>
    <Test>
    Public Sub FichaDeExpedienteListaAlColegiadoConSuFuncion()
        Part009Tests.EnTorneRa(AddressOf FichaDeExpediente)
    End Sub

    Public Shared Sub FichaDeExpediente()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (8, 'Arquitecta', 'De', 'Prueba');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (5, '2600005', 'Casa');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo) VALUES (5, 1, 'Proyecto basico');" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 1, 1234);" & vbLf &
            "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (5, 1, 1234, 30, '2026-01-01 09:00:00');" & vbLf)

        Dim dtColegiados As DataTable = New Expediente().GetExpediente(5, 1, "prueba").Tables("Colegiados")

        Check.AreEqual(1, dtColegiados.Rows.Count, "listed once")
        Check.AreEqual("Arquitecta De Prueba|PRO", CStr(dtColegiados.Rows(0)("nombre")) & "|" & CStr(dtColegiados.Rows(0)("funcion")).Trim(), "her name and function")
    End Sub

    ''' <summary>The members of a document on TorneRa's local file (Access): a person is listed with her given name and both surnames.</summary>
    <Test>
    Public Sub ColegiadosDeDocumentoEnTorneRaConSusDosApellidos()
        Part009Tests.EnTorneRa(AddressOf ColegiadosDeDocumento)
    End Sub

    Public Shared Sub ColegiadosDeDocumento()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (8, 'Arquitecta', 'De', 'Prueba');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo) VALUES (5, 1, 'Proyecto basico');" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 1, 1234);" & vbLf)

        Dim dtColegiados As DataTable = New Documento().DameColegiadosDeDocumento(Nothing, 5, 1, False, 0).Tables("Colegiados")

        Check.AreEqual(1, dtColegiados.Rows.Count, "members")
        Check.AreEqual("Arquitecta De Prueba", CStr(dtColegiados.Rows(0)("nombre")))
    End Sub

    ''' <summary>
    ''' A member put on a document with no functions yet (the server, without tracing) gets the functions listed.
    ''' </summary>
    <Test>
    Public Sub ColegiadoSinFuncionesRecibeLasFuncionesDadas()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = False
        Dim oDatabase As DBProvider = ConColegiadoEnDocumento()

        Check.IsTrue(New Documento().ActualizarColegiadoDeDocumento(Nothing, 1, 2, 1234, "3", 100, -1, 1, "prueba"), "functions written")
        Check.AreEqual("3", FuncionesEnVigor(oDatabase), "functions in force")
    End Sub

    ''' <summary>
    ''' On TorneRa's local file, function 1 of a member changed for function 11 is closed, though "11" holds a 1.
    ''' </summary>
    <Test>
    Public Sub FuncionQuitadaDelColegiadoEnTorneRaSeCierra()
        Part009Tests.EnTorneRa(AddressOf FuncionQuitadaDelColegiado)
    End Sub

    Public Shared Sub FuncionQuitadaDelColegiado()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Dim oDatabase As DBProvider = ConColegiadoEnDocumento()
        StandInDatabase.Run(oDatabase, "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (1, 2, 1234, 1, '2026-01-01 09:00:00');" & vbLf)

        Call New Documento().ActualizarColegiadoDeDocumento(Nothing, 1, 2, 1234, "11", 100, -1, 1, "prueba")
        Check.AreEqual("11", FuncionesEnVigor(oDatabase), "functions in force")
    End Sub

    ''' <summary>Member 1234 on document 2 of expediente 1, and the member functions 1, 3 and 11.</summary>
    Private Shared Function ConColegiadoEnDocumento() As DBProvider
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (8, 'Arquitecta', 'De', 'Prueba');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado, Porcentaje, Firma) VALUES (1, 2, 1234, 100, 1);" & vbLf &
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo) VALUES (1, 'F1');" & vbLf &
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo) VALUES (3, 'F3');" & vbLf &
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo) VALUES (11, 'F11');" & vbLf)
        Return oDatabase
    End Function

    Private Shared Function FuncionesEnVigor(ByVal oDatabase As DBProvider) As String
        Return String.Join(",", Tabla(oDatabase, "SELECT Id_Funcion FROM Documentos_Colegiados_Funciones WHERE Id_Colegiado = 1234 AND Fecha_Final IS NULL ORDER BY Id_Funcion").Rows.Cast(Of DataRow)().Select(Function(oRow) oRow(0).ToString()))
    End Function

    ''' <summary>The versions of a branch without the void ones (as 032's structure asks for them), newest first.</summary>
    <Test>
    Public Sub VersionesDeRamaSinLasAnuladasYDescendentes()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TP_Ramas (Id_Rama, Numero_Rama) VALUES (1, 1);" & vbLf &
            "INSERT INTO TP_Ramas_Documentos (Id_Rama, Id_Expediente, Id_Documento) VALUES (1, 5, 1);" & vbLf &
            "INSERT INTO TP_Versiones (Id_Version, Id_Rama, Numero_Version, Sin_Efecto, Fecha_Consolidacion) VALUES (10, 1, 1, 0, '2024-01-01 10:00:00');" & vbLf &
            "INSERT INTO TP_Versiones (Id_Version, Id_Rama, Numero_Version, Sin_Efecto, Fecha_Consolidacion) VALUES (11, 1, 2, 1, '2024-02-01 10:00:00');" & vbLf &
            "INSERT INTO TP_Versiones (Id_Version, Id_Rama, Numero_Version, Sin_Efecto, Fecha_Consolidacion) VALUES (12, 1, 3, 0, '2024-03-01 10:00:00');" & vbLf)

        Dim dtVersiones As DataTable = New Documento().DameVersionesDeRama(Nothing, 1, True, True, 1).Tables("VersionesDeRama")

        Check.AreEqual("12,10", String.Join(",", dtVersiones.Rows.Cast(Of DataRow)().Select(Function(oRow) oRow("Id_Version").ToString())), "versions in force, newest first")
    End Sub

    ''' <summary>
    ''' A document's deletion on the traced server lists the file of a structure never imported (no import flag) to be
    ''' removed, as the whole case file's deletion does; not a consolidated one.
    ''' </summary>
    <Test>
    Public Sub BorradoDeDocumentoListaLosArchivosNoImportados()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Tipo_Estructura, Titulo, Importada_Version_Procedencia) VALUES (10, 1, 1, 4, 'propio.pdf', NULL);" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Tipo_Estructura, Titulo, Importada_Version_Procedencia) VALUES (11, 1, 1, 4, 'importado.pdf', 1);" & vbLf &
            "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (1, 'propio.pdf');" & vbLf &
            "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (2, 'importado.pdf');" & vbLf &
            "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (10, 1);" & vbLf &
            "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (11, 2);" & vbLf)
        Part032RegistroTests.Traza("1")
        Try
            Dim dtDocumento As DataTable = New Documento().ObtenerRutasFicherosFisicos(1, 1, 1).Tables("Rutas")
            Dim dtExpediente As DataTable = New Documento().ObtenerRutasFicherosFisicos(1, 2).Tables("Rutas")
            Check.AreEqual("propio.pdf", String.Join("|", dtDocumento.Rows.Cast(Of DataRow)().Select(Function(oRow) CStr(oRow("ruta")))), "document's deletion")
            Check.AreEqual("propio.pdf", String.Join("|", dtExpediente.Rows.Cast(Of DataRow)().Select(Function(oRow) CStr(oRow("ruta")))), "case file's deletion")
        Finally
            Part032RegistroTests.Traza("0")
        End Try
    End Sub

    ''' <summary>Closing a document's state closes only its open row: the earlier closing date stays in the history.</summary>
    <Test>
    Public Sub CerrarEstadoConservaElCierreAnterior()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim sEstado As String = CInt(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.EnTramite).ToString()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento) VALUES (" & sEstado & ");" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial, Fecha_Final) VALUES (" & sEstado & ", 70, '2024-01-01 09:00:00', '2024-01-02 09:00:00');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (" & sEstado & ", 70, '2024-03-01 09:00:00');" & vbLf)

        Using dbCmd As IDbCommand = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdUpdateFechaEstadosDocumentos(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.EnTramite, 70, New Object() {"prueba"})
            oDatabase.ExecuteQuery(dbCmd)
        End Using

        Dim dtEstados As DataTable = Tabla(oDatabase, "SELECT Fecha_Final FROM ESTADOS_DOCUMENTOS WHERE Id_Objeto_Unico_WorkFlow = 70 ORDER BY Fecha_Inicial")
        Check.AreEqual(New Date(2024, 1, 2, 9, 0, 0), CDate(dtEstados.Rows(0)(0)), "earlier closing kept")
        Check.IsTrue(Not IsDBNull(dtEstados.Rows(1)(0)), "open state closed")
    End Sub

    ''' <summary>
    ''' The calculation method of a work whose procedure is neither Visado nor Rexistro (Visado urgente) is "0": no method
    ''' applies, and no error is raised.
    ''' </summary>
    <Test>
    Public Sub MetodoCalculoDeTrabajoNiVisadoNiRexistroEsCero()
        StandInDatabase.Create("DBCentral")
        Dim dtTrabajos As New DataTable("Trabajos")
        For Each sColumna As String In New String() {"Id_tipo_Trabajo", "id_tipo_grupo_tematico", "id_tipo_autorizacion_municipal", "id_tipo_tramite", "es_trabajo_modificado_correcion_basica"}
            dtTrabajos.Columns.Add(sColumna, GetType(Integer))
        Next
        Dim drTrabajo As DataRow = dtTrabajos.Rows.Add(1, 3, 1, 1, 0)

        Dim oMetodo As Object = GetType(DatosTecnicos).GetMethod("WebceDameMetodoCalculoGuia", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New DatosTecnicos(), New Object() {drTrabajo})

        Check.AreEqual("0", CStr(oMetodo), "no method applies")
    End Sub

    ''' <summary>Files to approve: one without a signature fails the check, naming the file.</summary>
    <Test>
    Public Sub ArchivoSinFirmaNoPasaLaComprobacion()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO Archivos (Id_Archivo, Id_Elemento_Firmado) VALUES (20, 8);" & vbLf &
                                       "INSERT INTO Archivos (Id_Archivo) VALUES (21);" & vbLf &
                                       "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Numero_Serie, Fecha_Firma, Fecha_Inicio_Validez_Certificado, Fecha_Fin_Validez_Certificado) VALUES (8, 10, 'AB12', '2024-01-01 00:00:00', '2020-01-01 00:00:00', '2030-01-01 00:00:00');" & vbLf)
        Dim dSetArchivos As New DataSet
        Dim dtArchivos As DataTable = dSetArchivos.Tables.Add("Archivos")
        dtArchivos.Columns.Add("id_archivo", GetType(Integer))
        dtArchivos.Columns.Add("titulo", GetType(String))
        dtArchivos.Rows.Add(20, "Memoria.pdf")
        Dim sErrores As String = ""

        Check.IsTrue(New FirmaDigital().ComprobarFirmas(dSetArchivos, New Date(2024, 3, 1), sErrores), "signed with a valid certificate")
        dtArchivos.Rows.Add(21, "Planos.pdf")
        Check.IsTrue(Not New FirmaDigital().ComprobarFirmas(dSetArchivos, New Date(2024, 3, 1), sErrores), "file without signature")
        Check.IsTrue(sErrores.Contains("Planos.pdf"), "reason names the file: " & sErrores)
    End Sub

    ''' <summary>An encrypted PDF counts as protected, an open one does not.</summary>
    <Test>
    Public Sub PdfCifradoEsProtegido()
        Dim sAbierto As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "p037-abierto.pdf")
        Dim sCifrado As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "p037-cifrado.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(sAbierto))
        EscribirPdf(sAbierto, False)
        EscribirPdf(sCifrado, True)

        Check.IsTrue(Not New PdfManager().ArchivoProtegido(sAbierto), "open PDF")
        Check.IsTrue(New PdfManager().ArchivoProtegido(sCifrado), "encrypted PDF")
    End Sub

    Private Shared Sub EscribirPdf(ByVal sRuta As String, ByVal bCifrado As Boolean)
        Using oStream As New FileStream(sRuta, FileMode.Create)
            Dim oDocumento As New iTextSharp.text.Document()
            Dim oWriter As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(oDocumento, oStream)
            If bCifrado Then oWriter.SetEncryption(Nothing, Text.Encoding.ASCII.GetBytes("clave"), iTextSharp.text.pdf.PdfWriter.AllowPrinting, iTextSharp.text.pdf.PdfWriter.STANDARD_ENCRYPTION_128)
            oDocumento.Open()
            oDocumento.Add(New iTextSharp.text.Paragraph("Memoria del proyecto"))
            oDocumento.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Documento.FuncionesDeColegiado.vb: a member's equivalences "14" then "4" (functions 1 and 2 in order) both reach
    ''' ids_funciones; "4" is not taken for a part of "14,".
    ''' </summary>
    <Test>
    Public Sub FuncionesDeColegiadoConEquivalenciaSufijoDeOtra()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo, Equivalencia_Nuevas_Funciones, Equivalencia_Nuevas_Funciones_Codigo) VALUES (1, 'F1', '14', 'N14');" & vbLf &
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Codigo, Equivalencia_Nuevas_Funciones, Equivalencia_Nuevas_Funciones_Codigo) VALUES (2, 'F2', '4', 'N4');" & vbLf &
            "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (1, 2, 1234, 1, '2024-01-01');" & vbLf &
            "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (1, 2, 1234, 2, '2024-01-01');" & vbLf)
        Dim dtColegiados As New DataTable("Colegiados")
        dtColegiados.Columns.Add("id_expediente", GetType(Integer))
        dtColegiados.Columns.Add("id_documento", GetType(Integer))
        dtColegiados.Columns.Add("id_colegiado", GetType(Integer))
        dtColegiados.Rows.Add(1, 2, 1234)

        Call New Documento().PreparaTablaConFuncionesDeColegiado(Nothing, dtColegiados)

        Check.AreEqual("14,4", dtColegiados.Rows(0)("ids_funciones").ToString(), "equivalences of both functions")
    End Sub

    ''' <summary>
    ''' An owner entity with no members gets an empty invoice list (Documento.WebCeTrabajo WebCeGetListadoFacturas): the "Facturas"
    ''' table stays Nothing otherwise, and adding it to the data set throws.
    ''' </summary>
    <Test>
    Public Sub ListadoDeFacturasDeEntidadSinColegiadosEsVacio()
        ConDocumento()

        Dim dSet As DataSet = New Documento().WebCeGetListadoFacturas(New Date(2026, 1, 1), New Date(2026, 12, 31), 10, 1, "prueba")

        Check.IsTrue(dSet.Tables("Facturas") IsNot Nothing, "invoice table")
        Check.AreEqual(0, dSet.Tables("Facturas").Rows.Count, "no invoices")
    End Sub

    ''' <summary>
    ''' A member may operate on his case file whose work is number 300 (Documento.WebCeComprobacionesAgentes WebCeComprobacionesPermisosEsTrabajoDeIdEntidad
    ''' and its callers in Expediente.WebCeCrearYComprobaciones): a work id above 255 overflowed a Byte and the check failed.
    ''' </summary>
    <Test>
    Public Sub ColegiadoOperaEnSuTrabajoDeNumeroMayorQue255()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
                                       "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
                                       "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (5, '2600005', 'Casa');" & vbLf &
                                       "INSERT INTO Documentos (Id_Expediente, Id_Documento) VALUES (5, 300);" & vbLf &
                                       "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 300, 1234);" & vbLf)

        Check.IsTrue(New Expediente().WebCeComprobacionesPermisosEsExpedienteDeIdEntidadParaOperar(5, 8), "his case file")
    End Sub

    ''' <summary>
    ''' Attaching CFO files where a row cannot be written (a row with content and no name) returns -1 and leaves
    ''' nothing behind in the compression folder: no zip held open, no temporary folder.
    ''' </summary>
    <Test>
    Public Sub ArchivosCFOFallidosNoDejanNadaEnCompresion()
        ConDocumento()
        Dim sCompresion As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
        IO.Directory.CreateDirectory(sCompresion)
        Dim iAntes As Integer = IO.Directory.GetFileSystemEntries(sCompresion).Length
        Dim dtArchivos As New DataTable
        dtArchivos.Columns.Add("nombre", GetType(String))
        dtArchivos.Columns.Add("Content", GetType(Byte()))
        dtArchivos.Rows.Add(DBNull.Value, New Byte() {1, 2, 3})

        Check.AreEqual(-1, New Documento().AsociarArchivosCFOTramite(1, 2, 1, dtArchivos, "prueba"), "refused")
        Check.AreEqual(iAntes, IO.Directory.GetFileSystemEntries(sCompresion).Length, "entries left in the compression folder")
    End Sub

    ''' <summary>
    ''' With no open delivery, the latest of numbered deliveries is the highest number: "ENTREGA 10" comes after
    ''' "ENTREGA 2" (EstructuraDocumentalBBDD.EntregasYAlmacen BuscarUltimaEntrega compared the titles as text).
    ''' </summary>
    <Test>
    Public Sub UltimaEntregaNumeradaSeComparaPorNumero()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase, "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (20, 1, 2, 5, 'ENTREGA 2', '2020-01-01');" & vbLf &
                                       "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (21, 1, 2, 5, 'ENTREGA 10', '2021-01-01');" & vbLf)

        Check.AreEqual("ENTREGA 10", New EstructuraDocumental().DameUltimaEntrega(1, 2), "latest delivery")
    End Sub

    ''' <summary>
    ''' Expediente.EmisionLibroOrdenes: an IXMEVIO order book issued without an order yet (-1) commits its transaction and reports success.
    ''' </summary>
    <Test>
    Public Sub LibroOrdenesIxmevioEmitidoDevuelveExito()
        StandInDatabase.Create("DBCentral")

        Check.IsTrue(New Expediente().EmitirLibroOrdenesIXMEVIO(1, 1, -1, New DataSet(), "prueba"), "issued")
    End Sub

    ''' <summary>
    ''' Archive codes of a new office and year (no sequence yet) on the server: the sequence is made on the first call,
    ''' so the codes count 0001, 0002 and do not all end in zeros (Expediente.GetCodigoArchivoNuevoExpediente).
    ''' </summary>
    <Test>
    Public Sub CodigoDeArchivoNuevoCuentaDesdeUno()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = False
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (5, '03');" & vbLf)
        Dim oExpediente As New Expediente()

        Dim sPrimero As String = oExpediente.GetCodigoArchivoNuevoExpediente(Nothing, New Date(2024, 3, 1), 5, True)
        Dim sSegundo As String = oExpediente.GetCodigoArchivoNuevoExpediente(Nothing, New Date(2024, 3, 1), 5, True)

        Check.AreEqual("03240001|03240002", sPrimero & "|" & sSegundo, "codes of office 03, 2024")
    End Sub

    ''' <summary>
    ''' A new case file on the server through the short Expediente.InsertExpediente (no antecedent, no archive code), in a year
    ''' at or past that of the new codes (no AnoEntradaNuevoCodigoExpediente here: year 0): the office is read from the code
    ''' given, as the antecedent overload does, and the case file is stored with the next archive code of office 03 in 2024.
    ''' </summary>
    <Test>
    Public Sub ExpedienteNuevoSinCodigoDeArchivoSeGuarda()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = False
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (5, '03');" & vbLf &
            "ALTER TABLE Expedientes ADD Id_Clase_Encargo int NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Id_Trabajo int NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Id_Estatus int NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Fecha_Cierre datetime NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Observaciones nvarchar(255) NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Id_Delegacion_Almacen int NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Antecedente nvarchar(50) NULL;" & vbLf &
            "ALTER TABLE Expedientes ADD Id_Objeto_Unico_Avisable int NULL;" & vbLf &
            "CREATE TABLE Expedientes_Tarifas (Id_Expediente int, Id_Tarifa int, Ultima_Modificacion_Usuario nvarchar(50), Ultima_Modificacion_Fecha datetime);" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Archivo) VALUES (900, '2400006', '03240006');" & vbLf)
        Dim dtAtributos As New DataTable("Atributos")
        dtAtributos.Columns.Add("id_Atributo", GetType(Integer))
        dtAtributos.Columns.Add("valor", GetType(String))

        Dim iIdExpediente As Integer = New Expediente().InsertExpediente("03240001", "", 1, New Generic.ServiceComponents.Number(1), 1, New Date(2024, 3, 1), Nothing, "Casa", "", "1", 10, 1, dtAtributos, New Object() {"prueba"})

        Dim dtExpediente As DataTable = Tabla(oDatabase, "SELECT Expediente_Codigo_Archivo, Titulo FROM Expedientes WHERE Id_Expediente = " & iIdExpediente)
        Check.AreEqual(1, dtExpediente.Rows.Count, "case file stored")
        Check.AreEqual("03240007|Casa", CStr(dtExpediente.Rows(0)(0)) & "|" & CStr(dtExpediente.Rows(0)(1)), "its archive code and title")
    End Sub

    ''' <summary>
    ''' A case file with two addresses exports each address's own data once (IntercambioDatos.DomiciliosDeExpediente),
    ''' not the first address twice.
    ''' </summary>
    <Test>
    Public Sub ExportacionLlevaCadaDomicilioDelExpediente()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_Domicilios (id_domicilio, calle) VALUES (71, 'Rua Primeira');" & vbLf &
            "INSERT INTO DATOS_Domicilios (id_domicilio, calle) VALUES (72, 'Rua Segunda');" & vbLf &
            "INSERT INTO DATOS_Objetos_Domicilios (id_objeto_con_domicilio, id_domicilio, Id_Tipo_Domicilio) VALUES (5, 71, 3);" & vbLf &
            "INSERT INTO DATOS_Objetos_Domicilios (id_objeto_con_domicilio, id_domicilio, Id_Tipo_Domicilio) VALUES (5, 72, 3);" & vbLf)
        Dim sDomicilios As New Text.StringBuilder

        GetType(IntercambioDatos).GetMethod("DomiciliosDeExpediente", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New IntercambioDatos(), New Object() {5, sDomicilios})

        Dim sXml As String = sDomicilios.ToString()
        Check.IsTrue(sXml.Contains("Rua Primeira") AndAlso sXml.Contains("Rua Segunda"), "both addresses: " & sXml)
    End Sub

    ''' <summary>
    ''' On TorneRa's local file, a case file with no commission yet (no document 219) may have its first one created
    ''' (Expediente.ComprobarSiEsPosibleCrearNuevaEncargo).
    ''' </summary>
    <Test>
    Public Sub PrimerEncargoDeExpedienteEnTorneRaSePuedeCrear()
        Part009Tests.EnTorneRa(AddressOf PrimerEncargoDeExpediente)
    End Sub

    Public Shared Sub PrimerEncargoDeExpediente()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (5, '2600005', 'Casa');" & vbLf)

        Check.IsTrue(New Expediente().ComprobarSiEsPosibleCrearNuevaEncargo(5), "first commission allowed")
    End Sub

    ''' <summary>
    ''' Deleting one document on TorneRa's local file removes the health-and-safety authors and members of that
    ''' document's studies alone; the other document's stay (Documento.Borrado BorrarDocumentoTablas).
    ''' </summary>
    <Test>
    Public Sub BorrarDocumentoEnTorneRaConservaLosAutoresDeOtroDocumento()
        Part009Tests.EnTorneRa(AddressOf BorrarDocumentoConEstudiosDeSeguridad)
    End Sub

    Public Shared Sub BorrarDocumentoConEstudiosDeSeguridad()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (5, '2600005');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Carpeta) VALUES (5, 1, 1);" & vbLf &
            "INSERT INTO Carpetas (Id_Expediente, Id_Carpeta, Id_Documento) VALUES (5, 1, 1);" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Carpeta) VALUES (5, 2, 2);" & vbLf &
            "INSERT INTO Carpetas (Id_Expediente, Id_Carpeta, Id_Documento) VALUES (5, 2, 2);" & vbLf &
            "INSERT INTO Estudios_Seguridad_Salud (Id_Expediente, Id_Documento, Id_Fase_SS, ID_Orden) VALUES (5, 1, 1, 1);" & vbLf &
            "INSERT INTO Estudios_Seguridad_Salud (Id_Expediente, Id_Documento, Id_Fase_SS, ID_Orden) VALUES (5, 2, 1, 2);" & vbLf &
            "INSERT INTO Estudios_Seguridad_Salud_Autores (Id_Expediente, Id_Fase_SS, Num_Orden) VALUES (5, 1, 1);" & vbLf &
            "INSERT INTO Estudios_Seguridad_Salud_Autores (Id_Expediente, Id_Fase_SS, Num_Orden) VALUES (5, 1, 2);" & vbLf &
            "INSERT INTO Estudios_Seguridad_Salud_Colegiados (Id_Expediente, Id_Fase_SS, Num_Orden) VALUES (5, 1, 2);" & vbLf)

        Call New Documento().BorrarDocumento(5, 1, True)

        Dim sQuedan As String = String.Join(",", Tabla(oDatabase, "SELECT Num_Orden FROM Estudios_Seguridad_Salud_Autores").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString())) & "|" &
                                String.Join(",", Tabla(oDatabase, "SELECT Num_Orden FROM Estudios_Seguridad_Salud_Colegiados").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        Check.AreEqual("2|2", sQuedan, "the other document's author and member")
    End Sub

    ''' <summary>
    ''' The Cu and Ct coefficient types that SuperficiesTransformacion loads (language 2), on a new server
    ''' database: Ct 5 (Valor 1.2), and the given Cu uses as "id,Nombre,Orden" (Nombre_Corto is the Nombre).
    ''' The surfaces sequence is there for rows the grid adds.
    ''' </summary>
    Private Shared Sub TiposSuperficiesPorUso(ByVal ParamArray sUsos() As String)
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim sScript As String =
            "CREATE TABLE Tipos_Baremacion_Coeficientes_Uso_Valores (Id_Tipo_Coeficiente_Uso int, Id_Coeficiente_Uso int, Valor nvarchar(20), Orden int);" & vbLf &
            "CREATE TABLE Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas (Id_Tipo_Coeficiente_Uso int, Id_Coeficiente_Uso int, Id_Idioma int, Nombre nvarchar(50), Nombre_Corto nvarchar(20));" & vbLf &
            "INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (191, 'Documentos_Superficies_Baremar', 500);" & vbLf &
            "INSERT INTO Tipos_Baremacion_Coeficientes_Uso_Valores VALUES (1, 5, '1.2', NULL);" & vbLf &
            "INSERT INTO Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas VALUES (1, 5, 2, 'Nova', 'N');" & vbLf
        For Each sUso As String In sUsos
            Dim s() As String = sUso.Split(","c)
            sScript &= "INSERT INTO Tipos_Baremacion_Coeficientes_Uso_Valores VALUES (2, " & s(0) & ", '1', " & s(2) & ");" & vbLf &
                       "INSERT INTO Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas VALUES (2, " & s(0) & ", 2, '" & s(1) & "', '" & s(1) & "');" & vbLf
        Next
        StandInDatabase.Run(oDatabase, sScript)
    End Sub

    ''' <summary>
    ''' The stored surfaces of a document as the data-technique screens hold them (table Superficies), one
    ''' row per "Cu,Superficie" given, all on floor 1 with Ct 5, so that they form one grid row.
    ''' </summary>
    Private Shared Function SuperficiesDeDocumento(ByVal ParamArray sFilas() As String) As DataSet
        Dim dTable As New DataTable("Superficies")
        For Each sColumna As String In New String() {"Id_Superficie", "Id_Expediente", "Id_Documento", "Planta", "Id_Tipo_Planta", "Id_Tipo_Superficie", "Id_Coeficiente_Uso_Ct", "Numero_Plantas", "Id_Coeficiente_Uso_Cu"}
            dTable.Columns.Add(sColumna, GetType(Integer))
        Next
        dTable.Columns.Add("Ct", GetType(String))
        dTable.Columns.Add("Cu", GetType(String))
        dTable.Columns.Add("Superficie", GetType(Double))
        dTable.Columns.Add("Fecha_Eliminacion", GetType(Date))
        For i As Integer = 0 To sFilas.Length - 1
            Dim s() As String = sFilas(i).Split(","c)
            dTable.Rows.Add(i + 1, 1, 2, 1, 1, 1, 5, 1, CInt(s(0)), "1.2", "1", CDbl(s(1)), DBNull.Value)
        Next
        Dim dSet As New DataSet
        dSet.Tables.Add(dTable)
        dSet.AcceptChanges()
        Return dSet
    End Function

    Private Shared Function VistaPorUsos(ByVal dSet As DataSet) As SuperficiesTransformacion
        Dim oSt As New SuperficiesTransformacion(dSet, CByte(2), "DBCentral")
        oSt.NombreTablaInicial = "Superficies"
        oSt.IdExpediente = 1
        oSt.IdDocumento = 2
        oSt.TransformaVistaSuperficies(CByte(2))
        Return oSt
    End Function

    ''' <summary>
    ''' Removing the first two of three uses at once leaves the third as use 1, in column 1.
    ''' </summary>
    <Test>
    Public Sub SuperficiesTransformacion_QuitarDosUsosNoDejaHueco()
        TiposSuperficiesPorUso("1,A,1", "2,B,1", "3,C,1")
        Dim oSt As SuperficiesTransformacion = VistaPorUsos(SuperficiesDeDocumento("1,10", "2,20", "3,30"))
        Dim dSeleccion As New DataTable
        dSeleccion.Columns.Add("Id_coeficiente_Uso", GetType(Integer))
        dSeleccion.Rows.Add(3)

        oSt.GestionaSeleccionUsosCu(dSeleccion)

        Check.AreEqual("1", oSt.DameListaCoeficientesCu().Select("Id_coeficiente_Uso=3")(0)("Orden").ToString(), "Orden of use C")
        Check.AreEqual("1", oSt.dTableIntermedio.Select("Id_Coeficiente_Uso_Cu=3")(0)("Columna").ToString(), "Columna of use C")
    End Sub

    ''' <summary>A surface cleared in the grid is written back as no surface: its stored row is stamped deleted.</summary>
    <Test>
    Public Sub SuperficiesTransformacion_CeldaVaciadaBorraLaSuperficie()
        TiposSuperficiesPorUso("1,Viv,2", "2,Gar,1")
        Dim dSet As DataSet = SuperficiesDeDocumento("1,100", "2,40")
        Dim oSt As SuperficiesTransformacion = VistaPorUsos(dSet)
        oSt.dTableFinal.Rows(0)("Viv") = DBNull.Value

        oSt.PreparaVistaPlantasParaGuardar()

        Check.IsTrue(Not IsDBNull(dSet.Tables("Superficies").Rows(0)("Fecha_Eliminacion")), "cleared surface stamped deleted")
        Check.IsTrue(IsDBNull(dSet.Tables("Superficies").Rows(1)("Fecha_Eliminacion")), "other surface kept")
        Check.AreEqual(40.0, dSet.Tables("Superficies").Rows(1)("Superficie"), "other surface")
    End Sub

    ''' <summary>
    ''' A surface entered in a new grid row, next to a stored surface already stamped deleted, gets a row
    ''' of its own: changing it afterwards changes that row, not the deleted one.
    ''' </summary>
    <Test>
    Public Sub SuperficiesTransformacion_SuperficieNuevaNoTocaLaBorrada()
        TiposSuperficiesPorUso("1,Viv,1")
        Dim dSet As DataSet = SuperficiesDeDocumento("1,100", "1,50")
        dSet.Tables("Superficies").Rows(1)("Fecha_Eliminacion") = New Date(2026, 1, 1)
        Dim oSt As SuperficiesTransformacion = VistaPorUsos(dSet)
        oSt.dTableFinal.Rows.Add(DBNull.Value, 2, 1, 1, 5, "1.2", 1, 30.0)
        oSt.PreparaVistaPlantasParaGuardar()

        oSt.dTableFinal.Rows(1)("Viv") = 35.0
        oSt.PreparaVistaPlantasParaGuardar()

        Dim dInicial As DataTable = dSet.Tables("Superficies")
        Check.AreEqual(3, dInicial.Rows.Count, "stored rows")
        Check.AreEqual(50.0, dInicial.Rows(1)("Superficie"), "deleted surface")
        Check.AreEqual(35.0, dInicial.Rows(2)("Superficie"), "new surface")
    End Sub

    ''' <summary>
    ''' PdfManager.Compendio GetDatosDiligencia: the data of document 2's CFO diligence comes back loaded (expediente and
    ''' document rows); the Finally set the result to Nothing after the Return, so GenerarDiligenciaCFO got Nothing.
    ''' The stand-in's tables get the columns that the four queries name.
    ''' </summary>
    <Test>
    Public Sub PdfManager_DatosDiligenciaDevuelveLosDatosCargados()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim sColumnas As String = "Expedientes:Id_Clase_Encargo,Id_Trabajo,Id_Estatus,Fecha_Cierre,Observaciones,Id_Delegacion_Almacen,Antecedente;" &
                                  "Documentos:Numero_Viviendas_Afectadas,Id_Visador,Id_Delegacion_Economica,Observaciones,Titulo_Complementario,Id_Sello,Envio_Administracion,Id_Delegacion_Entrega,Id_Tipo_Fase,Id_Aplicacion_Origen;" &
                                  "Carpetas:Fecha"
        For Each sTabla As String In sColumnas.Split(";"c)
            For Each sColumna As String In sTabla.Split(":"c)(1).Split(","c)
                StandInDatabase.Run(oDatabase, "ALTER TABLE " & sTabla.Split(":"c)(0) & " ADD " & sColumna & " nvarchar(50) NULL;" & vbLf)
            Next
        Next
        StandInDatabase.Run(oDatabase, "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Titulo) VALUES (1, '2600001', 'Casa');" & vbLf &
                                       "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_Avisable) VALUES (1, 2, 40);" & vbLf)

        Dim dSet As DataSet = CType(GetType(PdfManager).GetMethod("GetDatosDiligencia", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New PdfManager(), New Object() {1, 2}), DataSet)

        Check.IsTrue(dSet IsNot Nothing, "diligence data returned")
        Check.AreEqual("2600001", CStr(dSet.Tables("Expediente").Rows(0)("expediente_codigo")), "expediente")
        Check.AreEqual(1, dSet.Tables("Documento").Rows.Count, "document rows")
    End Sub

    ''' <summary>
    ''' PdfManager.GenerarInformeVisado from an XSL-FO template, for document 2 whose certificate cannot be made: the failure
    ''' reaches the caller as LogSavedException, and no certificate file is written.
    ''' </summary>
    <Test>
    Public Sub PdfManager_CertificadoDeVisadoFallidoLlegaAlLlamador()
        ConDocumento()
        Dim sRuta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "p037-certificado.pdf")
        If File.Exists(sRuta) Then File.Delete(sRuta)

        Check.Throws(Of LogSavedException)(Sub() Call New PdfManager().GenerarInformeVisado(1, 2, sRuta, New Date(2026, 1, 1), Nothing))
        Check.IsTrue(Not File.Exists(sRuta), "no certificate")
    End Sub

    ''' <summary>
    ''' GetArchivoParte by path gives the part of a file in the document structure folder (RemoteDocStructPath),
    ''' and Nothing for a file outside it.
    ''' </summary>
    <Test>
    Public Sub ArchivoPorPartesSoloDeLaEstructuraDocumental()
        Dim oEstructura As New EstructuraDocumental()
        Dim sDentro As String = IO.Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), "EXP1")
        IO.Directory.CreateDirectory(sDentro)
        sDentro = IO.Path.Combine(sDentro, "plano.pdf")
        IO.File.WriteAllText(sDentro, "PLANO")
        Dim sFuera As String = IO.Path.Combine(IO.Path.GetTempPath(), "Part037Fuera.txt")
        IO.File.WriteAllText(sFuera, "FUERA")

        Check.AreEqual("PLANO", System.Text.Encoding.ASCII.GetString(oEstructura.GetArchivoParte(sDentro, 1, 1)), "file in the folder")
        Check.IsTrue(oEstructura.GetArchivoParte(sFuera, 1, 1) Is Nothing, "file outside the folder")
    End Sub

    ''' <summary>
    ''' The download of document 2, signed by member 1234: member 99, not among its signers, gets False and no
    ''' authorization is recorded; member 1234's is.
    ''' </summary>
    <Test>
    Public Sub AutorizacionDeDescargaSoloDeUnFirmante()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "CREATE TABLE SEI_Autorizaciones (Id_Colegiado int, Id_Expediente int, Id_Documento int, Autorizacion int, Ultima_Modificacion_Usuario nvarchar(50), Ultima_Modificacion_Fecha datetime);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado, Firma) VALUES (1, 2, 1234, 1);" & vbLf)
        Dim oEstructura As New EstructuraDocumental()

        Check.IsTrue(Not oEstructura.AutorizarDescargaDocumento(99, 1, 2, 1, "prueba"), "not a signer")
        Check.IsTrue(oEstructura.AutorizarDescargaDocumento(1234, 1, 2, 1, "prueba"), "the signer")
        Dim dtAutorizaciones As DataTable = Tabla(oDatabase, "SELECT Id_Colegiado FROM SEI_Autorizaciones")
        Check.AreEqual(1, dtAutorizaciones.Rows.Count, "authorizations")
        Check.AreEqual(1234, CInt(dtAutorizaciones.Rows(0)(0)), "the signer's")
    End Sub

    ''' <summary>
    ''' External agent 1 tied to the addresses "10.0.0.12, 10.0.0.13": each of them is let in with the password;
    ''' 10.0.0.1, which is not in the list, is not.
    ''' </summary>
    <Test>
    Public Sub AgenteSoloDesdeSusDirecciones()
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "CREATE TABLE SEI_Agentes_Externos (Id_Agente int, Id_Entidad int, Descripcion nvarchar(50), Contraseña nvarchar(50), Query nvarchar(50), Activo int, ips_vinculadas nvarchar(100));" & vbLf &
            "INSERT INTO SEI_Agentes_Externos VALUES (1, 8, 'Concello', 'clave', '', 1, '10.0.0.12, 10.0.0.13');" & vbLf)
        Dim oEstructura As New EstructuraDocumental()

        Check.IsTrue(oEstructura.bTienePermisosAgente(1, "clave", "10.0.0.12"), "first address")
        Check.IsTrue(oEstructura.bTienePermisosAgente(1, "clave", "10.0.0.13"), "second address")
        Check.IsTrue(Not oEstructura.bTienePermisosAgente(1, "clave", "10.0.0.1"), "address not in the list")
    End Sub

    ''' <summary>
    ''' The members and firm members of a document on TorneRa's local file (OLE DB), asked for member 1234: only
    ''' his row comes back, not member 5678's (Consultas.dbCmdSelectColegiadosDeDocumento).
    ''' </summary>
    <Test>
    Public Sub ColegiadoPedidoDeDocumentoEnTorneRaSoloEl()
        Part009Tests.EnTorneRa(AddressOf ColegiadoPedidoDeDocumento)
    End Sub

    Public Shared Sub ColegiadoPedidoDeDocumento()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (8, 'Arquitecta', 'De', 'Prueba');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (9, 1, '11111111H');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (9, 'Outro', 'Arquitecto', 'Mais');" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (5678, 9, 1);" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo) VALUES (5, 1, 'Proyecto basico');" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 1, 1234);" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 1, 5678);" & vbLf)

        Dim dtColegiados As DataTable = New Documento().DameColegiadosDeDocumento(Nothing, 5, 1, True, 1234).Tables("Colegiados")

        Check.AreEqual(1, dtColegiados.Rows.Count, "members")
        Check.AreEqual(1234, CInt(dtColegiados.Rows(0)("id_colegiado_actual")), "the member asked for")
    End Sub

    ''' <summary>
    ''' Closing the new-signature instances of a serial for document 3 of case file 2600005 (all its deliveries)
    ''' leaves those of document 30 open (EstructuraDocumental.ActualizarFechaFinalInstanciasNuevasFirmas).
    ''' </summary>
    <Test>
    Public Sub CierreDeInstanciasDeDocumentoNoCierraLasDeOtroDocumento()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Elemento_Firmado) VALUES (1, '2600005\3\1\plano.pdf', 11);" & vbLf &
            "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Elemento_Firmado) VALUES (2, '2600005\30\1\plano.pdf', 12);" & vbLf &
            "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Numero_Serie, Fecha_Firma) VALUES (11, 8, 'SERIE', '2026-01-01 09:00:00');" & vbLf &
            "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Numero_Serie, Fecha_Firma) VALUES (12, 8, 'SERIE', '2026-01-01 09:00:00');" & vbLf)

        Check.AreEqual(1, New EstructuraDocumental().ActualizarFechaFinalInstanciasNuevasFirmas("2600005", 3, "", "SERIE", New Object() {"prueba"}), "instances closed")
        Dim dtAbiertas As DataTable = Tabla(oDatabase, "SELECT Id_Elemento_Firmado FROM Instancias_Nuevas_Firmas WHERE Fecha_Final IS NULL")
        Check.AreEqual(1, dtAbiertas.Rows.Count, "instances left open")
        Check.AreEqual(12, CInt(dtAbiertas.Rows(0)(0)), "document 30's")
    End Sub

    ''' <summary>
    ''' The negative building surfaces of document 2 (-40 m2, 2 floors, ct and cu 1) give 80, whatever its
    ''' positive ones (DatosTecnicos.dGetBaremacionEdificacionMcNegativo).
    ''' </summary>
    <Test>
    Public Sub McNegativoSumaLasSuperficiesNegativas()
        StandInDatabase.Run(ConDocumento(),
            "CREATE TABLE Documentos_Superficies_Baremar (Id_Expediente int, Id_Documento int, Ct float, Cu float, Numero_Plantas int, Superficie float, Fecha_Eliminacion datetime);" & vbLf &
            "INSERT INTO Documentos_Superficies_Baremar VALUES (1, 2, 1, 1, 2, -40, NULL);" & vbLf &
            "INSERT INTO Documentos_Superficies_Baremar VALUES (1, 2, 1, 1, 1, 150, NULL);" & vbLf)

        Check.AreEqual(80.0, New DatosTecnicos().dGetBaremacionEdificacionMcNegativo(1, 2), "Mc negativo")
    End Sub

    ''' <summary>
    ''' The official-work data of document 2 with no cancellation reason (Anulado_Razon null): the insert stores it paid,
    ''' and the update then stores it unpaid and cancelled (DatosTecnicos InsertDocumentoDatosTecnicosObraOficial and
    ''' UpdateDocumentoDatosTecnicosObraOficial); the status fields are not left out.
    ''' </summary>
    <Test>
    Public Sub ObraOficialSinRazonDeAnulacionGuardaSuEstado()
        Dim oDatabase As DBProvider = ConDocumento()
        StandInDatabase.Run(oDatabase,
            "CREATE TABLE Documentos_DatosTecnicos_ObraOficial (Id_Expediente int, Id_Documento int, Id_Tipo int, Pc float, Hb float, Fecha datetime, Vivienda_Social int, Expediente_Admin int, Porcen_Vivienda_Social float, Porcen_Expediente_Admin float, " &
            "Cobrado int, Anulado int, Pendiente_Confirmar int, Error_Objetivo int, Recalculo int, Anulado_Razon nvarchar(255), Ultima_Modificacion_Usuario nvarchar(50), Ultima_Modificacion_Fecha datetime);" & vbLf)
        Dim dtDatos As New DataTable("Documentos_DatosTecnicos_ObraOficial")
        For Each sColumna As String In New String() {"Id_Expediente", "Id_Documento", "Id_Tipo", "Vivienda_Social", "Expediente_Admin", "Cobrado", "Anulado", "Pendiente_Confirmar", "Error_objetivo", "Recalculo"}
            dtDatos.Columns.Add(sColumna, GetType(Integer))
        Next
        For Each sColumna As String In New String() {"Pc", "Hb", "Porcen_Vivienda_Social", "Porcen_Expediente_Admin"}
            dtDatos.Columns.Add(sColumna, GetType(Double))
        Next
        dtDatos.Columns.Add("FECHA", GetType(Date))
        dtDatos.Columns.Add("Anulado_Razon", GetType(String))
        Dim drDatos As DataRow = dtDatos.Rows.Add(1, 2, 2, 0, 0, 1, 0, 0, 0, 0, 1000.0, DBNull.Value, 16.0, 0.0, New Date(2026, 1, 1), DBNull.Value)
        Dim fEstado As Func(Of String) = Function() String.Join("|", Tabla(oDatabase, "SELECT Cobrado, Anulado FROM Documentos_DatosTecnicos_ObraOficial").Rows(0).ItemArray.Select(Function(o) o.ToString()))

        Call New DatosTecnicos().InsertDocumentoDatosTecnicosObraOficial(dtDatos, "prueba")
        Check.AreEqual("1|0", fEstado(), "inserted paid")

        drDatos("Cobrado") = 0
        drDatos("Anulado") = 1
        Call New DatosTecnicos().UpdateDocumentoDatosTecnicosObraOficial(dtDatos, "prueba")
        Check.AreEqual("0|1", fEstado(), "updated unpaid and cancelled")
    End Sub

End Class
