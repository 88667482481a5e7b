Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Avisos

''' <summary>
''' 035 Avisos: whether a file is still attached to an aviso, in the queue or, when none there, in the
''' avisos already sent, on the database stand-in; and one pass of the server host's loops on it: the queue
''' (ColaAvisos) mailing through the SMTP stand-in on the ServidorCorreo port, the reminders that fall due
''' (AvisosRecordatorioEngine) and the members sent to the MailChimp stand-in (SincroMailChimp).
''' </summary>
Public Class Part035Tests

    <Test>
    Public Sub AvisosConFicheroAdjunto_EnLaColaYSiNoEnElHistorico()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO COLA_AVISOS_PENDIENTES (Id_Aviso, Adjuntos) VALUES (1, 'EXP1\DOC2\minuta.pdf;EXP1\DOC2\recibo.pdf');" & vbLf &
            "INSERT INTO HISTO_AVISOS (Id_Aviso, Adjuntos) VALUES (2, 'EXP1\DOC2\minuta.pdf');" & vbLf &
            "INSERT INTO HISTO_AVISOS (Id_Aviso, Adjuntos) VALUES (3, 'EXP7\DOC1\plano.pdf');" & vbLf)
        Dim oGestor As New GestorAvisos

        Check.AreEqual(1, oGestor.iCountAvisosConFicheroAdjunto("DOC2\minuta.pdf"), "in the queue: the history is not added")
        Check.AreEqual(1, oGestor.iCountAvisosConFicheroAdjunto("plano.pdf"), "only in the history")
        Check.AreEqual(0, oGestor.iCountAvisosConFicheroAdjunto("memoria.pdf"), "attached nowhere")
    End Sub

    Private Const AVISO As Integer = 1

    ''' <summary>A queued aviso by e-mail (HTML) to one address, about document 1 of delegation 2, whose MailAvisos is its sender.</summary>
    Private Shared Function AvisoEnCola(ByVal sDestino As String) As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Delegacion_Tramite, Id_Objeto_Unico_Avisable) VALUES (1, 1, 2, 501);" & vbLf &
            "INSERT INTO Configuracion_Delegacion (Id_Entidad_Delegacion, Id_Idioma, Clave, Valor) VALUES (2, 2, 'MailAvisos', 'delegacion@tortafen.test');" & vbLf &
            "INSERT INTO COLA_AVISOS_PENDIENTES (Id_Aviso, Id_Tipo_Serie, Id_Tipo_Canal, Id_Tipo_Formato_Aviso, Id_Entidad, Fecha_Generacion, Mensaje, En_Espera, Id_Objeto_Unico_Avisable, Ultima_Modificacion_Usuario) " &
            "VALUES (1, 12, 3, 2, 7, '2024-05-02T10:00:00', '<HTML><BODY>Documento registrado</BODY></HTML>', 0, 501, 'registro');" & vbLf &
            "INSERT INTO COLA_AVISOS_DESTINOS_PENDIENTES (Id_Aviso, Destino) VALUES (1, '" & sDestino & "');" & vbLf)
        Return oDatabase
    End Function

    Private Shared Function Cuenta(ByVal oDatabase As DBProvider, ByVal sSql As String) As Integer
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sSql)
            Return CInt(oDatabase.GetScalarFromQuery(dbCmd))
        End Using
    End Function

    Private Shared Sub Esperar(ByVal fCumplido As Func(Of Boolean), ByVal sQue As String)
        Dim dtLimite As Date = Date.Now.AddSeconds(60)
        Do Until fCumplido()
            If Date.Now > dtLimite Then Throw New TimeoutException(sQue)
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>An aviso whose move to the history fails (its id is there already) is not confirmed: the caller is told, and it stays queued.</summary>
    <Test>
    Public Sub ConfirmarAviso_SiNoPasaAlHistoricoFalla()
        Dim oDatabase As DBProvider = AvisoEnCola("arquitecta@tortafen.test")
        StandInDatabase.Run(oDatabase, "INSERT INTO HISTO_AVISOS (Id_Aviso) VALUES (1);" & vbLf)

        Check.Throws(Of Generic.Log.LogSavedException)(Sub() Call New GestorAvisos().ConfirmarAviso(AVISO, "registro"))
        Check.AreEqual(1, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES"), "queued")
    End Sub

    ''' <summary>One pass of the queue's loop: the aviso is mailed from the delegation's address and moves to the history.</summary>
    <Test>
    Public Sub ColaAvisos_EnviaElAvisoYLoPasaAlHistorico()
        Dim oDatabase As DBProvider = AvisoEnCola("arquitecta@tortafen.test")
        Using oCorreo As New SmtpStandIn.SmtpServer(2525)
            ColaAvisos.ProcesadoDeCola = True
            ColaAvisos.ArrancaHiloProcesadorDeCola()
            Esperar(Function() Cuenta(oDatabase, "SELECT COUNT(*) FROM HISTO_AVISOS") > 0, "the aviso in the history")
            ColaAvisos.FinalizaHilo()
            Threading.Thread.Sleep(1500)

            Check.AreEqual(1, oCorreo.Mensajes.Count, "mails")
            Check.AreEqual("arquitecta@tortafen.test", oCorreo.Mensajes(0).Para(0))
            Check.AreEqual("delegacion@tortafen.test", oCorreo.Mensajes(0).De)
            Check.IsTrue(oCorreo.Mensajes(0).Cuerpo.Contains("Documento registrado"), "text")
        End Using
        Check.AreEqual(0, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES"), "queued")
        Check.AreEqual(0, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_DESTINOS_PENDIENTES"), "destinations pending")
        Check.AreEqual(1, Cuenta(oDatabase, "SELECT COUNT(*) FROM HISTO_AVISOS WHERE Id_Aviso = 1 AND Id_Tipo_Canal = 3 AND Fecha_Aviso IS NOT NULL AND Usuario_Registra = 'Sistema'"), "in the history")
    End Sub

    ''' <summary>An aviso whose message is no whole HTML page (the data queued when its series has no template) is mailed as well.</summary>
    <Test>
    Public Sub ColaAvisos_EnviaElAvisoSinPaginaHtml()
        Dim oDatabase As DBProvider = AvisoEnCola("arquitecta@tortafen.test")
        StandInDatabase.Run(oDatabase, "UPDATE COLA_AVISOS_PENDIENTES SET Mensaje = '<Datos><Documento>Documento registrado</Documento></Datos>' WHERE Id_Aviso = 1;" & vbLf)
        Using oCorreo As New SmtpStandIn.SmtpServer(2525)
            ColaAvisos.ProcesadoDeCola = True
            ColaAvisos.ArrancaHiloProcesadorDeCola()
            Try
                Esperar(Function() Cuenta(oDatabase, "SELECT COUNT(*) FROM HISTO_AVISOS") > 0, "the aviso in the history")
            Finally
                ColaAvisos.FinalizaHilo()
                Threading.Thread.Sleep(1500)
            End Try

            Check.AreEqual(1, oCorreo.Mensajes.Count, "mails")
            Check.AreEqual("arquitecta@tortafen.test", oCorreo.Mensajes(0).Para(0))
        End Using
        Check.AreEqual(0, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_DESTINOS_PENDIENTES"), "destinations pending")
    End Sub

    ''' <summary>The mail server refuses the address: support is told, and the aviso and its destination stay queued.</summary>
    <Test>
    Public Sub ColaAvisos_CorreoRechazadoSeQuedaEnLaCola()
        Dim oDatabase As DBProvider = AvisoEnCola("nadie@tortafen.test")
        Using oCorreo As New SmtpStandIn.SmtpServer(2525)
            oCorreo.Rechazados.Add("nadie@tortafen.test")
            ColaAvisos.ProcesadoDeCola = True
            ColaAvisos.ArrancaHiloProcesadorDeCola()
            Esperar(Function() oCorreo.Mensajes.Count > 0, "the copy to support")
            ColaAvisos.FinalizaHilo()
            ' The pass waits 10 s after each address, then the loop its interval, and ends.
            Threading.Thread.Sleep(12500)

            Check.AreEqual(1, oCorreo.Mensajes.Count, "mails")
            Check.AreEqual("soporte@correo-avisos.example", oCorreo.Mensajes(0).Para(0))
            Check.AreEqual("Error enviando aviso a nadie@tortafen.test", oCorreo.Mensajes(0).Cabeceras("Subject"))
        End Using
        Check.AreEqual(1, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES"), "queued")
        Check.AreEqual(1, Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_DESTINOS_PENDIENTES WHERE Destino = 'nadie@tortafen.test'"), "destination pending")
        Check.AreEqual(0, Cuenta(oDatabase, "SELECT COUNT(*) FROM HISTO_AVISOS"), "in the history")
    End Sub

    ''' <summary>
    ''' One pass of SincroMailChimp: the subscribed members of the table reach the list with their merge fields, an
    ''' outside address still subscribed on the list is unsubscribed, and the log is mailed.
    ''' </summary>
    <Test>
    Public Sub SincroMailChimp_LlevaLosColegiadosALaLista()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Servicios_Subscripcion_Email (id_colegiado, email, nombre, apellidos, delegacion, serv_Formacion, serv_Asesoramiento_Concursos, peritos_forenses, serv_Publicaciones, serv_Email_profesional, serv_Catalogo_Normativa, admite_publicidad, acepta_envios_Boletin, acepta_envios_HaiMulleres, acepta_envios_DosierPrensa) " &
            "VALUES (1234, 'arquitecta@tortafen.test', 'Ana', 'Souto Pena', 'Coruña', 'SI', 'NO', 'NO', 'SI', 'SI', 'NO', 'SI', 'SI', 'NO', 'NO');" & vbLf &
            "INSERT INTO Servicios_Subscripcion_Email (id_colegiado, email, nombre, apellidos, delegacion, serv_Formacion, serv_Asesoramiento_Concursos, peritos_forenses, serv_Publicaciones, serv_Email_profesional, serv_Catalogo_Normativa, admite_publicidad, acepta_envios_Boletin, acepta_envios_HaiMulleres, acepta_envios_DosierPrensa) " &
            "VALUES (1300, 'arquitecto@tortafen.test', 'Xan', 'Vidal', 'Vigo', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO');" & vbLf)
        Using oMailChimp As New MailChimpStandIn.ServidorMailChimp("http://localhost:8094/3.0"), oCorreo As New SmtpStandIn.SmtpServer(2525)
            Dim oAntiguo As New MailChimp.Net.Models.Member With {.EmailAddress = "antiguo@otro.test", .Status = MailChimp.Net.Models.Status.Subscribed}
            oAntiguo.MergeFields("NUMERO") = 900
            Call New MailChimp.Net.MailChimpManager("clave-us1").Members.AddOrUpdateAsync("colegiados", oAntiguo).Wait()

            SincroMailChimp.ArrancaHilo()
            Esperar(Function() oCorreo.Mensajes.Count > 0, "the mail of the log")
            SincroMailChimp.FinalizaHilo()

            Dim oMiembros As List(Of Dictionary(Of String, Object)) = oMailChimp.Miembros("colegiados")
            Check.AreEqual(3, oMiembros.Count, "members")
            Check.AreEqual("unsubscribed", oMiembros(0)("status"), "outside address")
            Dim oAna As Dictionary(Of String, Object) = oMiembros.First(Function(m) CStr(m("email_address")) = "arquitecta@tortafen.test")
            Check.AreEqual("subscribed", oAna("status"))
            Dim oCampos As Dictionary(Of String, Object) = CType(oAna("merge_fields"), Dictionary(Of String, Object))
            Check.AreEqual("Ana", oCampos("FNAME"))
            Check.AreEqual(1234, oCampos("NUMERO"))
            Check.AreEqual("SI", oCampos("SERV_FORMA"))
            Check.AreEqual("Sincro mailchimp", oCorreo.Mensajes(0).Cabeceras("Subject"))
        End Using
    End Sub

    ''' <summary>
    ''' One pass of the reminders' loop: 30 days (PlazoDiasPagosAvisosDevengo_Primero) after the first aviso (series A) to the
    ''' encargante of a visado document whose encargo is still active in Navision, a reminder (series B) is queued for them;
    ''' on Saturdays and Sundays the loop generates nothing.
    ''' </summary>
    <Test>
    Public Sub AvisosRecordatorios_PoneEnColaElRecordatorioVencido()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(Database.Item("DBCentralNavision"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2024/001');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Delegacion_Tramite, Id_Objeto_Unico_Avisable, Fecha_Visado) VALUES (1, 1, 2, 501, '2024-01-10T10:00:00');" & vbLf &
            "INSERT INTO Documentos_Encargantes (Id_Expediente, Id_Documento, Id_Encargante) VALUES (1, 1, 7);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Grupos (Id_Tipo_Grupo_Plantilla_XSL) VALUES (3);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL (Id_Tipo_Plantilla_XSL, Id_Tipo_Grupo_Plantilla_XSL) VALUES (10, 3);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Idiomas (Id_Tipo_Plantilla_XSL, Id_Idioma, Ruta) VALUES (10, 2, NULL);" & vbLf &
            "INSERT INTO Canales_Permitidos (Id_Tipo_Serie, Id_Tipo_Canal, Id_Tipo_Formato_Aviso, Id_Tipo_Grupo_Plantilla_XSL) VALUES (50, 10, 2, 3);" & vbLf &
            "INSERT INTO HISTO_AVISOS (Id_Aviso, Id_Tipo_Serie, Id_Tipo_Canal, Id_Tipo_Formato_Aviso, Id_Entidad, Id_Objeto_Unico_Avisable, Fecha_Aviso) " &
            "VALUES (1, 49, 10, 2, 7, 501, '" & Date.Today.AddDays(-30).ToString("yyyy-MM-dd") & "T09:00:00');" & vbLf)
        StandInDatabase.Run(Database.Item("DBCentralNavision"),
            "INSERT INTO [TORTAFEN$TORTAFEN File Concept] ([Id Concepto Económico], [Id Expediente], [Expediente Codigo], [Id Documento], [Estatus Concepto], [Id Entidad Destino], [Identificador Concepto]) VALUES (1, 1, '2024/001', 1, 'A', 7, 17);" & vbLf)
        Dim bFinDeSemana As Boolean = Now.DayOfWeek = DayOfWeek.Saturday OrElse Now.DayOfWeek = DayOfWeek.Sunday

        AvisosRecordatorioEngine.ProcesarAvisosRecordatorios = True
        AvisosRecordatorioEngine.ArrancaHiloAvisosRecordatorios()
        If bFinDeSemana Then
            Threading.Thread.Sleep(3000)
        Else
            Esperar(Function() Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES") > 0, "the reminder in the queue")
            Threading.Thread.Sleep(1000)
        End If
        AvisosRecordatorioEngine.ProcesarAvisosRecordatorios = False

        Check.AreEqual(If(bFinDeSemana, 0, 1), Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES WHERE Id_Tipo_Serie = 50 AND Id_Entidad = 7 AND Id_Objeto_Unico_Avisable = 501 AND Id_Tipo_Canal = 10"), "reminders queued")
        Check.AreEqual(If(bFinDeSemana, 0, 1), Cuenta(oDatabase, "SELECT COUNT(*) FROM COLA_AVISOS_PENDIENTES"), "queued")
    End Sub

End Class
