Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Workflow

''' <summary>
''' 038 Workflow: the transitions' conditions (Transiciones) and the states' actions (AccionesEstados),
''' which Generic.WorkFlow calls by the names stored in LLAMADAS_DINAMICAS_CODIGO_FUENTE, on the document
''' states of the database stand-in; and AdminWorkflow, which puts workflow objects back into processing, and one pass of
''' AdminWorflowEngine's loop, which the server host runs.
''' </summary>
Public Class Part038Tests

    Private Const OBJETO As Integer = 38
    Private Const ENSAMBLADO As String = "SolteVan.ComponentesDeServidor.Workflow"

    ''' <summary>A document (workflow object 38) pending technical approval (state 6); condition 601, action 602.</summary>
    Private Shared Function NuevoDocumento() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow) VALUES (1, 1, 38);" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento) VALUES (6);" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento) VALUES (8);" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (6, 38, '2024-05-02T10:00:00');" & vbLf &
            "INSERT INTO LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro, Ensamblado, Clase, Miembro) VALUES (601, '" & ENSAMBLADO & "', 'SolteVan.ComponentesDeServidor.Workflow.Transiciones', 'PendienteAprobacionTecnica_NoAprobadoTecnico');" & vbLf &
            "INSERT INTO LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro, Ensamblado, Clase, Miembro) VALUES (602, '" & ENSAMBLADO & "', 'SolteVan.ComponentesDeServidor.Workflow.AccionesEstados', 'NoAprobadoTecnico');" & vbLf)
        Return oDatabase
    End Function

    Private Shared Function EstadoAbierto(ByVal oDatabase As DBProvider, ByVal iEstado As Integer) As Boolean
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM ESTADOS_DOCUMENTOS WHERE Id_Objeto_Unico_WorkFlow = 38 AND Fecha_Final IS NULL AND Id_Estado_Documento = " & iEstado)
            Return CInt(oDatabase.GetScalarFromQuery(dbCmd)) > 0
        End Using
    End Function

    ''' <summary>The move to NoAprobadoTecnico is allowed only once its action has recorded the state, and the action closes the pending one.</summary>
    <Test>
    Public Sub CondicionYAccionLlamadasPorSuNombreGuardado()
        Dim oDatabase As DBProvider = NuevoDocumento()
        Dim oMiembros As New StoredMembersManager("DBCentral")

        Check.AreEqual(False, CBool(oMiembros.InvokeMethod(601, New Object() {Nothing, OBJETO})), "condition before the action")
        oMiembros.InvokeMethod(602, New Object() {Nothing, OBJETO})

        Check.AreEqual(True, CBool(oMiembros.InvokeMethod(601, New Object() {Nothing, OBJETO})), "condition after the action")
        Check.IsTrue(EstadoAbierto(oDatabase, 8), "NoAprobadoTecnico open")
        Check.IsTrue(Not EstadoAbierto(oDatabase, 6), "PendienteAprobadoTecnico closed")
    End Sub

    ''' <summary>Recording a state already open leaves one row.</summary>
    <Test>
    Public Sub AccionRepetidaNoDuplicaElEstado()
        Dim oDatabase As DBProvider = NuevoDocumento()
        Call New AccionesEstados().NoAprobadoTecnico(Nothing, OBJETO)
        Call New AccionesEstados().NoAprobadoTecnico(Nothing, OBJETO)

        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM ESTADOS_DOCUMENTOS WHERE Id_Estado_Documento = 8")
            Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(dbCmd)))
        End Using
    End Sub

    ''' <summary>AdminWorkflow marks the open stays of the objects in their processes as processable again.</summary>
    <Test>
    Public Sub ActualizaDocsEnWorkFlow_VuelveAProcesar()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (21, 'Esperando a tramitar');" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Fecha_Final, Procesar) VALUES (38, 21, '2024-05-02T10:00:00', NULL, 0);" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Fecha_Final, Procesar) VALUES (38, 21, '2024-05-01T10:00:00', '2024-05-01T11:00:00', 0);" & vbLf)

        Call New AdminWorkflow().ActualizaDocsEnWorkFlow(New ArrayList From {OBJETO}, New ArrayList From {21}, ProcesamientoWorkflow.Procesables, USUARIO_ADMIN_WORKFLOW)

        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM WORKFLOW_Procesos_Objetos WHERE Procesar = 1 AND Fecha_Final IS NULL")
            Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "open stay processable")
        End Using
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM WORKFLOW_Procesos_Objetos WHERE Procesar = 0")
            Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "closed stay untouched")
        End Using
    End Sub

    ''' <summary>Fewer processes than objects: the pair that has none fails, logged.</summary>
    <Test>
    Public Sub ActualizaDocsEnWorkFlow_SinProcesoParaUnObjetoFalla()
        StandInDatabase.Create("DBCentral")
        Check.Throws(Of LogSavedException)(Sub() Call New AdminWorkflow().ActualizaDocsEnWorkFlow(New ArrayList From {OBJETO, 39}, New ArrayList From {21}, ProcesamientoWorkflow.Procesables, USUARIO_ADMIN_WORKFLOW))
    End Sub

    ''' <summary>
    ''' One pass of AdminWorflowEngine's loop: a document left out of the workflow (Procesar 0) in process 21, Esperando a
    ''' tramitar, is put back into processing and its state 21 is closed; one in another process is left as it is.
    ''' </summary>
    <Test>
    Public Sub AdminWorflowEngine_DevuelveAlWorkflowLoQueEsperaATramitar()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (21, 'Esperando a tramitar');" & vbLf &
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (6, 'Pendiente de aprobación técnica');" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2024/001');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (1, 1, 38, 'Proyecto básico');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (1, 2, 39, 'Proyecto de ejecución');" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento) VALUES (21);" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento) VALUES (6);" & vbLf &
            "INSERT INTO Configuracion_Procesos_Estados_De_Negocio (Id_Proceso, Id_Estado_Unico) VALUES (21, 21);" & vbLf &
            "INSERT INTO Configuracion_Procesos_Estados_De_Negocio (Id_Proceso, Id_Estado_Unico) VALUES (6, 6);" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (21, 38, '2024-05-02T10:00:00');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (6, 39, '2024-05-02T10:00:00');" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Fecha_Final, Procesar) VALUES (38, 21, '2024-05-02T10:00:00', NULL, 0);" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Fecha_Final, Procesar) VALUES (39, 6, '2024-05-02T10:00:00', NULL, 0);" & vbLf)

        AdminWorflowEngine.ArrancaHiloAdminWorflowEngine()
        Dim dtLimite As Date = Date.Now.AddSeconds(30)
        Do Until EstadoAbierto(oDatabase, 21) = False OrElse Date.Now > dtLimite
            Threading.Thread.Sleep(200)
        Loop
        AdminWorflowEngine.FinalizaHilo()
        Threading.Thread.Sleep(1500)

        Check.IsTrue(Not EstadoAbierto(oDatabase, 21), "Esperando a tramitar closed")
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Procesar FROM WORKFLOW_Procesos_Objetos WHERE Id_Objeto = 38")
            Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "document 38 processable")
        End Using
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Procesar FROM WORKFLOW_Procesos_Objetos WHERE Id_Objeto = 39")
            Check.AreEqual(0, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "document 39 untouched")
        End Using
    End Sub

    ''' <summary>
    ''' A physical (Id_Tratamiento_Formato 1) Ficha Oficial, title 44, created by an Interesado (Id_Aplicacion_Origen 6) may be
    ''' stored without the Almacenado state recorded, as in the other rules of Transiciones for title 44.
    ''' </summary>
    <Test>
    Public Sub Transiciones_Titulo44DeInteresadoSeAlmacena()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "ALTER TABLE Documentos ADD Interterritorial int NULL;" & vbLf &
            "ALTER TABLE Documentos ADD Id_Aplicacion_Origen int NULL;" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Id_Tipo_Documento_Titulo, Id_Tratamiento_Formato, Id_Aplicacion_Origen) VALUES (1, 1, 38, 44, 1, 6);" & vbLf)

        Check.AreEqual(True, New Transiciones().EsperandoAAlmacenar_Almacenado(Nothing, OBJETO), "title 44 from an Interesado may be stored")
    End Sub

    ''' <summary>
    ''' Whether a book had physical handling is read from its own book: a document that is entry of a physical (1) incidents
    ''' book and of an electronic (2) orders book.
    ''' </summary>
    <Test>
    Public Sub Utilidad_TratamientoFisicoDeCadaLibro()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "CREATE TABLE Libro_Incidencias (Id_Incidencia int NOT NULL PRIMARY KEY, Id_Expediente int NULL, Id_Documento int NULL, Id_Tipo_Formato int NULL);" & vbLf &
            "CREATE TABLE Libro_Ordenes (Id_Orden int NOT NULL PRIMARY KEY, Id_Expediente int NULL, Id_Documento int NULL, Id_Tipo_Formato int NULL);" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow) VALUES (1, 1, 38);" & vbLf &
            "INSERT INTO Libro_Incidencias (Id_Incidencia, Id_Expediente, Id_Documento, Id_Tipo_Formato) VALUES (1, 1, 1, 1);" & vbLf &
            "INSERT INTO Libro_Ordenes (Id_Orden, Id_Expediente, Id_Documento, Id_Tipo_Formato) VALUES (1, 1, 1, 2);" & vbLf)
        Dim oUtilidad As Type = GetType(AccionesEstados).Assembly.GetType("SolteVan.ComponentesDeServidor.Workflow.Utilidad")

        Check.AreEqual(True, CBool(oUtilidad.GetMethod("ComprobarTratamientoFisicoLibroIncidencias").Invoke(Nothing, New Object() {Nothing, OBJETO})), "incidents book")
        Check.AreEqual(False, CBool(oUtilidad.GetMethod("ComprobarTratamientoFisicoLibroOrdenes").Invoke(Nothing, New Object() {Nothing, OBJETO})), "orders book")
    End Sub

End Class
