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

End Class
