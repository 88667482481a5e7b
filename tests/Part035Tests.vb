Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Avisos

''' <summary>
''' 035 Avisos: whether a file is still attached to an aviso, in the queue or, when none there, in the
''' avisos already sent, on the database stand-in.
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

End Class
