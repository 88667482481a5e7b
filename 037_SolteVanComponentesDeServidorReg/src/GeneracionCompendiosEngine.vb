' Builds cached document structures on disk in a low-priority background loop and prunes old cache
' folders. Each pass reads its settings and asks which folders to cache. It builds any folder
' whose PDF is missing under DirectoryCache and deletes expediente folders past a configured age
' in days. It then waits IntervaloCacheado minutes on a monitor lock held on the class type.
' ArrancarGeneracionCompendios starts the loop; EndThread sets the shared flag and pulses the same
' lock, which ends the wait early.
Imports SolteVan.ComponentesDeServidor.DatabaseServer
Imports SolteVan.ComponentesDeServidor.Utils
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports System.IO

Public Class GeneracionCompendiosEngine

  ' Control del fin de los hilos.
  Private Shared bEndTestingThread As Boolean = False

  Public Shared Function ArrancarGeneracionCompendios()
    Try
      '' Inicializa el Thread de testeo
      Dim oThread As New Threading.Thread(AddressOf TestingThread)
      oThread.IsBackground = True
      oThread.Priority = Threading.ThreadPriority.Lowest
      oThread.Start()
    Catch ex As Exception
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException()
    End Try
  End Function

  ''' <summary>
  ''' The flag is set before the lock is taken. The loop therefore either sees the flag when it
  ''' checks under the lock, or is already waiting and is woken by the pulse.
  ''' </summary>
  Public Shared Sub EndThread()
    Try
      ' Establecer bandera para que el thread finalice en el lugar adecuado
      bEndTestingThread = True

      ' Si el thread está en modo wait-for-empty-queue, despertarlo
      SyncLock GetType(GeneracionCompendiosEngine)
        Threading.Monitor.PulseAll(GetType(GeneracionCompendiosEngine))
      End SyncLock
    Catch ex As Exception
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException()
    End Try
  End Sub

  ''' <summary>
  ''' Recorre las estructuras documentales a buscar para cachearlas
  ''' </summary>
  ''' <remarks></remarks>
  Private Shared Sub TestingThread()

    Dim oAccesoDatos As DataSet
    Dim oEstructuraDocumental As EstructuraDocumental
    Dim oEstructuras As DataSet
    Dim sFilePath, sAlfresco_Ruta As String
    Dim dRow As DataRow
    Dim sIdExpediente, sIdDocumento As String
    Dim iTiempoRefresco As Integer
    Dim sRutaBaseEstructuraDocumental As String
    Dim sRutaBase As String
    Dim iAntiguedad As Integer
    Dim iTiempoBorrado As Integer
    Dim sEntidadesCachear As String
    Dim DirBase As DirectoryInfo
    Dim DirEntrega As DirectoryInfo
    Dim sw As New Generic.ServiceComponents.Stopwatch
    Dim sw2 As New Generic.ServiceComponents.Stopwatch

    ' The flag is read at the start of each pass and before the wait, so a stop request waits for
    ' the current pass to finish; its pulse ends the wait.
    While Not bEndTestingThread

      oEstructuras = New DataSet()

      Try
        ' IntervaloCacheado is in minutes. The wait below turns 15 into 900000 ms.
        iTiempoRefresco = ConfigurationSettings.AppSettings("IntervaloCacheado")
        LogServer.SaveEventInLogFile("Inicio de Cacheado de estructuras doctales realizado a las: " & System.DateTime.Now.ToString)
        LogClient.SaveEventInRemoteLogFile("Inicio de Cacheado de estructuras doctales realizado a las: " & System.DateTime.Now.ToString)
        oEstructuraDocumental = New EstructuraDocumental
        sRutaBaseEstructuraDocumental = oEstructuraDocumental.DameRutaBaseEstructuraDocumental()
        sRutaBase = oEstructuraDocumental.DameRutaBaseCacheadoEstructuras
        iAntiguedad = ConfigurationSettings.AppSettings.Get("AntiguedadDiasCacheado")
        sEntidadesCachear = ConfigurationSettings.AppSettings.Get("EntidadesCacheado")

        sw2.Start()
        sw.Start()

        oEstructuras = oEstructuraDocumental.DameCarpetasACachear(sEntidadesCachear, iAntiguedad)
        sw.Stop("Query de Carpetas a Cachear " & oEstructuras.Tables(0).Rows.Count)

        If oEstructuras.Tables("EstructurasACachear").Rows.Count > 0 Then

          For Each dRow In oEstructuras.Tables("EstructurasACachear").Rows
					sIdDocumento = dRow("Id_Documento")

            sIdExpediente = dRow("Expediente_Codigo")
            sAlfresco_Ruta = dRow("Ruta")

            ' For expediente E1, document 7 and route R, the folder is <cache>\E1\7\R and the file
            ' checked below is <cache>\E1\7\R\R.pdf.
            sFilePath = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache") & "\" & sIdExpediente & "\" & sIdDocumento & "\" & sAlfresco_Ruta

            If Not File.Exists(sFilePath & "\" & sAlfresco_Ruta & ".pdf") Then
              LogServer.SaveEventInLogFile("Cacheando:  " & sFilePath & "\" & sAlfresco_Ruta & ".pdf")

              Dim expediente As New Expediente
              Try
                ' Any failure in this title check is swallowed, and caching still goes ahead.
                oEstructuraDocumental.CompruebaTituloRutasEstructuras(Nothing, expediente.GetIdExpedienteCodigo(sIdExpediente), sIdDocumento)

              Catch ex As Exception
                ' NO MOLESTAR

              Finally
                expediente = Nothing

              End Try

              Try
                ' A row that fails is logged with its folder, and the loop moves on to the next
                ' row.
                oEstructuraDocumental.CreaEstructuraCacheada(sIdExpediente, sIdDocumento, sAlfresco_Ruta)
              Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, "La entrega " & sFilePath & " no se ha podido cachear")
              Finally
              End Try

            End If

          Next

        End If
        LogServer.SaveEventInLogFile("Fin Cacheado de estructuras doctales realizado a las: " & System.DateTime.Now.ToString)
        LogClient.SaveEventInRemoteLogFile("Cacheado de estructuras doctales realizado a las: " & System.DateTime.Now.ToString)
        DirBase = New DirectoryInfo(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache"))

			' Only the first level under DirectoryCache is checked, and Delete(True) removes each
			' expired folder with everything inside it. With IntervaloDiasBorrado at 30, a folder
			' created 40 days ago expired 10 days ago and is deleted.
			For Each DirEntrega In DirBase.GetDirectories

				iTiempoBorrado = ConfigurationSettings.AppSettings.Get("IntervaloDiasBorrado")
				If DirEntrega.CreationTime.AddDays(ConfigurationSettings.AppSettings.Get("IntervaloDiasBorrado")) < Now Then
					DirEntrega.Delete(True)
				End If
			Next

		Catch ex As LogSavedException

      Catch ex As Exception
        ' A LogSavedException is already logged and is dropped above; any other error is logged
        ' here. Either way the pass ends and the wait below still runs.
        LogServer.SaveErrorInLogFile(ex)
      Finally
        If Not oAccesoDatos Is Nothing Then
          oAccesoDatos.Dispose()
          oAccesoDatos = Nothing
        End If
      End Try
      SyncLock GetType(GeneracionCompendiosEngine)
        ' Monitor.Wait releases the lock while waiting, so EndThread can take it to pulse.
        ' Checking the flag under the same lock keeps a stop request from slipping in between the
        ' check and the wait.
        If Not bEndTestingThread Then Threading.Monitor.Wait(GetType(GeneracionCompendiosEngine), 1000 * iTiempoRefresco * 60)
      End SyncLock
    End While
  End Sub

End Class
