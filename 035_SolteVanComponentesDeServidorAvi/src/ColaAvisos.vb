' Runs two background loops whose settings come from app configuration read in static
' constructors. AvisosRecordatorioEngine, on weekdays, asks GestorAvisos to turn series A notices
' into series B, and B into C, over date windows sized by two configured day limits, then sleeps a
' configured number of hours. ColaAvisos repeatedly reloads pending notices from the central
' database, sends each one not on hold, and confirms automatic ones after a successful send, then
' waits a configured number of seconds. Only the queue loop has a stop method that can cut its
' wait short. Both constructors log unexpected errors and rethrow LogSavedException, so a bad
' setting makes type initialization fail.
Imports System.Configuration
Imports System.Threading
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Public Class AvisosRecordatorioEngine

	''' <summary>
	''' Checked once per pass, so clearing it ends the loop only after the current hours-long
	''' Thread.Sleep finishes.
	''' </summary>
	Public Shared ProcesarAvisosRecordatorios As Boolean = True
	Private Shared m_iMilliSecondsToSleep As Integer
	Private Shared m_sUsuarioDelSistemaParaAuditoria As String
	Private Shared m_iDiasPlazoPrimero As Integer
	Private Shared m_iDiasPlazoSegundo As Integer

	Private Const KEY_TIEMPO_ESPERA_HILO_AVISOS_RECORDATORIOS As String = "TiempoEsperaHiloAvisosRecordatorios"
	Private Const KEY_USUARIO_SISTEMA As String = "NombreUsuarioQueRegistraCuandoElSistemaMandaAvisos"

	Private Const CONCEPTO_MAXIMO_PAGAR_VISADO As Integer = 4

	Shared Sub New()
		Try
			m_iMilliSecondsToSleep = CInt(ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AVISOS_RECORDATORIOS))
			' The setting is in hours, so 2 becomes 7,200,000 ms; values above about 596 hours
			' overflow Integer.
			m_iMilliSecondsToSleep *= (60 * 60 * 1000)

			m_sUsuarioDelSistemaParaAuditoria = ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA)

			' CDbl first lets decimal text through, and CInt then rounds, so "7.5" becomes 8.
			m_iDiasPlazoPrimero = CInt(CDbl(ConfigurationSettings.AppSettings.Item("PlazoDiasPagosAvisosDevengo_Primero")))
			m_iDiasPlazoSegundo = CInt(CDbl(ConfigurationSettings.AppSettings.Item("PlazoDiasPagosAvisosDevengo_Segundo")))

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Public Shared Sub ArrancaHiloAvisosRecordatorios()
		Try
			Dim hiloPeticionesAlta As New Thread(New ThreadStart(AddressOf GenerarAvisosRecordatorios))
			hiloPeticionesAlta.Name = "Hilo de envio de segundos avisos"
			' A background thread does not keep the process alive at shutdown.
			hiloPeticionesAlta.IsBackground = True
			hiloPeticionesAlta.Start()
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Private Shared Sub GenerarAvisosRecordatorios()
		While ProcesarAvisosRecordatorios

			Dim gestorAvisos As GestorAvisos

			Try
				gestorAvisos = New GestorAvisos
				Dim iNumAvisosGenerados As Integer

				' Weekend passes generate nothing but still sleep the full interval.
				If Now.DayOfWeek <> DayOfWeek.Saturday And Now.DayOfWeek <> DayOfWeek.Sunday Then

					' With a first limit of 7, the window runs from midnight eight days ago to
					' midnight today, because ToShortDateString drops the time before CDate
					' rebuilds it.
					iNumAvisosGenerados = gestorAvisos.GenerarSerieConsecutivaAvisosEncargantes(Constantes.ETipoSerie.SerieA, Constantes.ETipoSerie.SerieB, CDate(Now.AddDays(-m_iDiasPlazoPrimero - 1).ToShortDateString), CDate(Now.ToShortDateString), m_iDiasPlazoPrimero, Constantes.ETipoCanal.Internet, Constantes.ETipoFormatoAviso.HTML, 10, -1, ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA))

					iNumAvisosGenerados = gestorAvisos.GenerarSerieConsecutivaAvisosEncargantes(Constantes.ETipoSerie.SerieB, Constantes.ETipoSerie.SerieC, CDate(Now.AddDays(-m_iDiasPlazoSegundo - 1).ToShortDateString), CDate(Now.ToShortDateString), m_iDiasPlazoSegundo, Constantes.ETipoCanal.Internet, Constantes.ETipoFormatoAviso.HTML, 11, -1, ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA))

				End If

				' Every branch sleeps, so a failing pass never turns into a busy loop;
				' BusinessException is swallowed without logging.
				Thread.Sleep(m_iMilliSecondsToSleep)
			Catch ex As BusinessException
				Thread.Sleep(m_iMilliSecondsToSleep)
			Catch ex As Exception
				Thread.Sleep(m_iMilliSecondsToSleep)
				LogServer.SaveErrorInLogFile(ex)
			Finally
				gestorAvisos = Nothing
			End Try
		End While
	End Sub

End Class

Public Class ColaAvisos

	Public Shared ProcesadoDeCola As Boolean = True
	Private Shared m_iMilliSecondsToSleep As Integer
	Private Shared m_sUsuarioDelSistemaParaAuditoria As String

	Private Const KEY_TIEMPO_ESPERA_PROCESO_COLA_AVISOS As String = "TiempoEsperaHiloAvisos"
	Private Const KEY_USUARIO_SISTEMA As String = "NombreUsuarioQueRegistraCuandoElSistemaMandaAvisos"

	Shared Sub New()
		Try
			m_iMilliSecondsToSleep = CInt(ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_PROCESO_COLA_AVISOS))
			' The setting is in seconds, so 30 becomes 30,000 ms.
			m_iMilliSecondsToSleep *= (1000)
			m_sUsuarioDelSistemaParaAuditoria = ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Public Shared Sub ArrancaHiloProcesadorDeCola()
		Try
			Dim hiloPeticionesAlta As New Thread(New ThreadStart(AddressOf ProcesarCola))
			hiloPeticionesAlta.Name = "Hilo de envio de avisos"
			hiloPeticionesAlta.IsBackground = True
			hiloPeticionesAlta.Start()
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Private Shared Sub ProcesarCola()
		While ProcesadoDeCola
			Try
				Dim dsAvisosPendientes As DataSet = New DataSet
				' The query runs on every pass, so notices not sent or not confirmed before are
				' tried again.
				Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectAvisosPendientes(), dsAvisosPendientes, "Avisos")
				Dim aviso As Aviso
				For Each dr As DataRow In dsAvisosPendientes.Tables("Avisos").Rows
					aviso = New Aviso(dr, m_sUsuarioDelSistemaParaAuditoria)
					' Notices on hold are skipped, and non-automatic ones stay unconfirmed even
					' after a successful send.
					If aviso.EnEspera = False Then
						If aviso.EnviarAviso() Then
							If aviso.EsDeEnvioAutomatico Then
								aviso.Confirmar()
							End If
						End If
					End If
				Next
				' Monitor.Wait must run while holding the lock. Checking the flag under that same
				' lock means a stop request either is seen here or pulses after the wait begins.
				SyncLock GetType(ColaAvisos)
					If ProcesadoDeCola Then Monitor.Wait(GetType(ColaAvisos), m_iMilliSecondsToSleep)
				End SyncLock
			Catch ex As Exception
				' After an error the loop waits the same interval before logging, keeping the
				' retry rate unchanged.
				SyncLock GetType(ColaAvisos)
					If ProcesadoDeCola Then Monitor.Wait(GetType(ColaAvisos), m_iMilliSecondsToSleep)
				End SyncLock
				LogServer.SaveErrorInLogFile(ex)
			End Try
		End While
	End Sub

	Public Shared Sub FinalizaHilo()
		Try
			' The loop reads this flag between passes; the pulse ends the current wait.
			ProcesadoDeCola = False
			SyncLock GetType(ColaAvisos)
				' Wakes the loop from its timed wait so it rechecks the cleared flag and exits
				' without waiting out the interval.
				Threading.Monitor.PulseAll(GetType(ColaAvisos))
			End SyncLock
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

End Class
