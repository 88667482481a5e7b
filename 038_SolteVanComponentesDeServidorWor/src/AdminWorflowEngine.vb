' Runs a background thread that, at a configured interval, looks for documents whose open workflow
' process row is marked not processable. For those in process 21, it marks the row processable
' again under the admin workflow user. ArrancaHiloAdminWorflowEngine starts the thread,
' TestingThread loops until FinalizaHilo sets the shared stop flag, and both sides use the
' AdminWorflowEngine type object as the monitor so a stop request can wake the thread during its
' wait. The refresh interval is read once, when the class is first used.
Imports System.Threading
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server

Public Class AdminWorflowEngine

    ''' <summary>
    ''' Stop flag shared by FinalizaHilo and the loop; nothing here resets it, so once it is set, a
    ''' thread started later exits before doing any pass.
    ''' </summary>
    Private Shared bEndTestingThread As Boolean = False
    ''' <summary>
    ''' Pause between passes in milliseconds, used as the Monitor.Wait timeout.
    ''' </summary>
    Private Shared m_iTiempoRefrescoHilo As Integer

    ''' <summary>
    ''' Constantes de configuracion
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' The setting is in seconds and is scaled to milliseconds, so 60 gives 60000. A missing
        ' key gives Nothing, which CInt turns into 0, so passes then follow each other with no
        ' pause. A non-numeric value throws here, and any later use of the class then raises
        ' TypeInitializationException.
        Try
            ' <add key="TiempoEsperaHiloAdminWorflowEngine" value="60"/>
            m_iTiempoRefrescoHilo = 1000 * CInt(ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloAdminWorflowEngine"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Arranca hilo
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function ArrancaHiloAdminWorflowEngine()
        Try
            'Arranca el hilo para tratar a los componentes
            Dim tdWorkFlowEngine As New Thread(AddressOf TestingThread)
            tdWorkFlowEngine.IsBackground = True 'Cuando el Service acabe, acaba el hilo
            tdWorkFlowEngine.Start()
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Setea boleano para que acabe bucle
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub FinalizaHilo()
        Try
            'Indica que el engine debe dejar de buscar registros en la cola de componentes.
            bEndTestingThread = True
            ' Pulsing under the lock that TestingThread waits on wakes it at once instead of after
            ' the rest of the interval; the flag is set first so the woken thread sees it and
            ' leaves the loop.
            SyncLock GetType(AdminWorflowEngine)
                Monitor.PulseAll(GetType(AdminWorflowEngine))
            End SyncLock
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Implementa bucle
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub TestingThread()

        Dim dsDocsFueraDeWorkflow As DataSet
        Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dwAWF As AdminWorkflow
        Dim bPeticionEntrante As Boolean
        Dim iIdObjetoUnicoWorkFlow As Integer
        Dim iIdProceso As Integer
        Dim alIdObjetoUnicoWorkflow As ArrayList
        Dim alIdProceso As ArrayList

        ' Each pass stands alone: a fresh AdminWorkflow is created and errors are logged without
        ' leaving the loop, so only the stop flag ends the thread.
        While Not bEndTestingThread

            Try
                bPeticionEntrante = True


                dwAWF = New AdminWorkflow
                dsDocsFueraDeWorkflow = dwAWF.DameDocsFueraDeWorkflow

                LogServer.SaveEventInLogFile("Comprobando Docs Fuera De Workflow")


                ' Tables(0) is the NoProcesables table filled by DameDocsFueraDeWorkflow; an
                ' exception on any row ends the pass, leaving the later rows for the next pass.
                For i As Integer = 0 To dsDocsFueraDeWorkflow.Tables(0).Rows.Count - 1

                    iIdProceso = CType(dsDocsFueraDeWorkflow.Tables(0).Rows.Item(i)("id_proceso"), Integer)
                    iIdObjetoUnicoWorkFlow = CType(dsDocsFueraDeWorkflow.Tables(0).Rows.Item(i)("id_objeto_unico_workflow"), Integer)

                    ' ActualizaDocsEnWorkFlow takes parallel lists, so each row is wrapped in
                    ' one-element lists and updated on its own.
                    alIdObjetoUnicoWorkflow = New ArrayList()
                    alIdProceso = New ArrayList()
                    alIdObjetoUnicoWorkflow.Add(iIdObjetoUnicoWorkFlow)
                    alIdProceso.Add(iIdProceso)

                    ' Only process id 21 is acted on; rows for every other process are read and
                    ' left unchanged.
                    Select Case iIdProceso
                        Case 21
                            ' Sets procesar to Procesables on this object's open row for that
                            ' process, with the admin workflow user as audit value, then calls
                            ' BorrarEstado with the process id passed as the state value.
                            dwAWF.ActualizaDocsEnWorkFlow(alIdObjetoUnicoWorkflow, alIdProceso, Constantes.ProcesamientoWorkflow.Procesables, USUARIO_ADMIN_WORKFLOW)
                            Utilidad.BorrarEstado(Nothing, iIdObjetoUnicoWorkFlow, CType(iIdProceso, RegistroDocumental.Constantes.EstadosDocumento))
                            LogServer.SaveEventInLogFile("Reinsertado en Esperando a Tramitar " & iIdObjetoUnicoWorkFlow.ToString())
                        Case Else

                    End Select
                Next

                ' The wait sits inside the Try, so a failed pass skips it and the next pass
                ' starts at once.
                SyncLock GetType(AdminWorflowEngine)
                    ' Rechecking the flag under the lock matters because a pulse sent before this
                    ' lock is taken is lost; without the check the thread would sleep a whole
                    ' interval after FinalizaHilo.
                    If Not bEndTestingThread Then Monitor.Wait(GetType(AdminWorflowEngine), m_iTiempoRefrescoHilo)
                End SyncLock

            Catch ex As Exception

                Server.LogServer.SaveErrorInLogFile(ex)

            Finally
                dwAWF = Nothing
                alIdObjetoUnicoWorkflow = Nothing
                alIdProceso = Nothing
                oDocumento = Nothing
            End Try

        End While

    End Sub

End Class
