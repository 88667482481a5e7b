Imports Generic.Databases
Imports Generic.WorkFlow

''' <summary>
''' 006 Generic.WorkFlow: the engine moves an object from process 1 (Entrada) to process 2 (Visado)
''' along transition 10 of graph 100 when the transition's condition holds, on the database stand-in.
''' The condition is Part006Condiciones.Permitido, a stored member (id 500) whose parameter value is
''' set per test.
''' </summary>
Public Class Part006Tests

    Private Const OBJETO As Integer = 7
    Private Shared s_bEngineRunning As Boolean

    ''' <summary>A new database with the graph, the condition's value given, and the engine's thread on it.</summary>
    Private Shared Function NuevoGrafo(ByVal sLogicalDB As String, ByVal sValorCondicion As String) As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create(sLogicalDB)
        StandInDatabase.Run(oDatabase,
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (1, 'Entrada');" & vbLf &
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (2, 'Visado');" & vbLf &
            "INSERT INTO WORKFLOW_Transiciones (Id_Transicion, Id_Proceso_Origen, Id_Proceso_Destino) VALUES (10, 1, 2);" & vbLf &
            "INSERT INTO WORKFLOW_Grafos (Id_Grafo, Nombre_Grafo) VALUES (100, 'Visado de documentos');" & vbLf &
            "INSERT INTO WORKFLOW_Grafos_Transiciones (Id_Grafo, Id_Transicion) VALUES (100, 10);" & vbLf &
            "INSERT INTO LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro, Ensamblado, Clase, Miembro) VALUES (500, 'TorneRa.Tests', 'TorneRa.Tests.Part006Condiciones', 'Permitido');" & vbLf &
            "INSERT INTO LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (Id_Metodo, Id_Parametro, Orden) VALUES (500, 1, 1);" & vbLf &
            "INSERT INTO WORKFLOW_Condiciones (Id_Transicion, Id_Metodo) VALUES (10, 500);" & vbLf)
        Using dbCmd As IDbCommand = oDatabase.NewCommand("INSERT INTO WORKFLOW_Valores_Parametros_Condiciones (Id_Transicion, Id_Metodo, Id_Parametro, Valor) VALUES (10, 500, 1, " & oDatabase.QueryLiteral.FromString(sValorCondicion) & ")")
            oDatabase.ExecuteQuery(dbCmd)
        End Using
        WorkFlowEngine.dbProvider = sLogicalDB
        If Not s_bEngineRunning Then
            WorkFlowEngine.RunThread()
            s_bEngineRunning = True
        End If
        Return oDatabase
    End Function

    ''' <summary>Waits for the engine's thread to empty its queue.</summary>
    Private Shared Sub EsperarCola(ByVal oDatabase As DBProvider)
        Dim dtLimite As Date = Date.Now.AddSeconds(20)
        Do
            Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM WORKFLOW_Objetos_A_Comprobar")
                If CInt(oDatabase.GetScalarFromQuery(dbCmd)) = 0 Then Return
            End Using
            Threading.Thread.Sleep(50)
        Loop While Date.Now < dtLimite
        Throw New TimeoutException("The workflow queue was not emptied.")
    End Sub

    ''' <summary>Stays of the object in the process: all of them, or only the open ones.</summary>
    Private Shared Function Estancias(ByVal oDatabase As DBProvider, ByVal iProceso As Integer, ByVal bAbiertas As Boolean) As Integer
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM WORKFLOW_Procesos_Objetos WHERE Id_Objeto = " & OBJETO & " AND Id_Proceso = " & iProceso & If(bAbiertas, " AND Fecha_Final IS NULL", ""))
            Return CInt(oDatabase.GetScalarFromQuery(dbCmd))
        End Using
    End Function

    <Test>
    Public Sub MovesObjectAlongAllowedTransition()
        Dim oDatabase As DBProvider = NuevoGrafo("DBCentral", "S")

        Call New WorkFlowEngine().InsertObjectInitialProcess(OBJETO, 1, 100)
        EsperarCola(oDatabase)

        Check.AreEqual(0, Estancias(oDatabase, 1, True), "open stays in Entrada")
        Check.AreEqual(1, Estancias(oDatabase, 2, False), "stays in Visado")
    End Sub

    ''' <summary>On TorneRa's local file: the condition fails, so the object stays where it is.</summary>
    <Test>
    Public Sub TransitionNotAllowedLeavesObjectInItsProcess()
        Dim oDatabase As DBProvider = NuevoGrafo("DBCentralLocal", "N")

        Call New WorkFlowEngine().InsertObjectInitialProcess(OBJETO, 1, 100)
        EsperarCola(oDatabase)

        Check.AreEqual(1, Estancias(oDatabase, 1, True), "open stays in Entrada")
        Check.AreEqual(0, Estancias(oDatabase, 2, False), "stays in Visado")
    End Sub

    ''' <summary>A condition that fails with an error rolls the move back and takes the object off the engine (Procesar 0).</summary>
    <Test>
    Public Sub FailingConditionStopsProcessingTheObject()
        Dim oDatabase As DBProvider = NuevoGrafo("DBCentral", "?")

        Call New WorkFlowEngine().InsertObjectInitialProcess(OBJETO, 1, 100)
        EsperarCola(oDatabase)

        Check.AreEqual(0, Estancias(oDatabase, 2, False), "stays in Visado")
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Procesar FROM WORKFLOW_Procesos_Objetos WHERE Id_Objeto = " & OBJETO & " AND Id_Proceso = 1 AND Fecha_Final IS NULL")
            Check.AreEqual(0, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "Procesar")
        End Using
    End Sub

    ''' <summary>Putting the object in a process again closes its open stay there: one stay stays open.</summary>
    <Test>
    Public Sub InsertingAgainClosesTheOpenStay()
        Dim oDatabase As DBProvider = NuevoGrafo("DBCentral", "N")

        Call New WorkFlowEngine().InsertObjectInitialProcess(OBJETO, 1, 100)
        Call New WorkFlowEngine().InsertObjectInitialProcess(OBJETO, 1, 100)
        EsperarCola(oDatabase)

        Check.AreEqual(2, Estancias(oDatabase, 1, False), "stays in Entrada")
        Check.AreEqual(1, Estancias(oDatabase, 1, True), "open stays in Entrada")
    End Sub

End Class

''' <summary>The conditions the tests' graph calls as stored members.</summary>
Public Class Part006Condiciones

    ''' <summary>"S" allows the transition, "N" does not; any other value is an error.</summary>
    Public Shared Function Permitido(ByVal dbTrans As IDbTransaction, ByVal iIdObjeto As Integer, ByVal sValor As String) As Boolean
        Select Case sValor
            Case "S" : Return True
            Case "N" : Return False
            Case Else : Throw New ArgumentException("Valor de condición desconocido: " & sValor)
        End Select
    End Function

End Class
