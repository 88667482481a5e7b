' Runs a background loop that first asks a Navision object for unvalidated effects and validates
' each one by expediente and document id. It then loads the documents pending withdrawal from
' DBCentral and passes the lowest-numbered document of each expediente to ConceptosEconomicos. The
' shared constructor fixes the pause between passes, ArrancaReqDocEcoSatisfechosEngine starts the
' loop, and FinalizaHilo sets the shared stop flag and pulses the class's Type object, which the
' loop waits on. A failure on one row is logged and that row is skipped.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log.Server
Imports System.Data
Imports Generic.Databases


Public Class ReqDocEcoSatisfechosEngine

    'Variables
    Private Shared bEndTestingThread As Boolean = False
    ''' <summary>
    ''' Pause between passes in milliseconds: the configured value is read as seconds and multiplied
    ''' by 1000, so a setting of 30 gives 30000.
    ''' </summary>
    Private Shared m_iTiempoRefrescoHilo As Integer

    Const USUARIO_TEST As String = "sa"

    Shared Sub New()
        Try
            m_iTiempoRefrescoHilo = 1000 * CInt(ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloDocReqEcoSatisfechosEngine"))
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it passes through unchanged; any
            ' other error is logged once here and replaced by LogSavedException.
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Each call starts another thread running TestingThread; being a background thread, it does
    ''' not keep the process alive on its own.
    ''' </summary>
    Public Shared Function ArrancaReqDocEcoSatisfechosEngine()
        Dim oThread As Thread

        Try

            oThread = New Thread(AddressOf TestingThread)
            oThread.IsBackground = True
            oThread.Start()

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    Public Shared Sub FinalizaHilo()

        Try
            bEndTestingThread = True
            ' Monitor.PulseAll only works while holding the lock on the same object the loop waits
            ' on, so the pulse sits inside the SyncLock on this Type.
            SyncLock GetType(ReqDocEcoSatisfechosEngine)
                System.Threading.Monitor.PulseAll(GetType(ReqDocEcoSatisfechosEngine))
            End SyncLock
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    Private Shared Sub TestingThread()

        ' The stop flag is read here and before each wait, so FinalizaHilo takes effect once the
        ' current pass has finished; its pulse ends the wait.
        Do While (bEndTestingThread <> True)
            Try

                Try
                    Dim oNav As Navision = New Navision
                    Dim dt As DataTable
                    Dim dtEfectos As DataTable = oNav.DameEfectosSinValidar
                    Dim lig As Integer
                    Dim co As ConceptosEconomicos

                    For lig = 0 To dtEfectos.Rows.Count - 1
                        Try

                            oNav.Validacion(dtEfectos.Rows.Item(lig)("Id Expediente"), dtEfectos.Rows.Item(lig)("Id Documento"))

                        Catch ex As Exception
                            Generic.Log.Server.LogServer.SaveErrorInLogFile("Error Validation")
                        End Try
                    Next

                    Dim dSet As New DataSet()
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosTramitadosyCertificadosPendientesdeRetirar, dSet, "DocumentoPendientesretirar")

                    dt = dSet.Tables(0)

                    lig = 0
                    co = New ConceptosEconomicos


                    For lig = 0 To dt.Rows.Count - 1
                        Try
                            ' Only the row with the smallest id_documento in its expediente is
                            ' processed: for expediente 7 with documents 12 and 15, row 12 finds
                            ' no smaller id and goes ahead, while row 15 finds 12 and waits for a
                            ' later pass.
                            If dt.Select("Id_Expediente= " & dt.Rows.Item(lig).Item("id_expediente").ToString & " AND Id_documento < " & dt.Rows.Item(lig).Item("id_documento")).GetLength(0) = 0 Then
                                co.ComprobarEsPosiblePrepararParaRetirar(dt.Rows.Item(lig).Item("id_expediente"), dt.Rows.Item(lig).Item("id_documento"), USUARIO_TEST)
                            End If
                        Catch ex As Exception
                            Generic.Log.Server.LogServer.SaveErrorInLogFile("Error Req")
                        End Try
                    Next


                    dt = Nothing
                    co = Nothing
                    oNav = Nothing

                    SyncLock GetType(ReqDocEcoSatisfechosEngine)
                        ' The flag is checked under the lock: a stop requested before the lock was
                        ' taken skips the wait, and a stop during the wait is woken by the pulse,
                        ' since Wait releases the lock until the timeout or a pulse.
                        If Not bEndTestingThread Then System.Threading.Monitor.Wait(GetType(ReqDocEcoSatisfechosEngine), m_iTiempoRefrescoHilo)
                    End SyncLock
                Catch ex As Exception
                    ' The loop waits on failure as well, so a repeating error does not spin the
                    ' loop.
                    SyncLock GetType(ReqDocEcoSatisfechosEngine)
                        If Not bEndTestingThread Then System.Threading.Monitor.Wait(GetType(ReqDocEcoSatisfechosEngine), m_iTiempoRefrescoHilo)
                    End SyncLock
                    ' Logging happens only after the pause, so the error is written once the wait
                    ' ends.
                    Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

                End Try

            Finally

            End Try
        Loop

    End Sub

End Class
