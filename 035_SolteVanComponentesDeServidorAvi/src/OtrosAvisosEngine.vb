' Runs the server's periodic notice and synchronisation jobs, each as an endless background-thread
' loop that queries pending work, handles each row and then sleeps. The shared constructor loads
' every interval from application settings as seconds and stores it as milliseconds, so any use of
' the class depends on it having succeeded. The two document-in-progress loops keep a date cut-off
' in server configuration values 1 and 2, reading it at the start of each pass and advancing it
' row by row. The other loops mark rows as notified, store the id of the notice they created, or
' call an external web service, some only within night-hour windows. Per-row errors are caught so
' one bad row does not stop a pass, and a failed pass still sleeps before the next try.
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Imports SolteVan.ComponentesDeServidor.Avisos.Constantes
Imports SolteVan.ComponentesDeServidor.Avisos.TortafenWSConsultas
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.GestionEconomica

''' <summary>
''' Genera avisos generales
''' </summary>
Public Class OtrosAvisosEngine

#Region "Atributos privados"
	'Tiempo de espera en milisegundos entre tiempos de chequeo
	Private Shared m_iMilliSecondsToSleepDigital As Integer
	Private Shared m_iMilliSecondsToSleepFisico As Integer
	''' <summary>
	''' Recorded as the acting user on every notice, configuration update and notified mark written
	''' by these loops.
	''' </summary>
	Private Shared m_sUsuarioDelSistemaParaAuditoria As String
	Private Const KEY_TIEMPO_ESPERA_HILO_OTROS_AVISOS_DIGITAL As String = "TiempoEsperaHiloOtrosAvisosDigital"
	Private Const KEY_TIEMPO_ESPERA_HILO_OTROS_AVISOS_FISICO As String = "TiempoEsperaHiloOtrosAvisosFisico"
	Private Shared m_iMilliSecondsToSleepDescargasAdministracion As Integer
	Private Shared m_iMilliSecondsToSleepDiligenciaConforme As Integer
	Private Shared m_iMilliSecondsToSleepMailChimp As Integer
	Private Shared m_iMilliSecondsToSleepFormacion As Integer
	Private Shared m_iMilliSecondsToSleepAgenda As Integer
	Private Const KEY_TIEMPO_ESPERA_HILO_AVISOS_DOCUMENTOS_DESCARGADOS_ADMINISTRACION As String = "TiempoEsperaHiloAvisosColegiadosDocumentosDescargasAdministracion"
	Private Const KEY_TIEMPO_ESPERA_HILO_AVISOS_DILIGENCIA_CONFORME As String = "TiempoEsperaHiloAvisosDiligenciaConforme"
	Private Const KEY_TIEMPO_ESPERA_HILO_AVISOS_MAILCHIMP As String = "TiempoEsperaHiloAvisosMailChimp"
	Private Const KEY_TIEMPO_ESPERA_HILO_AVISOS_FORMACION As String = "TiempoEsperaHiloAvisosFormacion"
	Private Const KEY_TIEMPO_ESPERA_HILO_AGENDA As String = "TiempoEsperaHiloAgenda"
	''' <summary>
	''' Template type for the notice sent when the administration downloads a member's document;
	''' only the download loop uses it.
	''' </summary>
	Private Const ID_TIPO_PLANTILLA_AVISO_COLEGIADO_DOCUMENTO_DESCARGADO_ADMINISTRACION As Byte = 33
	Private Const KEY_USUARIO_SISTEMA As String = "NombreUsuarioQueRegistraCuandoElSistemaMandaAvisos"
	''' <summary>
	''' This flag keeps the digital, physical, download and diligence loops running, and the
	''' MailChimp flag also drives the agenda loop; no code in this class clears them, so the loops
	''' run for the life of the process.
	''' </summary>
	Private Shared m_bProcesarOtrosAvisos As Boolean = True
	Private Shared m_bProcesarOtrosAvisosMailchimp As Boolean = True
	Private Shared m_bProcesarOtrosAvisosFormacion As Boolean = True

	' Valores de Configuracion.Fecha de ultima generación. Fechas de corte del proceso de avisos.
	Private Const ID_CLAVE_FECHA_ULTIMA_GENERACION_AVISO_DOCUMENTO_ENTRAMITE_DIGITAL As Byte = 1
	''' <summary>
	''' The digital and physical loops pass the literal keys 1 and 2, which match these two values.
	''' </summary>
	Private Const ID_CLAVE_FECHA_ULTIMA_GENERACION_AVISO_DOCUMENTO_ENTRAMITE_FISICO As Byte = 2
	''' <summary>
	''' Template type for documents in progress, shared by the digital and physical loops.
	''' </summary>
	Private Const ID_TIPO_PLANTILLA_AVISO_DOCUMENTO_ENTRAMITE As Byte = 31
	''' <summary>
	''' Only the conforme template is used in this class, where it is passed as both template
	''' arguments to GeneraAvisoCanal.
	''' </summary>
	Public Const ID_PLANTILLA_AVISO_DILIGENCIA As Integer = 34
	Public Const ID_PLANTILLA_AVISO_DILIGENCIA_CONFORME As Integer = 35

#End Region

	''' <summary>
	''' Constructor global
	''' </summary>
	Shared Sub New()

		Try

			' Each setting is read as whole seconds and multiplied by 1000; a missing or
			' non-numeric value makes CInt fail, and a value above 2,147,483 seconds overflows the
			' Integer product.
			m_iMilliSecondsToSleepDigital = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_OTROS_AVISOS_DIGITAL))
			m_iMilliSecondsToSleepFisico = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_OTROS_AVISOS_FISICO))
			m_iMilliSecondsToSleepDescargasAdministracion = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AVISOS_DOCUMENTOS_DESCARGADOS_ADMINISTRACION))
			m_iMilliSecondsToSleepDiligenciaConforme = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AVISOS_DILIGENCIA_CONFORME))
			' The audit user is stored as read, with no conversion, so a missing key leaves it
			' Nothing without raising an error.
			m_sUsuarioDelSistemaParaAuditoria = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA)
			m_iMilliSecondsToSleepMailChimp = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AVISOS_MAILCHIMP))
			m_iMilliSecondsToSleepFormacion = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AVISOS_FORMACION))
			m_iMilliSecondsToSleepAgenda = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO_AGENDA))
		Catch ex As LogSavedException
			' Rethrown unchanged because this exception type means the error has already been
			' logged.
			Throw ex
		Catch ex As Exception
			' Logging here and throwing LogSavedException makes the type initializer fail, so
			' every later use of the class raises TypeInitializationException.
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Arranca el hilo que procesa los distintos avisos del servicio.
	''' </summary>
	Public Shared Sub ArrancaHiloOtrosAvisosDigital()

		Dim thread As Threading.Thread
		Try
			' A background thread lets the process exit while this endless loop is still running.
			thread = New Threading.Thread(AddressOf GenerarOtrosAvisosDigital)
			thread.Name = "Hilo de envio de otros avisos"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Arranca el hilo que procesa los distintos avisos del servicio.
	''' </summary>
	Public Shared Sub ArrancaHiloOtrosAvisosFisico()

		Dim thread As Threading.Thread
		Try
			' Same as the digital starter except for the loop it runs; both threads get the same
			' name.
			thread = New Threading.Thread(AddressOf GenerarOtrosAvisosFisico)
			thread.Name = "Hilo de envio de otros avisos"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Arranca el hilo que procesa los avisos a colegiados de documentos descargados por la administracion.
	''' </summary>
	Public Shared Sub ArrancaHiloAvisosColegiadosDocumentosDescargaAdministracion()

		Dim thread As Threading.Thread
		Try
			thread = New Threading.Thread(AddressOf GenerarAvisosColegiadosDocumentosDescargaAdministracion)
			thread.Name = "Hilo de envio de avisos a colegiados con documentos descargados por la administracion"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Arranca el hilo que procesa los avisos a colegios de arquitectos tecnicos de diligencias pendientes de visado.
	''' </summary>
	Public Shared Sub ArrancaHiloAvisosDiligenciaConforme()

		Dim thread As Threading.Thread
		Try
			thread = New Threading.Thread(AddressOf GenerarAvisosDiligenciaConforme)
			thread.Name = "Hilo de envio de avisos a colegios de arquitectos tecnicos"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' arranca el hilo des enéro de avisos de sincronización de mailchimp
	''' </summary>
	Public Shared Sub ArrancaHiloAvisosMailChimp()

		Dim thread As Threading.Thread
		Try
			thread = New Threading.Thread(AddressOf GenerarAvisosMailChimp)
			thread.Name = "Hilo de envio de avisos mailchimp"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Arranca el hilo que lanza las sincronizaciones de carpetas de agenda
	''' </summary>
	Public Shared Sub ArrancaHiloAgenda()

		Dim thread As Threading.Thread
		Try
			thread = New Threading.Thread(AddressOf GenerarAgenda)
			thread.Name = "Hilo de agenda"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Arranca el hilo que lanza el proceso de avisos de recordatorios de formación, en horario nocturno.
	''' </summary>
	Public Shared Sub ArrancaHiloAvisosFormacion()

		Dim thread As Threading.Thread
		Try
			thread = New Threading.Thread(AddressOf GenerarAvisosFormacion)
			thread.Name = "Hilo de envio de avisos formacion"
			thread.IsBackground = True
			thread.Start()

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Genera los distintos avisos del servicio, con canal digital.
	''' </summary>
	Private Shared Sub GenerarOtrosAvisosDigital()

		Dim gestorAvisos As GestorAvisos
		Dim ds As New DataSet
		Dim viRowColegiadoDocumento As DataRow
		Dim oAviso As Aviso
		Dim iColegiadoRec As Integer
		Dim iCodAyuntamiento As Byte
		Dim iNumCol As Integer
		Dim iIdExpedienteAnterior As Integer
		Dim iIdColegiadoAnterior As Integer
		Dim documento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim strFechaUltimoAviso As String
		Dim strFechaFinUltimoAviso As String
		Dim estructuraD As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

		Dim arquitecto As Arquitecto

		' Each pass builds fresh helper objects and rereads the cut-off that the previous pass
		' wrote.
		While m_bProcesarOtrosAvisos
			gestorAvisos = New GestorAvisos
			arquitecto = New Arquitecto
			documento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			' Read before the Try, so a conversion error here is not caught by the loop's handler.
			iCodAyuntamiento = CByte(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"))
			' Start of the window: the cut-off left by the last handled row, held as text in
			' server configuration value 1.
			strFechaUltimoAviso = ComponentesDeServidor.Utilidades.DameValorConfiguracionServidor(1)
			' End of the window is the current time as the culture's short date plus zero-padded
			' hh:mm:ss, so a run at 9:05:07 ends in "09:05:07".
			strFechaFinUltimoAviso = Now.ToShortDateString + " " + Now.Hour.ToString("00") + ":" + Now.Minute.ToString("00") + ":" + Now.Second.ToString("00")
			' Zero clears the memory of the previous pair, so the first row produces a notice
			' unless both its ids are zero.
			iIdExpedienteAnterior = 0
			iIdColegiadoAnterior = 0
			Try
				' Passing True here, and False in the physical loop, is the only difference
				' between the two queries; both ask for documents in Registrado state within the
				' window.
				ds = documento.DameColegiadosExpedientesDeDocumentosEnEstadoParaAvisoRegistro(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Registrado, True, strFechaUltimoAviso, strFechaFinUltimoAviso)
				For Each viRowColegiadoDocumento In ds.Tables(0).Rows
					' Only adjacent rows are compared, so each run of adjacent rows with the same
					' pair gets a single notice; rows (E1,C1),(E1,C1),(E2,C1) build two notices
					' and advance the cut-off three times. Or means a new member on the same file
					' also counts as a new pair.
					If (iIdExpedienteAnterior <> viRowColegiadoDocumento("id_expediente")) Or (iIdColegiadoAnterior <> viRowColegiadoDocumento("id_colegiado")) Then
						Try
							' Built with the member's entity id, template type 31 and the window
							' bounds as parameters; the object is not used afterwards, so its
							' whole effect comes from the constructor.
							oAviso = New Aviso(ETipoSerie.ExpedienteDocumentosEnTramite, ETipoCanal.EPV, ETipoFormatoAviso.HTML, arquitecto.GetIdEntidadFromIdColegiado(viRowColegiadoDocumento("id_colegiado")), m_sUsuarioDelSistemaParaAuditoria, viRowColegiadoDocumento("id_objeto_unico_Avisable"), ETipoObjetoAvisable.ColegiadoNumColegio, ID_TIPO_PLANTILLA_AVISO_DOCUMENTO_ENTRAMITE, False, "", New Number(Nothing), New Object() {strFechaUltimoAviso, strFechaFinUltimoAviso})
							' Advances the cut-off to this row's date, with milliseconds appended
							' because the default date text omits them; writing it per row means a
							' later failure restarts after the last handled row.
							ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 1, m_sUsuarioDelSistemaParaAuditoria)
							LogServer.SaveEventInLogFile("Expediente " & viRowColegiadoDocumento("id_expediente") & " Fecha Ultima generacion inicial" & strFechaUltimoAviso & " Fecha Ultima generacion final" & viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond)
						Catch ex As BusinessException
							' A BusinessException still advances the cut-off, so this row is not
							' picked up again on the next pass.
							ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 1, m_sUsuarioDelSistemaParaAuditoria)
							LogServer.SaveEventInLogFile("Expediente " & viRowColegiadoDocumento("id_expediente") & " Fecha Ultima generacion inicial" & strFechaUltimoAviso & " Fecha Ultima generacion final" & viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond)
						Catch ex1 As LogSavedException
						Catch ex2 As Exception
							' Other errors are logged and leave the cut-off where the previous row
							' put it, although a later row in the same pass can still move it past
							' this one.
							LogServer.SaveErrorInLogFile(ex2, "Error en Hilo aviso documento en tramite")
						End Try
					Else
						' A repeat of the same pair only advances the cut-off.
						ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 1, m_sUsuarioDelSistemaParaAuditoria)
					End If
					iIdExpedienteAnterior = viRowColegiadoDocumento("id_expediente")
					iIdColegiadoAnterior = viRowColegiadoDocumento("id_colegiado")
				Next

				' Sleeps the configured interval after a full pass; the Catch sleeps as well, so a
				' failing query is retried at the same pace.
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDigital)
			Catch ex As Exception
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDigital)
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo aviso documento en tramite")
			Finally
				' Releases the per-pass helpers; the top of the next pass makes new ones.
				gestorAvisos = Nothing
				documento = Nothing
				arquitecto = Nothing
			End Try
		End While
	End Sub

	''' <summary>
	''' Genera los distintos avisos del servicio, con canal físico.
	''' </summary>
	Private Shared Sub GenerarOtrosAvisosFisico()

		Dim gestorAvisos As GestorAvisos
		Dim ds As New DataSet
		Dim viRowColegiadoDocumento As DataRow
		Dim oAviso As Aviso
		Dim iColegiadoRec As Integer
		Dim iCodAyuntamiento As Integer
		Dim iNumCol As Integer
		Dim iIdExpedienteAnterior As Integer
		Dim iIdColegiadoAnterior As Integer
		Dim documento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim strFechaUltimoAviso As String
		Dim strFechaFinUltimoAviso As String
		Dim estructuraD As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
		Dim arquitecto As Arquitecto

		While m_bProcesarOtrosAvisos
			gestorAvisos = New GestorAvisos
			arquitecto = New Arquitecto
			documento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			' Physical counterpart of the digital loop: its cut-off lives in server configuration
			' value 2 and its query flag is False, and unlike the digital loop it writes no event
			' log entry per notice.
			strFechaUltimoAviso = ComponentesDeServidor.Utilidades.DameValorConfiguracionServidor(2)
			strFechaFinUltimoAviso = Now.ToShortDateString + " " + Now.Hour.ToString("00") + ":" + Now.Minute.ToString("00") + ":" + Now.Second.ToString("00")
			iIdExpedienteAnterior = 0
			iIdColegiadoAnterior = 0
			Try
				ds = documento.DameColegiadosExpedientesDeDocumentosEnEstadoParaAvisoRegistro(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Registrado, False, strFechaUltimoAviso, strFechaFinUltimoAviso)
				For Each viRowColegiadoDocumento In ds.Tables(0).Rows
					If (iIdExpedienteAnterior <> viRowColegiadoDocumento("id_expediente")) Or (iIdColegiadoAnterior <> viRowColegiadoDocumento("id_colegiado")) Then
						Try
							' Same channel, format and template type as the digital loop.
							oAviso = New Aviso(ETipoSerie.ExpedienteDocumentosEnTramite, ETipoCanal.EPV, ETipoFormatoAviso.HTML, arquitecto.GetIdEntidadFromIdColegiado(viRowColegiadoDocumento("id_colegiado")), m_sUsuarioDelSistemaParaAuditoria, viRowColegiadoDocumento("id_objeto_unico_Avisable"), ETipoObjetoAvisable.ColegiadoNumColegio, ID_TIPO_PLANTILLA_AVISO_DOCUMENTO_ENTRAMITE, False, "", New Number(Nothing), New Object() {strFechaUltimoAviso, strFechaFinUltimoAviso})
							ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 2, m_sUsuarioDelSistemaParaAuditoria)
						Catch ex As BusinessException
							ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 2, m_sUsuarioDelSistemaParaAuditoria)
						Catch ex1 As LogSavedException
						Catch ex2 As Exception
							LogServer.SaveErrorInLogFile(ex2, "Error en Hilo aviso documento en tramite")
						End Try
					Else
						ComponentesDeServidor.Utilidades.ActualizaValorConfiguracionServidor(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento") & "." & CDate(viRowColegiadoDocumento("Fecha_Inicial_Ultimo_Documento")).Millisecond, 2, m_sUsuarioDelSistemaParaAuditoria)
					End If
					iIdExpedienteAnterior = viRowColegiadoDocumento("id_expediente")
					iIdColegiadoAnterior = viRowColegiadoDocumento("id_colegiado")
				Next

				Threading.Thread.Sleep(m_iMilliSecondsToSleepFisico)
			Catch ex As Exception
				Threading.Thread.Sleep(m_iMilliSecondsToSleepFisico)
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo aviso documento en tramite")
			Finally
				gestorAvisos = Nothing
				documento = Nothing
				arquitecto = Nothing
			End Try
		End While
	End Sub

	''' <summary>
	''' Genera los distintos avisos a los colegiados cuando la administración descarga sus documentos obligatorios.
	''' </summary>
	Private Shared Sub GenerarAvisosColegiadosDocumentosDescargaAdministracion()

		Dim ds As New DataSet
		Dim viDataRow As DataRow
		Dim oAviso As Aviso
		Dim estructuraDocumental As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

		While m_bProcesarOtrosAvisos
			estructuraDocumental = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
			Try
				' A Nothing result or a DataSet without tables skips straight to the sleep.
				ds = estructuraDocumental.GetColegiadosDocumentosDescargadosAdministracion()
				If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
					For Each viDataRow In ds.Tables(0).Rows
						Try
							' Addressed to the entity rather than to a member number, with the
							' description and download date as parameters for template type 33.
							oAviso = New Aviso(ETipoSerie.DocumentoDescargadoAdministracion, ETipoCanal.EPV, ETipoFormatoAviso.HTML, viDataRow("id_entidad"), m_sUsuarioDelSistemaParaAuditoria, viDataRow("id_objeto_unico_Avisable"), ETipoObjetoAvisable.Entidad, ID_TIPO_PLANTILLA_AVISO_COLEGIADO_DOCUMENTO_DESCARGADO_ADMINISTRACION, False, "", New Number(Nothing), New Object() {viDataRow("Descripcion"), viDataRow("Fecha_Descarga")})
							' Runs only after the notice object has been built; if construction
							' throws, the document is not marked for that row.
							estructuraDocumental.ActualizarNotificadoDescargaDocumento(viDataRow("id_expediente"), viDataRow("id_documento"), New Object() {m_sUsuarioDelSistemaParaAuditoria})
						Catch ex As BusinessException
						Catch ex1 As LogSavedException
						Catch ex2 As Exception
							LogServer.SaveErrorInLogFile(ex2, "Error en Hilo aviso documento descargado administración")
						End Try
					Next
				End If

				' One sleep per pass, whether or not any rows were found.
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDescargasAdministracion)
			Catch ex As Exception
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDescargasAdministracion)
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo aviso documento descargado administración")
			Finally
				estructuraDocumental = Nothing
			End Try
		End While
	End Sub

	''' <summary>
	''' Devuelve un valor indicando si se generan avisos de registro para el documento pasado para la entidad local.
	''' </summary>
	''' <remarks></remarks>
	Public Function ComprobarSiGeneraAvisosRegistro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
		Dim ds As New DataSet
		Dim icmdConsulta As IDbCommand

		Try
			ds = New DataSet
			icmdConsulta = ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
			Database.Databases("DBCentral").GetDataSetFromQuery(icmdConsulta, ds, "TiposDocumentos")
			' Only the first row is used; with no matching row, or a flag that cannot convert to
			' Boolean, the error is logged and surfaces as LogSavedException.
			Return CType(ds.Tables("TiposDocumentos").Rows(0).Item("Avisos_Registro"), Boolean)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try

	End Function
	''' <summary>
	''' Envio  de avisos de sincronización de mailing MAILCHIMP
	''' </summary>
	Private Shared Sub GenerarAvisosMailChimp()
		Dim MailChimp As TortafenWSConsultas.WebServiceServiciosExternos

		' A new web service client is created on each pass and disposed in Finally, even when the
		' sync fails.
		While m_bProcesarOtrosAvisosMailchimp
			MailChimp = New WebServiceServiciosExternos

			Try
				'Ahora nos aseguramos de que solo se dispara en horario nocturno, para respetar la pasarela
				If DateTime.Now.Hour >= 3 And DateTime.Now.Hour <= 9 Then
					LogServer.SaveEventInLogFile("Comenzando Hilo sincronizando mail chimp")
					MailChimp.SincronizarListaMailing()
					LogServer.SaveEventInLogFile("Finalizando Hilo sincronizando mail chimp")

					Threading.Thread.Sleep(m_iMilliSecondsToSleepMailChimp)
				End If
			Catch ex As Exception
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo agenda")
				Threading.Thread.Sleep(m_iMilliSecondsToSleepMailChimp)
			Finally
				' Disposal in Finally covers the success path and the error path alike.
				MailChimp.Dispose()
				MailChimp = Nothing
			End Try
		End While
	End Sub

	''' <summary>
	''' Sincronzacion de agenda
	''' </summary>
	Private Shared Sub GenerarAgenda()
		Dim agenda As TortafenWSConsultas.WebServiceServiciosExternos
		Dim strIDCarpetaAgenda As String = ""

		' Runs under the MailChimp loop's flag but has no hour window, so it syncs every
		' configured interval around the clock.
		While m_bProcesarOtrosAvisosMailchimp
			agenda = New WebServiceServiciosExternos

			Try
				' Reset so each sync call receives an empty folder id.
				strIDCarpetaAgenda = ""
				LogServer.SaveEventInLogFile("Comenzando Hilo agenda")
				agenda.SincronizarCalendarios(strIDCarpetaAgenda)
				LogServer.SaveEventInLogFile("Finalizando Hilo agenda")

				Threading.Thread.Sleep(m_iMilliSecondsToSleepAgenda)
			Catch ex As Exception
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo sincronizando agenda")
				strIDCarpetaAgenda = ""
				Threading.Thread.Sleep(m_iMilliSecondsToSleepAgenda)
			Finally
				agenda.Dispose()
				agenda = Nothing
			End Try
		End While
	End Sub

	''' <summary>
	''' Envio  de avisos de formación
	''' </summary>
	Private Shared Sub GenerarAvisosFormacion()
		Dim MCFormacion As TortafenWSConsultas.WebServiceServiciosExternos

		'Control del hilo.
		While m_bProcesarOtrosAvisosFormacion
			MCFormacion = New WebServiceServiciosExternos
			Try

				'Ahora nos aseguramos de que solo se dispara en horario nocturno, para respetar la pasarela de envio de mail.
				If DateTime.Now.Hour >= 1 And DateTime.Now.Hour <= 4 Then
					LogServer.SaveEventInLogFile("Comenzando Hilo avisos formacion")
					MCFormacion.LanzarAvisosFormacion()
					LogServer.SaveEventInLogFile("Finalizando Hilo avisos formacion")

					' Together with the one-minute sleep below, a run is followed by the
					' configured interval plus 30 seconds; 3600 s gives 3,570,000 + 60,000 =
					' 3,630,000 ms. The setting must be at least 30 s, since Thread.Sleep rejects
					' negative values other than -1.
					Threading.Thread.Sleep(m_iMilliSecondsToSleepFormacion - 30000)
				End If
				' Outside the window this is the only wait, so the hour is checked once a minute.
				Threading.Thread.Sleep(60000)
			Catch ex As Exception
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo formacion")
				' After an error the loop waits the full configured interval instead.
				Threading.Thread.Sleep(m_iMilliSecondsToSleepFormacion)
			Finally
				MCFormacion.Dispose()
				MCFormacion = Nothing
			End Try
		End While

	End Sub

	''' <summary>
	''' Genera los avisos de diligencias pendientes de visado en los colegios de arquitectos tecnicos.
	''' </summary>
	Private Shared Sub GenerarAvisosDiligenciaConforme()

		Dim ds As New DataSet
		Dim viDataRow As DataRow
		Dim gestorAvisos As GestorAvisos
		Dim documento As ComponentesDeServidor.RegistroDocumental.Documento
		Dim iIdAviso As Integer

		While m_bProcesarOtrosAvisos
			documento = New ComponentesDeServidor.RegistroDocumental.Documento
			gestorAvisos = New GestorAvisos
			Try
				' Each row gives the processing entity, the expediente and the document of a
				' diligence still waiting for its notice.
				ds = documento.GetDiligenciasPendientesAviso()
				If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
					For Each viDataRow In ds.Tables(0).Rows
						Try
							' The conforme template id fills both template arguments; the returned
							' notice id is needed in the next step.
							iIdAviso = gestorAvisos.GeneraAvisoCanal(viDataRow("Id_Entidad_Tramite"), viDataRow("Id_Expediente"), viDataRow("Id_Documento"), ETipoCanal.EPV, ETipoFormatoAviso.HTML, ID_PLANTILLA_AVISO_DILIGENCIA_CONFORME, ID_PLANTILLA_AVISO_DILIGENCIA_CONFORME, False, m_sUsuarioDelSistemaParaAuditoria)
							' The notice id is stored against the diligence only after a
							' successful GeneraAvisoCanal; if that call throws, nothing is written
							' for the row.
							documento.ActualizarCFODiligenciaIdAviso(viDataRow("Id_Expediente"), viDataRow("Id_Documento"), iIdAviso)
						Catch ex As BusinessException
						Catch ex1 As LogSavedException
						Catch ex2 As Exception
							LogServer.SaveErrorInLogFile(ex2, "Error en Hilo aviso diligencia conforme")
						End Try
					Next
				End If

				' Sleeps the configured interval after each pass, and the Catch uses the same
				' interval after a failed query.
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDiligenciaConforme)
			Catch ex As Exception
				Threading.Thread.Sleep(m_iMilliSecondsToSleepDiligenciaConforme)
				LogServer.SaveErrorInLogFile(ex, "Error en Hilo aviso diligencia conforme")
			Finally
				documento = Nothing
				gestorAvisos = Nothing
			End Try
		End While
	End Sub

End Class
