' Integration tests of TorneRa's Enviar/Recibir, run against a live web-service host and two real
' databases. Entorno builds a fresh temporary folder that holds the server database, the local Jet
' file, the served files and a copy of this test assembly with TorneRa's edited App.config, and it
' starts the host process. Most tests then seed both sides with SQL scripts, run one
' synchronisation in a child process through EnTorneRa, and query both databases and document
' folders. Local rows not yet sent carry negative ids, and the checks confirm they reach the
' server under positive ids and come back renumbered locally. TorneRaEnProceso holds the code that
' each child process runs.
Imports System.Diagnostics
Imports System.Reflection
Imports Generic.Databases

''' <summary>
''' 021 Enviar/Recibir: TorneRa synchronises its local file with the college through the web service, whose host (the
''' stand-in, started here on its own server database) runs the server components. TorneRa runs in a process of its own
''' with its App.config (DBCentral is its local Jet file), as the program does.
''' </summary>
Public Class Part021EnviarRecibirTests

    ''' <summary>
    ''' Port the host listens on. The constructor writes it into the served files and into TorneRa's
    ''' App.config in place of the port they name, so TorneRa's client and the host meet on it. It
    ''' must be free on the test machine.
    ''' </summary>
    Friend Const PUERTO As Integer = 18317
    ''' <summary>
    ''' Member number passed to every EnviarRecibir run; the constructor seeds it on both sides for
    ''' entity 8. The SQL scripts below write 1234 literally, so changing this constant alone would
    ''' leave them pointing at another member.
    ''' </summary>
    Private Const COLEGIADO As Integer = 1234

    ''' <summary>
    ''' Sync in both directions in one run: the server holds a case file 700 that the local file
    ''' lacks, and the local file holds a new case file -1 marked Envío completo. After one
    ''' EnviarRecibir, each side must hold the other's data.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_SubeLoNuevoYTraeLoCambiadoEnElServidor()
        ' Leaving the Using block calls Dispose, which stops the host and prints TorneRa's logs,
        ' so a failed check still shows what the sync logged.
        Using oEntorno As New Entorno()
            ' Server seed: case file 700 with a document linked to member 1234, a structure 30
            ' whose file 30 sits at a path under 700, and delegation 1 with a
            ' Tipos_Ultimas_Modificaciones row for its table. The last check expects that
            ' delegation to reach the local cache.
            oEntorno.Servidor("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Ultima_Modificacion_Fecha) VALUES (700, '700', '2030-01-01');" & vbLf & _
                              "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, Ultima_Modificacion_Fecha) VALUES (700, 1, 'Cambiado en el colegio', '2030-01-01');" & vbLf & _
                              "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (700, 1, 1234);" & vbLf & _
                              "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, titulo, Ultima_Modificacion_Fecha) VALUES (700, 1, 30, 'Planos', '2030-01-01');" & vbLf & _
                              "INSERT INTO Archivos (Id_Archivo, Ruta) VALUES (30, '700\1\Documentacion\30\Plano.pdf');" & vbLf & _
                              "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo, Ultima_Modificacion_Fecha) VALUES (30, 30, '2030-01-01');" & vbLf & _
                              "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (1, 'CO', '2030-01-01');" & vbLf & _
                              "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('DATOS_ENTIDADES_Colegios_Delegaciones', '2030-01-01');" & vbLf)
            ' The content that the server's Archivos row 30 points at; Ruta is relative to the
            ' server's documents folder and uses backslashes, which ArchivoServidor converts.
            oEntorno.ArchivoServidor("700\1\Documentacion\30\Plano.pdf", "%PDF-1.4 plano")
            ' Local seed: the new case file uses -1 as both id and code. Its document is already
            ' marked EnvioCompleto = 1, and its Actualizaciones rows carry Esperando_Importacion =
            ' 0, as in the other upload tests.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-1, '-1', 'EST-1', -5, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-1, 1, 1, -6, -7, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-1, 1, 1234);" & vbLf & _
                           "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-1, 0);" & vbLf & _
                           "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-1, 1, 0);" & vbLf)

            ' Local folder named after the case file's code, as TorneRa makes it; this case file
            ' has no files, so no ArchivoLocal call would create it.
            oEntorno.CarpetaLocal("-1")
            ' Runs TorneRa's EnviarRecibir in a child process. The returned text begins with the
            ' method's Boolean result and is followed by the texts of any message boxes closed
            ' during the run.
            Dim sResultado As String = oEntorno.EnviarRecibir()

            ' The whole result goes into the failure message, so a failure shows TorneRa's
            ' message-box texts or the exception text.
            Check.IsTrue(sResultado.StartsWith("True"), "EnviarRecibir: " & sResultado)
            ' Every server case file other than 700 must be the uploaded one, since the server
            ' starts with no case files of its own.
            Dim dSetServidor As DataSet = oEntorno.ConsultaServidor("SELECT Id_Expediente, Expediente_Codigo_Estudio FROM Expedientes WHERE Id_Expediente <> 700")
            Check.AreEqual(1, dSetServidor.Tables(0).Rows.Count, "the local case file on the server")
            Check.AreEqual("EST-1", CStr(dSetServidor.Tables(0).Rows(0)("Expediente_Codigo_Estudio")), "its study code")
            Dim iIdServidor As Integer = CInt(dSetServidor.Tables(0).Rows(0)("Id_Expediente"))
            ' A positive id shows that the server assigned its own key and did not keep the local
            ' -1.
            Check.IsTrue(iIdServidor > 0, "a server id")
            ' The document's member link must follow the case file to its new server id.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT Id_Documento FROM Documentos_Colegiados WHERE Id_Colegiado = 1234 AND Id_Expediente = " & iIdServidor).Tables(0).Rows.Count, "its document's member on the server")
            ' Ordered by id, so the comparison on the next line does not depend on the order in
            ' which rows are returned.
            Dim dSetLocal As DataSet = oEntorno.ConsultaLocal("SELECT Id_Expediente FROM Expedientes ORDER BY Id_Expediente")
            ' The expected text is both ids sorted: a server id of 701 gives "700,701". The local
            ' -1 must be gone, renamed to the server's id, and 700 must have arrived.
            Check.AreEqual(String.Join(",", {iIdServidor, 700}.OrderBy(Function(i) i)), String.Join(",", dSetLocal.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)))), "local case files: the server's id and the server's own")
            ' The document of case file 700 comes down with the server's title.
            Check.AreEqual("Cambiado en el colegio", CStr(oEntorno.ConsultaLocal("SELECT Titulo FROM Documentos WHERE Id_Expediente = 700").Tables(0).Rows(0)(0)), "the server's change")
            ' The file row and its link to structure 30 come down with the server's path
            ' unchanged, since 700 is already a server id and needs no renumbering.
            Check.AreEqual("700\1\Documentacion\30\Plano.pdf", CStr(oEntorno.ConsultaLocal("SELECT a.Ruta FROM Archivos a INNER JOIN Estructura_Documental_Archivos ea ON ea.Id_Archivo = a.Id_Archivo WHERE ea.Id_Estructura = 30").Tables(0).Rows(0)(0)), "the server's file and its link")
            ' The file's bytes must be copied into the local documents folder at the same relative
            ' path that Ruta holds.
            Check.AreEqual("%PDF-1.4 plano", oEntorno.ArchivoLocal("700\1\Documentacion\30\Plano.pdf"), "the server's file in the local documents' folder")
            ' Delegation 1 must reach the local table through the type-table download that the
            ' Tipos_Ultimas_Modificaciones row triggers.
            Check.AreEqual("CO", CStr(oEntorno.ConsultaLocal("SELECT codigo_delegacion FROM datos_entidades_colegios_delegaciones WHERE id_entidad_delegacion = 1").Tables(0).Rows(0)(0)), "the server's delegation in the cache")
        End Using
    End Sub

    ''' <summary>
    ''' Upload of a complete case file (document, structure, signed file, address, client with
    ''' phone), then a second run that must find nothing left to send.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_SubeElExpedienteConSuDocumentoYSuArchivo()
        Using oEntorno As New Entorno()
            ' All local keys are negative: case file -1, structure -10, file -20, signed element
            ' -60, address -30, entity -4 and phone -2. Each must be renumbered by the server and
            ' every reference to it rewritten. The address row points at the case file through
            ' Id_Objeto_Con_Domicilio, and the file points at its signed element.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-1, '-1', 'EST-2', -5, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-1, 1, 'Proyecto básico', 1, -6, -7, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-1, 1, 1234);" & vbLf & _
                           "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-1, 0);" & vbLf & _
                           "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-1, 1, 0);" & vbLf & _
                           "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, titulo, Ultima_Modificacion_Fecha) VALUES (-1, 1, -10, 'Memoria', '2030-01-01');" & vbLf & _
                           "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Elemento_Firmado, Ultima_Modificacion_Fecha) VALUES (-20, '-1\1\Documentacion\-10\Memoria.pdf', -60, '2030-01-01');" & vbLf & _
                           "INSERT INTO Elementos_Firmados (Id_Elemento_Firmado, Ultima_Modificacion_Fecha) VALUES (-60, '2030-01-01');" & vbLf & _
                           "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Id_Entidad_Certificadora, Numero_Serie, Fecha_Firma, Ultima_Modificacion_Fecha) VALUES (-60, 8, 1, '16E1384E3DC527EB', '2030-01-01 10:00:00', '2030-01-01');" & vbLf & _
                           "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo, Ultima_Modificacion_Fecha) VALUES (-10, -20, '2030-01-01');" & vbLf & _
                           "INSERT INTO DATOS_Domicilios (Id_Domicilio, Calle, Id_Municipio) VALUES (-30, 'Rua Sincro', 36057);" & vbLf & _
                           "INSERT INTO DATOS_Objetos_Domicilios (Id_Objeto_Con_Domicilio, Id_Domicilio, Id_Tipo_Domicilio, Fecha_Inicial) VALUES (-1, -30, 3, '2030-01-01');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (-4, 1, '12345678Z');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, EsEncargante) VALUES (-4, 'Ana', 'Perez', 1);" & vbLf & _
                           "INSERT INTO Encargantes (Id_Encargante, Id_Tipo) VALUES (-4, 2);" & vbLf & _
                           "INSERT INTO Documentos_Encargantes (Id_Encargante, Id_Expediente, Id_Documento, Porcentaje) VALUES (-4, -1, 1, 100);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Telefonos (Id_Telefono, Telefono) VALUES (-2, '986000000');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades_Telefonos (Id_Entidad, Id_Telefono, Id_Tipo_Telefono, Fecha_Inicial) VALUES (-4, -2, 1, '2030-01-01');" & vbLf)
            ' The content lies under the case file's code -1, at the same path as the Ruta of file
            ' -20.
            oEntorno.ArchivoLocal("-1\1\Documentacion\-10\Memoria.pdf", "%PDF-1.4 memoria")

            Dim sResultado As String = oEntorno.EnviarRecibir()

            Check.IsTrue(sResultado.StartsWith("True"), "EnviarRecibir: " & sResultado)
            ' Joins from the case file, found by its study code, down to its files. a.Id_Archivo >
            ' 0 keeps only files renumbered by the server, so a row still carrying the local -20
            ' does not count.
            Dim dSetServidor As DataSet = oEntorno.ConsultaServidor("SELECT d.Id_Expediente, d.Titulo, a.Ruta FROM ((Documentos d INNER JOIN Expedientes e ON e.Id_Expediente = d.Id_Expediente) " & _
                "INNER JOIN Estructura_Documental ed ON ed.Id_Expediente = d.Id_Expediente AND ed.Id_Documento = d.Id_Documento) INNER JOIN Estructura_Documental_Archivos ea ON ea.Id_Estructura = ed.Id_Estructura " & _
                "INNER JOIN Archivos a ON a.Id_Archivo = ea.Id_Archivo WHERE e.Expediente_Codigo_Estudio = 'EST-2' AND a.Id_Archivo > 0")
            ' Exactly one row: one document, one structure and one file, with no duplicate from a
            ' repeated upload.
            Check.AreEqual(1, dSetServidor.Tables(0).Rows.Count, "the case file, its document and its file on the server")
            Check.AreEqual("Proyecto básico", CStr(dSetServidor.Tables(0).Rows(0)("Titulo")), "the document's title")
            Dim sRuta As String = CStr(dSetServidor.Tables(0).Rows(0)("Ruta"))
            ' The path's first segment is rewritten from the local code to the server's case-file
            ' id, while the structure segment keeps -10. A server id of 701 gives
            ' "701\1\Documentacion\-10\Memoria.pdf".
            Check.AreEqual(CStr(dSetServidor.Tables(0).Rows(0)("Id_Expediente")) & "\1\Documentacion\-10\Memoria.pdf", sRuta, "the file's path under the case file's server code")
            ' The bytes must be stored on the server at that rewritten path.
            Check.AreEqual("%PDF-1.4 memoria", oEntorno.ArchivoServidor(sRuta), "the document's file on the server")
            ' The case file's address and its client's phone, linked on the server by the server's ids.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT o.Id_Domicilio FROM DATOS_Objetos_Domicilios o INNER JOIN DATOS_Domicilios d ON d.Id_Domicilio = o.Id_Domicilio " & _
                "WHERE d.Calle = 'Rua Sincro' AND o.Id_Objeto_Con_Domicilio = " & CStr(dSetServidor.Tables(0).Rows(0)("Id_Expediente"))).Tables(0).Rows.Count, "the case file's address on the server")
            ' The case file's new id must not also appear among entities, which would show the
            ' client or owner renumbered onto it.
            Check.AreEqual(0, oEntorno.ConsultaServidor("SELECT Id_Entidad FROM DATOS_ENTIDADES_Entidades WHERE Id_Entidad = " & CStr(dSetServidor.Tables(0).Rows(0)("Id_Expediente"))).Tables(0).Rows.Count, "no entity (the owner's) has the case file's server id")
            ' The phone is reached through Documentos_Encargantes, so it must be linked to the
            ' client the server stored for this case file, not merely present.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT t.Telefono FROM (DATOS_ENTIDADES_Entidades_Telefonos et INNER JOIN DATOS_ENTIDADES_Telefonos t ON t.Id_Telefono = et.Id_Telefono) " & _
                "INNER JOIN Documentos_Encargantes de ON de.Id_Encargante = et.Id_Entidad WHERE t.Telefono = '986000000' AND de.Id_Expediente = " & CStr(dSetServidor.Tables(0).Rows(0)("Id_Expediente"))).Tables(0).Rows.Count, "its client's phone on the server")
            ' The file's signature (as signing leaves it): its signed element, by the server's id, and the member's signature.
            Const FIRMA As String = "SELECT f.Numero_Serie FROM (Archivos a INNER JOIN Elementos_Firmados e ON e.Id_Elemento_Firmado = a.Id_Elemento_Firmado) INNER JOIN Instancias_Nuevas_Firmas f ON f.Id_Elemento_Firmado = e.Id_Elemento_Firmado WHERE a.Id_Archivo > 0 AND e.Id_Elemento_Firmado > 0"
            ' FIRMA keeps only rows where both the file and the signed element have positive ids,
            ' so the signature counts only once both were renumbered and linked.
            Dim dtFirma As DataTable = oEntorno.ConsultaServidor(FIRMA).Tables(0)
            Check.AreEqual(1, dtFirma.Rows.Count, "the file's signed element and its signature on the server")
            ' The certificate's serial number must arrive unchanged.
            Check.AreEqual("16E1384E3DC527EB", CStr(dtFirma.Rows(0)(0)), "its certificate's serial number")

            ' A second Enviar/Recibir has nothing new: it ends well and sends nothing again.
            sResultado = oEntorno.EnviarRecibir()
            ' The second run must succeed and show the success text in its closed message box.
            Check.IsTrue(sResultado.StartsWith("True") AndAlso sResultado.Contains("Sincronización realizada correctamente"), "second EnviarRecibir: " & sResultado)
            ' The server database starts with no Archivos rows, so exactly one row means the file
            ' was not inserted again.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT Id_Archivo FROM Archivos").Tables(0).Rows.Count, "no file sent twice")
            ' Reuses FIRMA: a repeated upload of the signature would add a second row.
            Check.AreEqual(1, oEntorno.ConsultaServidor(FIRMA).Tables(0).Rows.Count, "no signature twice")
        End Using
    End Sub

    ''' <summary>
    ''' A client added to a later document goes up in stages. The run after adding may send the
    ''' phone link only, and the run after marking the document Envío completo sends the client, to
    ''' whom the phone must then belong.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_EncarganteNuevoConTelefonoEnUnaSegundaSincronizacion()
        Using oEntorno As New Entorno()
            ' A case file whose first document (client Ana, her phone) went in a first synchronisation; then a second
            ' document with a new client (Luis, his phone) not yet marked Envío completo, and a third with the member only. The
            ' phone's link goes before its client (TorneRa sends the new phones of every document, its clients only with
            ' Envío completo): the server stores it all the same.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-1, '-1', 'EST-4', -2, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-1, 1, 'Proyecto básico', 1, -3, -4, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-1, 1, 1234);" & vbLf & _
                           "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-1, 0);" & vbLf & _
                           "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-1, 1, 0);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (-4, 1, '12345678Z');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, EsEncargante) VALUES (-4, 'Ana', 'Perez', 1);" & vbLf & _
                           "INSERT INTO Encargantes (Id_Encargante, Id_Tipo) VALUES (-4, 2);" & vbLf & _
                           "INSERT INTO Documentos_Encargantes (Id_Encargante, Id_Expediente, Id_Documento, Porcentaje) VALUES (-4, -1, 1, 100);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Telefonos (Id_Telefono, Telefono) VALUES (-1, '986000000');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades_Telefonos (Id_Entidad, Id_Telefono, Id_Tipo_Telefono, Fecha_Inicial) VALUES (-4, -1, 1, '2020-01-01');" & vbLf)
            oEntorno.CarpetaLocal("-1")
            ' The first run uploads the case file with its first document, its client and her
            ' phone.
            Dim sResultado As String = oEntorno.EnviarRecibir()
            Check.IsTrue(sResultado.StartsWith("True"), "first EnviarRecibir: " & sResultado)
            ' The local case file now carries the server's id, read here because the next rows
            ' must reference it.
            Dim sId As String = CStr(oEntorno.ConsultaLocal("SELECT Id_Expediente FROM Expedientes WHERE Expediente_Codigo_Estudio = 'EST-4'").Tables(0).Rows(0)(0))

            ' "#" is replaced by sId, so with a server id of 701 each row starts with (701, ...).
            ' Document 2 gets a new client -5 with phone -2; document 3 gets only the member; both
            ' start with EnvioCompleto = 0.
            oEntorno.Local(("INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (#, 2, 'Proyecto de ejecución', 0, -6, -7, '2030-01-01');" & vbLf & _
                            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (#, 3, 'Final de obra', 0, -8, -9, '2030-01-01');" & vbLf & _
                            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (#, 2, 1234);" & vbLf & _
                            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (#, 3, 1234);" & vbLf & _
                            "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (#, 2, 0);" & vbLf & _
                            "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (#, 3, 0);" & vbLf & _
                            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (-5, 1, '87654321X');" & vbLf & _
                            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, EsEncargante) VALUES (-5, 'Luis', 'Gomez', 1);" & vbLf & _
                            "INSERT INTO Encargantes (Id_Encargante, Id_Tipo) VALUES (-5, 2);" & vbLf & _
                            "INSERT INTO Documentos_Encargantes (Id_Encargante, Id_Expediente, Id_Documento, Porcentaje) VALUES (-5, #, 2, 100);" & vbLf & _
                            "INSERT INTO DATOS_ENTIDADES_Telefonos (Id_Telefono, Telefono) VALUES (-2, '986111111');" & vbLf & _
                            "INSERT INTO DATOS_ENTIDADES_Entidades_Telefonos (Id_Entidad, Id_Telefono, Id_Tipo_Telefono, Fecha_Inicial) VALUES (-5, -2, 1, '2020-01-01');" & vbLf).Replace("#", sId))
            ' The second run must succeed even though the new client is not yet due to be sent.
            sResultado = oEntorno.EnviarRecibir()
            Check.IsTrue(sResultado.StartsWith("True") AndAlso sResultado.Contains("Sincronización realizada correctamente"), "second EnviarRecibir: " & sResultado)
            ' Luis goes, with his phone, when his document is marked Envío completo.
            oEntorno.Local("UPDATE Documentos SET EnvioCompleto = 1 WHERE Id_Documento = 2;" & vbLf)
            ' The third run follows the marking of document 2, so the client now goes up with his
            ' phone.
            sResultado = oEntorno.EnviarRecibir()
            Check.IsTrue(sResultado.StartsWith("True") AndAlso sResultado.Contains("Sincronización realizada correctamente"), "third EnviarRecibir: " & sResultado)
            ' Matching by NIF with e.Id_Entidad > 0 requires that the phone link points at the
            ' client's renumbered entity.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT t.Telefono FROM (DATOS_ENTIDADES_Entidades_Telefonos et INNER JOIN DATOS_ENTIDADES_Telefonos t ON t.Id_Telefono = et.Id_Telefono) " & _
                "INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = et.Id_Entidad WHERE t.Telefono = '986111111' AND e.NIF = '87654321X' AND e.Id_Entidad > 0").Tables(0).Rows.Count, "Luis's phone on the server")
        End Using
    End Sub

    ''' <summary>
    ''' A fee saved for a document before Envío completo must end on the server exactly once, with
    ''' its amount, whatever the number of runs.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_MinutaDeUnDocumentoAntesYDespuesDelEnvioCompleto()
        Using oEntorno As New Entorno()
            ' A new case file whose document, not yet marked Envío completo, has a new client (Ana, her mail), technical data
            ' and a fee, as Conceptos económicos saves it. TorneRa sends the fee's new id at once, its rows only with Envío completo.
            oEntorno.Servidor("INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion) VALUES (5, 'Minuta de honorarios');" & vbLf)
            ' Fee -2 belongs to document 1 of case file -1 through Conceptos_Economicos_Visado,
            ' and its destination entity is -4, the new client. Its type 5 is the one seeded on
            ' the server just above.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-1, '-1', 'EST-5', -2, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-1, 1, 'Proyecto básico', 0, -3, -4, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-1, 1, 1234);" & vbLf & _
                           "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-1, 0);" & vbLf & _
                           "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-1, 1, 0);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (-4, 1, '12345678Z');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, EsEncargante) VALUES (-4, 'Ana', 'Perez', 1);" & vbLf & _
                           "INSERT INTO Encargantes (Id_Encargante, Id_Tipo) VALUES (-4, 2);" & vbLf & _
                           "INSERT INTO Documentos_Encargantes (Id_Encargante, Id_Expediente, Id_Documento, Porcentaje) VALUES (-4, -1, 1, 100);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Mail (Id_Mail, Mail) VALUES (-1, 'ana@example.com');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Entidades_Mail (Id_Entidad, Id_Mail, Id_Tipo_Mail, Fecha_Inicial) VALUES (-4, -1, 1, '2020-01-01');" & vbLf & _
                           "INSERT INTO Conceptos_Economicos (Id_Concepto, id_delegacion, Id_Tipo_Concepto, Id_Entidad_Emisora, Id_Entidad_Destino, Descripcion, Importe, Importe_IRPF, Iva, Estatus_Concepto, Fecha, Ultima_Modificacion_Fecha) " & _
                           "VALUES (-2, 3, 5, 8, -4, 'Minuta de honorarios', 1500, 225, 315, 0, '2030-01-01', '2030-01-01');" & vbLf & _
                           "INSERT INTO Conceptos_Economicos_Visado (Id_Expediente, Id_Documento, Id_Concepto, Ultima_Modificacion_Fecha) VALUES (-1, 1, -2, '2030-01-01');" & vbLf & _
                           "INSERT INTO DOCUMENTOS_DatosTecnicos (Id_Expediente, Id_Documento, PEM, Numero_Viviendas_Afectadas, Ultima_Modificacion_Fecha) VALUES (-1, 1, 120000, 1, '2030-01-01');" & vbLf & _
                           "INSERT INTO Honorarios (Id_Expediente, Id_Documento, Dificultad, Precio, Ultima_Modificacion_Fecha) VALUES (-1, 1, 1, 0, '2030-01-01');" & vbLf)
            ' Same local folder setup as the first test, since this case file has no files.
            oEntorno.CarpetaLocal("-1")
            ' Finds the fee through its case file's study code, not its id, so the same query
            ' serves both ConsultaServidor and ConsultaLocal after renumbering.
            Const MINUTA As String = "SELECT c.Id_Concepto, c.Id_Tipo_Concepto, c.Importe FROM (Conceptos_Economicos c INNER JOIN Conceptos_Economicos_Visado v ON v.Id_Concepto = c.Id_Concepto) " & _
                "INNER JOIN Expedientes e ON e.Id_Expediente = v.Id_Expediente WHERE e.Expediente_Codigo_Estudio = 'EST-5' AND v.Id_Documento = 1"
            ' Three runs: one while the document is incomplete, then two after it is marked
            ' complete. The last shows that a run with nothing new adds no copy.
            For Each bEnvioCompleto As Boolean In {False, True, True}
                ' No WHERE clause is needed, since the local file holds only this one document.
                If bEnvioCompleto Then oEntorno.Local("UPDATE Documentos SET EnvioCompleto = 1;" & vbLf)
                Dim sResultado As String = oEntorno.EnviarRecibir()
                ' The current flag goes into the message, so a failure shows which of the three
                ' runs broke.
                Check.IsTrue(sResultado.StartsWith("True") AndAlso sResultado.Contains("Sincronización realizada correctamente"), "EnviarRecibir (Envío completo " & bEnvioCompleto & "): " & sResultado)
            Next
            ' The fee on the server, once, with its type and amount under a server id, as locally.
            Dim dtMinuta As DataTable = oEntorno.ConsultaServidor(MINUTA).Tables(0)
            ' Rows are joined with " | ", so two copies would read "5 1500 | 5 1500" and fail.
            ' CDbl renders 1500 without decimals, whatever numeric type the column has, which
            ' yields "5 1500".
            Check.AreEqual("5 1500", String.Join(" | ", dtMinuta.Rows.Cast(Of DataRow)().Select(Function(r) r("Id_Tipo_Concepto") & " " & CDbl(r("Importe")))), "the fee on the server")
            ' Needs a positive id and a single row in the whole server table, not only for this
            ' case file.
            Check.IsTrue(CInt(dtMinuta.Rows(0)("Id_Concepto")) > 0 AndAlso oEntorno.ConsultaServidor("SELECT Id_Concepto FROM Conceptos_Economicos").Tables(0).Rows.Count = 1, "one fee, a server id")
            ' The local fee must carry that same server id after the runs.
            Check.AreEqual(CStr(dtMinuta.Rows(0)("Id_Concepto")), CStr(oEntorno.ConsultaLocal(MINUTA).Tables(0).Rows(0)("Id_Concepto")), "locally under the server's id")
            ' Its technical data.
            Check.AreEqual("120000 1", String.Join(" | ", oEntorno.ConsultaServidor("SELECT d.PEM, h.Dificultad FROM (DOCUMENTOS_DatosTecnicos d INNER JOIN Honorarios h ON h.Id_Expediente = d.Id_Expediente AND h.Id_Documento = d.Id_Documento) " & _
                "INNER JOIN Expedientes e ON e.Id_Expediente = d.Id_Expediente WHERE e.Expediente_Codigo_Estudio = 'EST-5'").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r(0)) & " " & CDbl(r(1)))), "the technical data on the server")
            ' The client's mail goes up with the client, linked to the server's entity with the
            ' client's NIF.
            Check.AreEqual(1, oEntorno.ConsultaServidor("SELECT m.Mail FROM (DATOS_ENTIDADES_Entidades_Mail em INNER JOIN DATOS_ENTIDADES_Mail m ON m.Id_Mail = em.Id_Mail) " & _
                "INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = em.Id_Entidad WHERE m.Mail = 'ana@example.com' AND e.NIF = '12345678Z' AND e.Id_Entidad > 0").Tables(0).Rows.Count, "Ana's mail on the server")
        End Using
    End Sub

    ''' <summary>
    ''' Several new case files, two in one run and a third in a later run. Each row the server sends
    ''' back must land on its own case file.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_SubeVariosExpedientesEnUnaYEnDosSincronizaciones()
        Using oEntorno As New Entorno()
            ' Two new case files in one synchronisation, then a third in another: each row that the server sends back
            ' (a folder, a member's function, a client...) reaches its own row by its key.
            ExpedienteNuevo(oEntorno, 1)
            ' Both new case files exist locally before the first run.
            ExpedienteNuevo(oEntorno, 2)
            ' Two passes: iExpedientes = 2 checks the first two after one run; iExpedientes = 3
            ' first adds NUEVO-3, then runs again and checks all three.
            For iExpedientes As Integer = 2 To 3
                If iExpedientes = 3 Then ExpedienteNuevo(oEntorno, 3)
                Dim sResultado As String = oEntorno.EnviarRecibir()
                Check.IsTrue(sResultado.StartsWith("True") AndAlso sResultado.Contains("Sincronización realizada correctamente"), "EnviarRecibir: " & sResultado)
                ' Each case file once, with its rows joined by the server's ids, on the server and locally alike.
                Const EXPEDIENTES As String = "SELECT e.Expediente_Codigo_Estudio, e.Id_Expediente, c.Descripcion, a.Ruta FROM ((((((((Expedientes e INNER JOIN Carpetas c ON c.Id_Expediente = e.Id_Expediente) " & _
                    "INNER JOIN Documentos d ON d.Id_Expediente = e.Id_Expediente) INNER JOIN Documentos_Colegiados_Funciones f ON f.Id_Expediente = d.Id_Expediente AND f.Id_Documento = d.Id_Documento) " & _
                    "INNER JOIN Documentos_Encargantes de ON de.Id_Expediente = d.Id_Expediente AND de.Id_Documento = d.Id_Documento) " & _
                    "INNER JOIN Estructura_Documental ed ON ed.Id_Expediente = d.Id_Expediente AND ed.Id_Documento = d.Id_Documento) INNER JOIN Estructura_Documental_Archivos ea ON ea.Id_Estructura = ed.Id_Estructura) " & _
                    "INNER JOIN Archivos a ON a.Id_Archivo = ea.Id_Archivo) INNER JOIN Elementos_Firmados ef ON ef.Id_Elemento_Firmado = a.Id_Elemento_Firmado) " & _
                    "INNER JOIN Instancias_Nuevas_Firmas nf ON nf.Id_Elemento_Firmado = ef.Id_Elemento_Firmado WHERE e.Expediente_Codigo_Estudio LIKE 'NUEVO-%' ORDER BY e.Expediente_Codigo_Estudio"
                ' Each row is flattened to its fields joined by spaces: study code, id, folder
                ' description and path. Later checks split on spaces, which works because none of
                ' these values contains one.
                Dim asServidor As List(Of String) = oEntorno.ConsultaServidor(EXPEDIENTES).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToList()
                ' The expected codes come from Enumerable.Range, e.g. "NUEVO-1,NUEVO-2" on the
                ' first pass; the query's ORDER BY keeps the order matching.
                Check.AreEqual(String.Join(",", Enumerable.Range(1, iExpedientes).Select(Function(i) "NUEVO-" & i)), String.Join(",", asServidor.Select(Function(s) s.Split(" "c)(0))), "the case files on the server")
                ' The same query must give identical text locally, so every local id and path has
                ' been renumbered to the server's.
                Check.AreEqual(String.Join(" | ", asServidor), String.Join(" | ", oEntorno.ConsultaLocal(EXPEDIENTES).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray))), "locally under the server's ids")
                For Each sFila As String In asServidor
                    Dim asCampos() As String = sFila.Split(" "c)
                    ' The id field must be positive and the path must start with it and a
                    ' backslash, e.g. id 701 with "701\1\Documentacion\-10\Memoria.pdf".
                    Check.IsTrue(CInt(asCampos(1)) > 0 AndAlso asCampos(3).StartsWith(asCampos(1) & "\"), "a server id and the file under it: " & sFila)
                    ' The content ExpedienteNuevo wrote as "%PDF-1.4 NUEVO-n" must be found at the
                    ' renumbered local path.
                    Check.AreEqual("%PDF-1.4 " & asCampos(0), oEntorno.ArchivoLocal(asCampos(3)), "the file in the local documents' folder: " & sFila)
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A new case file -n (study code NUEVO-n) as saving, Firmar and Envío completo leave it locally: its folder, document,
    ''' member and his function, client, structure and signed file.
    ''' </summary>
    Private Shared Sub ExpedienteNuevo(ByVal oEntorno As Entorno, ByVal n As Integer)
        ' "#" becomes n everywhere, so every id stays negative and differs by n. For n = 2 the
        ' case file and its code are -2, the client -24 with NIF 22345678Z, and the structure,
        ' file and signed element -20. The avisable and workflow ids are -25, -26 and -27.
        oEntorno.Local(("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-#, '-#', 'NUEVO-#', -#5, '2030-01-01');" & vbLf & _
            "INSERT INTO Carpetas (Id_Expediente, Id_Carpeta, Id_Documento, Descripcion, Ultima_Modificacion_Fecha) VALUES (-#, 1, 1, 'Provisional', '2030-01-01');" & vbLf & _
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Carpeta, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-#, 1, 1, 'Proyecto básico', 1, -#6, -#7, '2030-01-01');" & vbLf & _
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-#, 1, 1234);" & vbLf & _
            "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial, Ultima_Modificacion_Fecha) VALUES (-#, 1, 1234, 30, '2024-03-01 09:00:00', '2030-01-01');" & vbLf & _
            "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-#, 0);" & vbLf & _
            "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-#, 1, 0);" & vbLf & _
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (-#4, 1, '#2345678Z');" & vbLf & _
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, EsEncargante) VALUES (-#4, 'Cliente', '#', 1);" & vbLf & _
            "INSERT INTO Encargantes (Id_Encargante, Id_Tipo) VALUES (-#4, 2);" & vbLf & _
            "INSERT INTO Documentos_Encargantes (Id_Encargante, Id_Expediente, Id_Documento, Porcentaje, Ultima_Modificacion_Fecha) VALUES (-#4, -#, 1, 100, '2030-01-01');" & vbLf & _
            "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, titulo, Ultima_Modificacion_Fecha) VALUES (-#, 1, -#0, 'Memoria', '2030-01-01');" & vbLf & _
            "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Elemento_Firmado, Ultima_Modificacion_Fecha) VALUES (-#0, '-#\1\Documentacion\-#0\Memoria.pdf', -#0, '2030-01-01');" & vbLf & _
            "INSERT INTO Elementos_Firmados (Id_Elemento_Firmado, Ultima_Modificacion_Fecha) VALUES (-#0, '2030-01-01');" & vbLf & _
            "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Id_Entidad_Certificadora, Numero_Serie, Fecha_Firma, Ultima_Modificacion_Fecha) VALUES (-#0, 8, 1, '16E1384E3DC527EB', '2030-01-01 10:00:00', '2030-01-01');" & vbLf & _
            "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo, Ultima_Modificacion_Fecha) VALUES (-#0, -#0, '2030-01-01');" & vbLf).Replace("#", CStr(n)))
        ' Same path as the Archivos row, under the case file's code -n. Its content names the
        ' study code, so the files of different case files can be told apart.
        oEntorno.ArchivoLocal(("-#\1\Documentacion\-#0\Memoria.pdf").Replace("#", CStr(n)), "%PDF-1.4 NUEVO-" & n)
    End Sub

    ''' <summary>
    ''' A document the server flags for resynchronisation (state 0) must replace the local copy
    ''' entirely, and the flag must then be cleared.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_DocumentoResincronizadoSeSustituyePorElDelServidor()
        Using oEntorno As New Entorno()
            ' Server copy of case file 800 with a pending Documentos_Resincronizar row.
            oEntorno.Servidor("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Ultima_Modificacion_Fecha) VALUES (800, '800', '2030-01-01');" & vbLf & _
                              "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, Ultima_Modificacion_Fecha) VALUES (800, 1, 'Copia del colegio', '2030-01-01');" & vbLf & _
                              "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (800, 1, 1234);" & vbLf & _
                              "INSERT INTO Documentos_Resincronizar (Id_Expediente, Id_Documento, Id_Estado_Resincronizacion) VALUES (800, 1, 0);" & vbLf)
            ' The local copy already carries the server's ids but has an older date, another title
            ' and a structure 40 that the server lacks.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Ultima_Modificacion_Fecha) VALUES (800, '800', '2020-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Carpeta, Titulo, Ultima_Modificacion_Fecha) VALUES (800, 1, 1, 'Copia local', '2020-01-01');" & vbLf & _
                           "INSERT INTO Carpetas (Id_Expediente, Id_Carpeta, Id_Documento) VALUES (800, 1, 1);" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (800, 1, 1234);" & vbLf & _
                           "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, titulo, Ultima_Modificacion_Fecha) VALUES (800, 1, 40, 'Solo local', '2020-01-01');" & vbLf)

            Dim sResultado As String = oEntorno.EnviarRecibir()

            Check.IsTrue(sResultado.StartsWith("True"), "EnviarRecibir: " & sResultado)
            ' The server's title replaces the local one.
            Check.AreEqual("Copia del colegio", CStr(oEntorno.ConsultaLocal("SELECT Titulo FROM Documentos WHERE Id_Expediente = 800").Tables(0).Rows(0)(0)), "the server's copy")
            ' The local-only structure is removed, which shows that the copy is replaced, not
            ' merged.
            Check.AreEqual(0, oEntorno.ConsultaLocal("SELECT Id_Estructura FROM Estructura_Documental WHERE Id_Expediente = 800").Tables(0).Rows.Count, "the local copy's structure gone")
            ' The pending flag on the server must be cleared once the local copy is replaced.
            Check.AreEqual(0, oEntorno.ConsultaServidor("SELECT Id_Documento FROM Documentos_Resincronizar WHERE Id_Estado_Resincronizacion = 0").Tables(0).Rows.Count, "no longer pending on the server")
        End Using
    End Sub

    ''' <summary>
    ''' Type-table download: only rows changed after the local copy's last-modification date come
    ''' down. They update existing keys in place and leave the other rows untouched.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_TablaDeTiposActualizaSusFilasYConservaLasDemas()
        Using oEntorno As New Entorno()
            ' The server changed delegation 1 after the local copy's date; delegation 2 is older and does not come again.
            oEntorno.Servidor("INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (1, 'COR', '2030-01-01');" & vbLf & _
                              "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (2, 'FE', '2020-01-01');" & vbLf & _
                              "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('DATOS_ENTIDADES_Colegios_Delegaciones', '2030-01-01');" & vbLf)
            ' The local copy as an earlier synchronisation left it (the server's definition, with its key).
            oEntorno.Local("DROP TABLE datos_entidades_colegios_delegaciones;" & vbLf & _
                           "CREATE TABLE DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion INTEGER NOT NULL PRIMARY KEY, Codigo_Delegacion VARCHAR(5), Ultima_Modificacion_Fecha DATETIME);" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (1, 'CO', '2020-01-01');" & vbLf & _
                           "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (2, 'FE', '2020-01-01');" & vbLf & _
                           "UPDATE Tipos_Ultimas_Modificaciones SET Ultima_Modificacion = '2025-01-01' WHERE Id_Nombre_Tabla = 'DATOS_ENTIDADES_Colegios_Delegaciones';" & vbLf)

            Dim sResultado As String = oEntorno.EnviarRecibir()

            ' The sync must report success before the table is checked.
            Check.IsTrue(sResultado.StartsWith("True"), "EnviarRecibir: " & sResultado)
            ' Ordered by id, so the expected "COR,FE" means delegation 1 was updated and
            ' delegation 2 kept from the local copy.
            Dim dSetLocal As DataSet = oEntorno.ConsultaLocal("SELECT Codigo_Delegacion FROM DATOS_ENTIDADES_Colegios_Delegaciones ORDER BY Id_Entidad_Delegacion")
            Check.AreEqual("COR,FE", String.Join(",", dSetLocal.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)))), "the changed delegation updated, the other kept")
        End Using
    End Sub

    ''' <summary>An authorised member the college does not know: the college refuses the synchronisation, and EnviarRecibir says it failed.</summary>
    <Test>
    Public Sub EnviarRecibir_RechazadaPorElColegioDevuelveFalse()
        Using oEntorno As New Entorno()
            ' A local authorised member 4321 for entity 9. The server knows only member 1234, so
            ' the college refuses the synchronisation.
            oEntorno.Local("INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (9, 1, '22222222J');" & vbLf & _
                           "INSERT INTO arq_autorizados (id_entidad, id_colegiado, esPropietario) VALUES (9, 4321, 0);" & vbLf)
            Dim sResultado As String = oEntorno.EnviarRecibir()
            ' A refusal must give a result starting with "False", not an exception text.
            Check.IsTrue(sResultado.StartsWith("False"), "EnviarRecibir: " & sResultado)
        End Using
    End Sub

    <Test>
    Public Sub CompruebaEsColegiado_NumeroDesconocidoNoDaNif()
        Using oEntorno As New Entorno()
            ' NifDeColegiado asks the college. 9999 is not seeded, so the Nif table comes back
            ' empty and the child returns "".
            Check.AreEqual("", oEntorno.NifDeColegiado(9999), "unknown member")
            ' Member 1234 is seeded in the constructor on entity 8 with this NIF.
            Check.AreEqual("00000000T", oEntorno.NifDeColegiado(COLEGIADO), "known member")
        End Using
    End Sub

    ''' <summary>
    ''' TorneRa's own address box (022, a case file card's Emplazamiento) validates a cadastral reference with the college:
    ''' the property's street, number and postcode and the ids of its town and province, or the registry's error.
    ''' </summary>
    <Test>
    Public Sub DatosCatastro_ElColegioDaElInmuebleDeLaReferencia()
        Using oEntorno As New Entorno()
            ' Street, number, postcode, town id and province id, joined by "|" in the order
            ' DatosCatastro builds them from the college's row.
            Check.AreEqual("RUA REAL|45|15003|15030|15", oEntorno.EnTorneRa("DatosCatastro", "9872023VH5797S0001WX"), "the property")
            ' An error gives an empty first field followed by the message, because DatosCatastro
            ' puts "|" before the error text.
            Check.AreEqual("|NO EXISTE NINGÚN INMUEBLE CON LA REFERENCIA CATASTRAL 0000000AA0000A0001AA", oEntorno.EnTorneRa("DatosCatastro", "0000000AA0000A0001AA"), "an unknown reference")
        End Using
    End Sub

    ''' <summary>
    ''' A sync that fails after the server stored the package: TorneRa restores its local copy, and
    ''' a second run in the same process must converge without duplicating the case file.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_TrasUnFalloSigueConSuCopiaYSeAcompasaConElServidor()
        Using oEntorno As New Entorno()
            ' The code 'E2600001' differs from the id -1, and the file's Ruta starts with the
            ' code, so the checks below show that the path prefix follows the code.
            oEntorno.Local("INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Fecha) VALUES (-1, 'E2600001', 'EST-3', -5, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, EnvioCompleto, Id_Objeto_Unico_Avisable, Id_Objeto_Unico_WorkFlow, Ultima_Modificacion_Fecha) VALUES (-1, 1, 'Proyecto básico', 1, -6, -7, '2030-01-01');" & vbLf & _
                           "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (-1, 1, 1234);" & vbLf & _
                           "INSERT INTO Actualizaciones_Expedientes (Id_Expediente, Esperando_Importacion) VALUES (-1, 0);" & vbLf & _
                           "INSERT INTO Actualizaciones_Documentos (Id_Expediente, Id_Documento, Esperando_Importacion) VALUES (-1, 1, 0);" & vbLf & _
                           "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, titulo, Ultima_Modificacion_Fecha) VALUES (-1, 1, -10, 'Memoria', '2030-01-01');" & vbLf & _
                           "INSERT INTO Archivos (Id_Archivo, Ruta, Ultima_Modificacion_Fecha) VALUES (-20, 'E2600001\1\Documentacion\-10\Memoria.pdf', '2030-01-01');" & vbLf & _
                           "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo, Ultima_Modificacion_Fecha) VALUES (-10, -20, '2030-01-01');" & vbLf & _
                           "CREATE TRIGGER Falla BEFORE UPDATE ON Documentos BEGIN SELECT RAISE(ABORT, 'falla'); END;" & vbLf)
            oEntorno.ArchivoLocal("E2600001\1\Documentacion\-10\Memoria.pdf", "%PDF-1.4 memoria")

            ' The trigger aborts TorneRa's take-back of the documents once the server has stored the package; TorneRa puts its
            ' copy back, drops the trigger through its database in the same session and synchronises again.
            Dim asResultados() As String = oEntorno.EnTorneRa("EnviarRecibirEscribeYEnviarRecibir", "8", CStr(COLEGIADO)).Split(New String() {" || "}, StringSplitOptions.None)

            ' The first result must not start with True and must carry the receive-error text.
            Check.IsTrue(Not asResultados(0).StartsWith("True") AndAlso asResultados(0).Contains("Error al recibir la información"), "first EnviarRecibir fails: " & asResultados(0))
            ' Length 2 shows the child returned both results; a single part means it stopped
            ' before the second run.
            Check.IsTrue(asResultados.Length = 2 AndAlso asResultados(1).StartsWith("True") AndAlso asResultados(1).Contains("Sincronización realizada correctamente"), "a write, then EnviarRecibir in the same session: " & String.Join(" || ", asResultados))
            Dim dtServidor As DataTable = oEntorno.ConsultaServidor("SELECT Id_Expediente FROM Expedientes WHERE Expediente_Codigo_Estudio = 'EST-3'").Tables(0)
            ' The retry matched the stored case file instead of inserting it again.
            Check.AreEqual(1, dtServidor.Rows.Count, "the case file once on the server")
            Dim sIdServidor As String = CStr(dtServidor.Rows(0)(0))
            ' Exactly one local case file, under the server's id, so the restored -1 copy did not
            ' survive alongside it.
            Check.AreEqual(sIdServidor, String.Join(",", oEntorno.ConsultaLocal("SELECT Id_Expediente FROM Expedientes").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)))), "the local case file under the server's id")
            ' The prefix 'E2600001' becomes the server id, e.g. 701 gives
            ' "701\1\Documentacion\-10\Memoria.pdf".
            Dim sRuta As String = sIdServidor & "\1\Documentacion\-10\Memoria.pdf"
            Check.AreEqual(sRuta, CStr(oEntorno.ConsultaLocal("SELECT Ruta FROM Archivos").Tables(0).Rows(0)(0)), "its file's path under the server's code")
            Check.AreEqual("%PDF-1.4 memoria", oEntorno.ArchivoLocal(sRuta), "its file in place locally")
            Check.AreEqual("%PDF-1.4 memoria", oEntorno.ArchivoServidor(sRuta), "and on the server")
        End Using
    End Sub

    ''' <summary>
    ''' Two synchronisations by one MejoraEnviarRecibir: the first takes a new case file to the server's id, the second stops
    ''' at its start. The case file's folder under the server's id, live since the first, stays with its file.
    ''' </summary>
    <Test>
    Public Sub EnviarRecibir_UnaSegundaQueFallaConLaMismaInstanciaConservaLaCarpetaRecibida()
        Using oEntorno As New Entorno()
            ExpedienteNuevo(oEntorno, 1)
            Dim sResultados As String = oEntorno.EnTorneRa("DosSincronizacionesConUnaInstancia", "8", CStr(COLEGIADO))
            ' "True || " means the first Sincronizar returned True. Whatever the second run gave,
            ' a result or an exception type name, follows the separator.
            Check.IsTrue(sResultados.StartsWith("True || "), "the first ends well: " & sResultados)
            ' The server id is read through the study code NUEVO-1.
            Dim sId As String = CStr(oEntorno.ConsultaServidor("SELECT Id_Expediente FROM Expedientes WHERE Expediente_Codigo_Estudio = 'NUEVO-1'").Tables(0).Rows(0)(0))
            ' The file moved under the server id by the first run must still be there after the
            ' second run stops.
            Check.AreEqual("%PDF-1.4 NUEVO-1", oEntorno.ArchivoLocal(sId & "\1\Documentacion\-10\Memoria.pdf"), "the case file's file under the server's id")
        End Using
    End Sub

    ''' <summary>
    ''' A new document of a case file with a professional work asks the college whether to synchronise first: with the version
    ''' file picking the old synchronisation for this user, the college's answer comes all the same (1, no later version there).
    ''' </summary>
    <Test>
    Public Sub Trazabilidad_ConLaSincronizacionAntiguaDaLaRespuestaDelColegio()
        Using oEntorno As New Entorno()
            ' The child returns the check's result as text.
            Check.AreEqual("1", oEntorno.EnTorneRa("TrazabilidadConLaSincronizacionAntigua", "8"), "may synchronise")
        End Using
    End Sub

    ''' <summary>A file the college gives without a signature check (as the member's certificate comes, zipped): written in place, and the download says so.</summary>
    <Test>
    Public Sub RecibirFicheroSinFirma_LoEscribeYDevuelveTrue()
        Using oEntorno As New Entorno()
            Using oMemoria As New MemoryStream()
                ' leaveOpen True keeps oMemoria usable after the archive is disposed. Disposing
                ' the archive writes the zip's central directory, so ToArray must come after the
                ' inner Using ends, as it does here.
                Using oZip As New IO.Compression.ZipArchive(oMemoria, IO.Compression.ZipArchiveMode.Create, True)
                    Using oEscritor As New StreamWriter(oZip.CreateEntry("1234.pfx").Open())
                        oEscritor.Write("certificado")
                    End Using
                End Using
                ' Stored at the root of the server's documents folder as 1234.zip, the name the
                ' child asks for.
                oEntorno.ArchivoServidor("1234.zip", oMemoria.ToArray())
            End Using
            ' The download's Boolean result, then the text of the extracted entry.
            Check.AreEqual("True certificado", oEntorno.EnTorneRa("RecibirFicheroSinFirma", "1234.zip"), "what the download says, and the file")
        End Using
    End Sub

    ''' <summary>
    ''' A server database with the member, the web-service stand-in serving it, TorneRa's local file with its owner and
    ''' TorneRa's configuration pointed at both (TorneRa runs in a process of its own with it).
    ''' </summary>
    Friend Class Entorno
        Implements IDisposable

        ''' <summary>
        ''' A new Guid per Entorno gives each environment its own databases and files. The Servidor,
        ''' www, TorneRa, Datos and Log folders all live under it.
        ''' </summary>
        Private ReadOnly m_sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "sync-" & Guid.NewGuid().ToString("N"))
        ''' <summary>
        ''' Three levels above the test binaries' directory; the host's stubs folder and the
        ''' application's App.config are found from here.
        ''' </summary>
        Private ReadOnly m_sRaiz As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))
        ''' <summary>
        ''' Path of the host executable, used both to create and seed databases and to serve.
        ''' </summary>
        Private ReadOnly m_sHost As String
        ''' <summary>
        ''' The serving host process, stopped by Dispose.
        ''' </summary>
        Private ReadOnly m_oHost As Process

        Public Sub New()
            ' Must be assigned before the first Ejecutar, which runs this executable to build the
            ' databases.
            m_sHost = Path.Combine(m_sRaiz, "stubs", "TorneRaWebStandIn", "bin", "Debug", "TorneRaWebStandIn.exe")
            Directory.CreateDirectory(Path.Combine(m_sCarpeta, "Servidor"))
            Directory.CreateDirectory(Path.Combine(m_sCarpeta, "www"))
            Directory.CreateDirectory(Path.Combine(m_sCarpeta, "TorneRa"))
            ' Creates the server database from Servidor.sql in the SQL Server dialect.
            Ejecutar("crear-base """ & BaseServidor() & """ """ & Esquema("Servidor.sql") & """ sqlserver")
            ' Server seed: entity 8 as an architect person and member 1234 belonging to it, the
            ' pair every EnviarRecibir call passes.
            Servidor("INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf & _
                     "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsArquitecto) VALUES (8, 'Arquitecta', 'De', 'Prueba', 1);" & vbLf & _
                     "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);" & vbLf & _
                     "UPDATE Secuencias SET Cuenta_Actual = 8 WHERE Id_Secuencia = 3;" & vbLf)
            ' Creates the local Jet file from TorneRa.sql at BaseLocal, the path the configuration
            ' is pointed at below.
            Ejecutar("crear-base """ & BaseLocal() & """ """ & Esquema("TorneRa.sql") & """ jet")
            ' Local owner: entity 8, member 1234 and an owner authorisation whose
            ' Firma_Instalacion 'firma' matches what the child code passes as the installation
            ' signature.
            Local("INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf & _
                  "INSERT INTO ARQ_Colegiados (id_entidad, id_colegiado, Id_Tipo_Colegiado) VALUES (8, 1234, 1);" & vbLf & _
                  "INSERT INTO arq_autorizados (id_entidad, id_colegiado, esPropietario, Firma_Instalacion) VALUES (8, 1234, 1, 'firma');" & vbLf)
            ' The served files are copied with the port swapped, so any URL they contain points at
            ' this host.
            For Each sFichero As String In Directory.GetFiles(Path.Combine(m_sRaiz, "stubs", "TorneRaWebStandIn", "www"))
                File.WriteAllText(Path.Combine(m_sCarpeta, "www", Path.GetFileName(sFichero)), File.ReadAllText(sFichero).Replace("localhost:18021", "localhost:" & PUERTO))
            Next
            ' Starts the host under mono with the servir command, its URL, the served folder, the
            ' server database and its schema. UseShellExecute False runs the executable directly.
            m_oHost = Process.Start(New ProcessStartInfo("mono", """" & m_sHost & """ servir http://localhost:" & PUERTO & "/ """ & Path.Combine(m_sCarpeta, "www") & """ """ & BaseServidor() & """ """ & Esquema("Servidor.sql") & """") With {.UseShellExecute = False})
            ' A fixed wait for the host to start listening; nothing polls for readiness, so a
            ' slower start makes the first request fail.
            Threading.Thread.Sleep(3000)

            ' TorneRa's App.config, pointed at this folder and at the stand-in's port, beside a copy of this program that
            ' takes its assemblies from here (TorneRa runs in that process, with that configuration).
            Dim sConfig As String = File.ReadAllText(Path.Combine(m_sRaiz, "021_SolteVanTorneRaAplicacion4", "src", "App.config")).Replace("localhost:18021", "localhost:" & PUERTO)
            ' Points the local database at BaseLocal in place of the program's
            ' DataDirectory-relative path.
            sConfig = sConfig.Replace("|DataDirectory|\..\Datos\mdb\TorneRa.mdb", BaseLocal())
            ' Now and then Mono's client waits on a streamed upload that the stand-in has received, until the binding's
            ' sendTimeout: a minute here, not ten, before the sync sends the file again.
            sConfig = sConfig.Replace("sendTimeout=""00:10:00""", "sendTimeout=""00:01:00""")
            ' Sends TorneRa's logs into this environment's Log folder, which Dispose prints.
            sConfig = sConfig.Replace("key=""LogPath"" value=""Log""", "key=""LogPath"" value=""" & Path.Combine(m_sCarpeta, "Log") & """")
            ' Writes TorneRa.config beside the program folder, naming TorneRa as the application
            ' folder.
            File.WriteAllText(Path.Combine(m_sCarpeta, "TorneRa.config"), "<TorneRa><Config><AppFolderName>TorneRa</AppFolderName></Config></TorneRa>")
            ' Copies the test assembly, which holds Runner and TorneRaEnProceso, as
            ' TorneRa.Tests.exe. .NET reads the file named after the executable plus ".config" as
            ' its configuration, so the child runs with sConfig.
            File.Copy(GetType(Runner).Assembly.Location, Path.Combine(m_sCarpeta, "TorneRa", "TorneRa.Tests.exe"))
            File.WriteAllText(Path.Combine(m_sCarpeta, "TorneRa", "TorneRa.Tests.exe.config"), sConfig)
        End Sub

        Public Function EnviarRecibir() As String
            ' Entity 8 and member 1234, the values the constructor seeds on both sides.
            Return EnTorneRa("EnviarRecibir", "8", CStr(COLEGIADO))
        End Function

        Public Function NifDeColegiado(ByVal iColegiado As Integer) As String
            Return EnTorneRa("NifDeColegiado", CStr(iColegiado))
        End Function

        ''' <summary>Runs the method of TorneRaEnProceso in TorneRa's process and gives what it returns.</summary>
        Friend Function EnTorneRa(ByVal sMetodo As String, ByVal ParamArray asArgumentos() As String) As String
            ' The child's command line is the executable, --proceso, the method's full name and
            ' the arguments joined by spaces. Arguments are not quoted, so each must be free of
            ' spaces, as every caller's are.
            Dim oInicio As New ProcessStartInfo("mono", """" & Path.Combine(m_sCarpeta, "TorneRa", "TorneRa.Tests.exe") & """ --proceso " & GetType(TorneRaEnProceso).FullName & "." & sMetodo & " " & String.Join(" ", asArgumentos)) _
                With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Path.Combine(m_sCarpeta, "TorneRa")}
            ' Only the executable was copied, so MONO_PATH lets it resolve its referenced
            ' assemblies from the test output directory.
            oInicio.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
            Using oProceso As Process = Process.Start(oInicio)
                ' Reading the output to its end before WaitForExit keeps a full output pipe from
                ' blocking the child while this waits.
                Dim sSalida As String = oProceso.StandardOutput.ReadToEnd()
                oProceso.WaitForExit()
                ' The last "RESULTADO " marker wins, so earlier log output cannot be taken for the
                ' result. For example, "...RESULTADO True | ok" gives "True | ok".
                Dim iResultado As Integer = sSalida.LastIndexOf("RESULTADO ")
                ' With no marker, the whole output, usually a crash text, is returned so the
                ' failing assertion shows it.
                If iResultado < 0 Then Return sSalida
                Return sSalida.Substring(iResultado + "RESULTADO ".Length).TrimEnd()
            End Using
        End Function

        ''' <summary>The folder of a local case file (its code), as TorneRa makes it.</summary>
        Public Sub CarpetaLocal(ByVal sCodigo As String)
            ' Datos\Documentos is the same root that ArchivoLocal reads and writes.
            Directory.CreateDirectory(Path.Combine(m_sCarpeta, "Datos", "Documentos", sCodigo))
        End Sub

        ''' <summary>A document's file in TorneRa's documents' folder (its path relative to it, as Archivos.Ruta holds it).</summary>
        Public Sub ArchivoLocal(ByVal sRuta As String, ByVal sContenido As String)
            ' Ruta uses backslashes, which are converted to the platform separator; "700\1\x.pdf"
            ' becomes "700/1/x.pdf" where the separator is '/'.
            Dim sFichero As String = Path.Combine(m_sCarpeta, "Datos", "Documentos", sRuta.Replace("\"c, Path.DirectorySeparatorChar))
            ' Creates any missing folders along the path, so callers need not call CarpetaLocal
            ' first.
            Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
            File.WriteAllText(sFichero, sContenido)
        End Sub

        ''' <summary>The content of a file in TorneRa's documents' folder, or "" when there is none.</summary>
        Public Function ArchivoLocal(ByVal sRuta As String) As String
            Dim sFichero As String = Path.Combine(m_sCarpeta, "Datos", "Documentos", sRuta.Replace("\"c, Path.DirectorySeparatorChar))
            ' Returns "" for a missing file, so an absent file fails a content comparison instead
            ' of throwing.
            Return If(File.Exists(sFichero), File.ReadAllText(sFichero), "")
        End Function

        ''' <summary>A document's file in the server's documents' folder.</summary>
        Public Sub ArchivoServidor(ByVal sRuta As String, ByVal sContenido As String)
            ' The server's documents folder sits beside Servidor.mdf in the Servidor folder.
            Dim sFichero As String = Path.Combine(m_sCarpeta, "Servidor", "Documentos", sRuta.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
            File.WriteAllText(sFichero, sContenido)
        End Sub

        ''' <summary>A file with these bytes in the server's documents' folder.</summary>
        Public Sub ArchivoServidor(ByVal sRuta As String, ByVal abContenido() As Byte)
            Dim sFichero As String = Path.Combine(m_sCarpeta, "Servidor", "Documentos", sRuta.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
            ' Writes raw bytes, so binary content such as a zip reaches the file unaltered.
            File.WriteAllBytes(sFichero, abContenido)
        End Sub

        ''' <summary>The content of a file in the server's documents' folder, or "" when there is none.</summary>
        Public Function ArchivoServidor(ByVal sRuta As String) As String
            Dim sFichero As String = Path.Combine(m_sCarpeta, "Servidor", "Documentos", sRuta.Replace("\"c, Path.DirectorySeparatorChar))
            Return If(File.Exists(sFichero), File.ReadAllText(sFichero), "")
        End Function

        Public Sub Servidor(ByVal sSql As String)
            ' A single script.sql is overwritten by each call, so calls must run one after
            ' another.
            Dim sScript As String = Path.Combine(m_sCarpeta, "script.sql")
            File.WriteAllText(sScript, sSql)
            ' The crear-base command runs against an existing database to apply the script, and
            ' Ejecutar waits for it to finish.
            Ejecutar("crear-base """ & BaseServidor() & """ """ & sScript & """ sqlserver")
        End Sub

        Public Sub Local(ByVal sSql As String)
            Dim sScript As String = Path.Combine(m_sCarpeta, "script.sql")
            File.WriteAllText(sScript, sSql)
            Ejecutar("crear-base """ & BaseLocal() & """ """ & sScript & """ jet")
        End Sub

        Public Function ConsultaServidor(ByVal sSql As String) As DataSet
            ' Attaches the server's .mdf file directly by path, with integrated security.
            Return Consulta(DbStandIn.SqlServerFactory.Instance, "Data Source=localhost;AttachDbFilename=" & BaseServidor() & ";Integrated Security=True", sSql)
        End Function

        Public Function ConsultaLocal(ByVal sSql As String) As DataSet
            ' Opens the local Jet file directly, the same file TorneRa's DBCentral uses.
            Return Consulta(DbStandIn.JetFactory.Instance, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BaseLocal(), sSql)
        End Function

        ''' <summary>
        ''' Fill opens and closes the connection itself. Callers read the result from Tables(0).
        ''' </summary>
        Private Shared Function Consulta(ByVal oFactory As Common.DbProviderFactory, ByVal sConexion As String, ByVal sSql As String) As DataSet
            Dim dSet As New DataSet
            Using oConexion As Common.DbConnection = oFactory.CreateConnection()
                oConexion.ConnectionString = sConexion
                Dim oAdaptador As Common.DbDataAdapter = oFactory.CreateDataAdapter()
                oAdaptador.SelectCommand = oConexion.CreateCommand()
                oAdaptador.SelectCommand.CommandText = sSql
                ' Each result set of sSql becomes one table in dSet.
                oAdaptador.Fill(dSet)
            End Using
            Return dSet
        End Function

        Private Function BaseServidor() As String
            Return Path.Combine(m_sCarpeta, "Servidor", "Servidor.mdf")
        End Function

        Private Function BaseLocal() As String
            Return Path.Combine(m_sCarpeta, "Datos", "mdb", "TorneRa.mdb")
        End Function

        Private Function Esquema(ByVal sNombre As String) As String
            ' The schema scripts are taken from the schema folder of the test output directory.
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", sNombre)
        End Function

        Private Sub Ejecutar(ByVal sArgumentos As String)
            ' Runs the host executable under mono with the given command and waits for it to exit.
            Using oProceso As Process = Process.Start(New ProcessStartInfo("mono", """" & m_sHost & """ " & sArgumentos) With {.UseShellExecute = False})
                oProceso.WaitForExit()
                ' A nonzero exit throws, and the message carries the arguments, including the
                ' script path.
                If oProceso.ExitCode <> 0 Then Throw New Exception("TorneRaWebStandIn " & sArgumentos)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Kill only if the host is still running, then wait so it ends before the logs are
            ' read.
            If m_oHost IsNot Nothing AndAlso Not m_oHost.HasExited Then m_oHost.Kill()
            If m_oHost IsNot Nothing Then m_oHost.WaitForExit()
            ' Prints every log file to the console, so a failing test's output includes what
            ' TorneRa logged.
            If Directory.Exists(Path.Combine(m_sCarpeta, "Log")) Then
                For Each sLog As String In Directory.GetFiles(Path.Combine(m_sCarpeta, "Log"), "*", SearchOption.AllDirectories)
                    Console.WriteLine(File.ReadAllText(sLog))
                Next
            End If
        End Sub
    End Class

End Class

''' <summary>TorneRa in a process of its own (Part021EnviarRecibirTests starts it): its user's state and its main window's code, driven as the program does.</summary>
Public Class TorneRaEnProceso

    ''' <summary>MDICode.EnviarRecibir for the owner (the program runs as TorneRa, as Sub Main sets), the message boxes it shows closed as they open (their texts follow the result).</summary>
    Public Shared Function EnviarRecibir(ByVal sIdEntidad As String, ByVal sUsuario As String) As String
        ' Loads resources as the program's start does, before any form is built.
        Part021InicioTests.CargarRecursos()
        ' Sets the user's state as for a logged-in owner and architect. InstalacionFirma matches
        ' the local seed's 'firma', and FechaUltimaSincro is set earlier than the seeded rows.
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = sIdEntidad
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = sUsuario
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
        SolteVan.EvlaRex.EstadoDeUsuario.InstalacionFirma = "firma"
        SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "01/01/2020"
        ' Collects the texts of the message boxes closed during the run, which are appended to the
        ' result.
        Dim oMensajes As New List(Of String)
        ' A Windows Forms Timer ticks on the UI thread while a message loop runs, which a modal
        ' message box provides. Every 100 ms it closes the first open WinMsgForm.
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             ' Records the form's controls' texts joined by
                                             ' spaces, then stops after one close, because closing
                                             ' changes Application.OpenForms during the loop. A
                                             ' later tick closes the next box.
                                             If TypeOf frmAbierto Is Gui.Forms.WinMsgForm Then oMensajes.Add(String.Join(" ", frmAbierto.Controls.Cast(Of Control)().Select(Function(c) c.Text))) : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            ' The MDI form is only constructed; its private code object is then driven by
            ' reflection.
            Dim frmMdi As New SolteVan.TorneRa.Aplicacion4.MDI()
            ' The m_oMDI field holds the main window's code object, whose non-public methods are
            ' invoked below.
            Dim oMdiCode As Object = GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmMdi)
            Try
                ' InicializarPanelInicio(0) and then CommonInit run before EnviarRecibir, in the
                ' order the program's start uses.
                oMdiCode.GetType().GetMethod("InicializarPanelInicio", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMdiCode, New Object() {0})
                GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetMethod("CommonInit", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmMdi, Nothing)
                ' The method's result as text, e.g. "True", followed by " | " and the text of each
                ' message box that was closed.
                Return CStr(oMdiCode.GetType().GetMethod("EnviarRecibir", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMdiCode, Nothing)) & String.Join("", oMensajes.Select(Function(s) " | " & s))
            Catch ex As TargetInvocationException
                ' Invoke wraps exceptions, so the inner exception's text is returned with line
                ' feeds replaced by spaces and the message texts appended.
                Return ex.InnerException.ToString().Replace(vbLf, " ") & String.Join("", oMensajes.Select(Function(s) " | " & s))
            End Try
        End Using
    End Function

    ''' <summary>The owner's check of the start: the member's NIF that the college gives for the number.</summary>
    Public Shared Function NifDeColegiado(ByVal sColegiado As String) As String
        ' The college's answer for the member number, read from the dataset's Nif table.
        Dim dSet As DataSet = New SolteVan.TorneRa.MejoraEnviarRecibir().CompruebaEsColegiadodeTORTAFEN(CInt(sColegiado))
        ' An unknown number gives an empty Nif table and an empty string.
        If dSet.Tables("Nif").Rows.Count = 0 Then Return ""
        Return CStr(dSet.Tables("Nif").Rows(0)("Nif"))
    End Function

    ''' <summary>The college's data of the cadastral reference as 022's address box asks for it, and the error text.</summary>
    Public Shared Function DatosCatastro(ByVal sReferencia As String) As String
        Dim sError As String = ""
        ' GetDatosCatastro fills sError, passed by reference, when the college reports an error.
        Dim dSet As DataSet = SolteVan.TorneRa.Util_EnviarRecibir.GetDatosCatastro(sReferencia, 1, sError)
        ' As the box reads it (FormDireccionesCode.CargarDatosCatastro): the error first.
        If sError <> "" Then Return "|" & sError
        ' Only the first row is read; the test expects one property per reference.
        Dim oFila As DataRow = dSet.Tables(0).Rows(0)
        ' Same field order as the string that test's check expects.
        Return String.Join("|", oFila("Calle"), oFila("Numero"), oFila("Codigo_Postal"), oFila("Id_Municipio"), oFila("Id_Provincia"))
    End Function

    ''' <summary>Enviar/Recibir, a write to TorneRa's database (the trigger Falla dropped), Enviar/Recibir again, in one session of the program.</summary>
    Public Shared Function EnviarRecibirEscribeYEnviarRecibir(ByVal sIdEntidad As String, ByVal sUsuario As String) As String
        ' The database open across the sync, as the connection of an ended transaction stays open.
        Dim dbConexion As IDbConnection = Database.Item("DBCentral").OpenConnection()
        ' The first run fails because the trigger Falla still exists.
        Dim sPrimera As String = EnviarRecibir(sIdEntidad, sUsuario)
        ' Drops the trigger through DBCentral in the same process, the write that must succeed
        ' between the two runs.
        Database.Item("DBCentral").ExecuteQuery(Database.Item("DBCentral").NewCommand("DROP TRIGGER Falla"))
        ' Joined with " || ", the separator the test splits on.
        Return sPrimera & " || " & EnviarRecibir(sIdEntidad, sUsuario)
    End Function

    ''' <summary>
    ''' Two synchronisations by one MejoraEnviarRecibir, as MDICode.EnviarRecibir starts one, the message boxes closed as they
    ''' open: one, then one that a write to TorneRa's database stops at its start (the trigger Falla on Preferencias).
    ''' </summary>
    Public Shared Function DosSincronizacionesConUnaInstancia(ByVal sIdEntidad As String, ByVal sUsuario As String) As String
        Part021InicioTests.CargarRecursos()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = sIdEntidad
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = sUsuario
        ' The local database path, taken from the configuration written by Entorno.
        Dim sRuta As String = Configuration.ConfigurationManager.AppSettings("DDBB Local Path")
        ' One instance serves both Sincronizar calls, so state kept by the first run is present
        ' for the second.
        Dim oSincro As New SolteVan.TorneRa.MejoraEnviarRecibir()
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             ' Closes message boxes without recording them; only
                                             ' the results are returned.
                                             If TypeOf frmAbierto Is Gui.Forms.WinMsgForm Then frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            ' Passes "firma" with its hash, matching the seeded authorisation's Firma_Instalacion.
            Dim sPrimera As String = CStr(oSincro.Sincronizar(sRuta, "firma", Generic.ServiceComponents.Utilities.GeneraHash("firma")))
            ' After the first run, any insert into Preferencias aborts, which stops the second
            ' run.
            Database.Item("DBCentral").ExecuteQuery(Database.Item("DBCentral").NewCommand("CREATE TRIGGER Falla BEFORE INSERT ON Preferencias BEGIN SELECT RAISE(ABORT, 'falla'); END"))
            Try
                Return sPrimera & " || " & CStr(oSincro.Sincronizar(sRuta, "firma", Generic.ServiceComponents.Utilities.GeneraHash("firma")))
            Catch ex As Exception
                ' On failure, the second part is the exception's type name.
                Return sPrimera & " || " & ex.GetType().Name
            End Try
        End Using
    End Function

    ''' <summary>Util_EnviarRecibir.TrazabilidadComprobarProcedeSincronizacion (work 1, version 1) with the version file (its copy here) picking the old synchronisation.</summary>
    Public Shared Function TrazabilidadConLaSincronizacionAntigua(ByVal sIdEntidad As String) As String
        Part021InicioTests.CargarRecursos()
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = sIdEntidad
        ' Overwrites the configured version file with one whose Sincro is 0.
        File.WriteAllText(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("ConfigXmlVersionSincro"), "<Sincronizacion><Version><Sincro>0</Sincro><Cols></Cols></Version></Sincronizacion>")
        ' The check's result as text; the test expects "1".
        Return CStr(SolteVan.TorneRa.Util_EnviarRecibir.TrazabilidadComprobarProcedeSincronizacion(1, 1, 700, 2, 0))
    End Function

    ''' <summary>
    ''' The college's file downloaded without a signature check (WebServiceFileClient.UnSecureReceiveFile) into this folder, its
    ''' zip folder there as TorneRa's first calls leave it: what the download says, and the file.
    ''' </summary>
    Public Shared Function RecibirFicheroSinFirma(ByVal sRutaServidor As String) As String
        ' The configured compression folder must exist before the download.
        Directory.CreateDirectory(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"))
        ' The destination is relative to the working directory, which EnTorneRa sets to the
        ' TorneRa folder.
        Dim sDestino As String = Directory.GetCurrentDirectory() & "\Recibido\1234.pfx"
        Dim bRecibido As Boolean = New SolteVan.TorneRa.WebServiceFileClient().UnSecureReceiveFile(sDestino, sRutaServidor)
        ' The Boolean renders as "True" or "False", followed by the written file's text.
        Return bRecibido & " " & File.ReadAllText(sDestino)
    End Function

End Class
