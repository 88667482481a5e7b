''' <summary>
''' Gathers the workflow schema's table names, column names and a few fixed values as constants.
''' ParamMethodConstructor uses the two parameter-value table names as names for the DataSet tables
''' it fills, while its SQL writes table names inline. PROCESS_OBJECT and NO_PROCESS_OBJECT are the
''' integers 1 and 0. WORKFLOW_IDENTITY_FOR_AUDIT is a fixed string. Being Friend, the class is
''' visible only inside its own assembly.
''' </summary>
Friend Class DBConstants

    Public Const PROCESS_OBJECT As Integer = 1
    Public Const NO_PROCESS_OBJECT As Integer = 0

    Public Const TABLE_WORKFLOW_CONDITIONS As String = "WORKFLOW_Condiciones"
    Public Const TABLE_WORKFLOW_CONDITIONS_PARAMETERS_VALUES As String = "WORKFLOW_Valores_Parametros_Condiciones"
    Public Const TABLE_WORKFLOW_GRAPHS_TRANSITIONS As String = "WORKFLOW_Grafos_Transiciones"
    Public Const TABLE_WORKFLOW_TRANSITIONS As String = "WORKFLOW_Transiciones"
    Public Const TABLE_WORKFLOW_GRAPHS As String = "WORKFLOW_Graphs"
    Public Const TABLE_WORKFLOW_PROCESS As String = "WORKFLOW_Procesos"
    Public Const TABLE_WORKFLOW_ACTIONS As String = "WORKFLOW_Procesos"
    Public Const TABLE_WORKFLOW_ACTIONS_PARAMETERS_VALUES As String = "WORKFLOW_Valores_Parametros_Acciones"
    Public Const TABLE_WORKFLOW_PROCESS_OBJETS As String = "WORKFLOW_Procesos_Objetos"
    Public Const TABLE_WORKFLOW_ROLLBACK_PATH As String = "WORKFLOW_Caminos_Deshacer"
    Public Const TABLE_WORKFLOW_TRANSITIONS_ROLLBACK_PATH As String = "WORKFLOW_Transiciones_Caminos_Deshacer"
    Public Const TABLE_OBJECTS_TO_TEST As String = "WORKFLOW_Objetos_A_Comprobar"

    Public Const COLUMN_DESCRIPTION As String = "Descripcion"
    Public Const COLUMN_VALUE As String = "Valor"
    Public Const COLUMN_PATH_ID As String = "Id_Camino"
    Public Const COLUMN_TRANSITION_ID As String = "Id_Transicion"
    Public Const COLUMN_ORIGIN_PROCESS_ID As String = "Id_Proceso_Origen"
    Public Const COLUMN_TARGET_PROCESS_ID As String = "Id_Proceso_Destino"
    Public Const COLUMN_ORDEN As String = "Orden"
    Public Const COLUMN_OBJECT_ID As String = "Id_Objeto"
    Public Const COLUMN_ID_PROCESS_ORDER As String = "Id_Orden_Proceso"
    Public Const COLUMN_PROCESS_ID As String = "Id_Proceso"
    Public Const COLUMN_PROCESS_NAME As String = "Nombre_Proceso"
    Public Const COLUMN_GRAPH_ID As String = "Id_Grafo"
    Public Const COLUMN_GRAPH_NAME As String = "Nombre_Grafo"

    Public Const WORKFLOW_IDENTITY_FOR_AUDIT As String = "WORKFLOW"

End Class
