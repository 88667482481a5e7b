''' <summary>
''' Shared constants: processing marks (NoProcesables and Procesables are matched against and
''' written to workflow_procesos_objetos.procesar), workflow user names, automatic transition kinds
''' and two template ids.
''' </summary>
Public Module Constantes

    Public Enum ProcesamientoWorkflow
        NoProcesables = 0
        Procesables = 1
        ''' <summary>Named by the client's work queues (SolteVan.EvlaRex.ColasTrabajo).</summary>
        EnWorkflow = 2
        FueraDeWorkflow = 3
    End Enum

    Public Const IDENTIDAD_USUARIO_WORKFLOW As String = "WORKFLOW"
    Public Const USUARIO_ADMIN_WORKFLOW As String = "ADMINWORKFLOW"

    Public Enum ETransicionesAutomaticas
        Barema = 1
        Visa = 2
        Devenga = 3
        Sella = 4
    End Enum


    Public Const ID_PLANTILLA_AVISO_DILIGENCIA As Integer = 34
    Public Const ID_PLANTILLA_AVISO_DILIGENCIA_CONFORME As Integer = 35

End Module
