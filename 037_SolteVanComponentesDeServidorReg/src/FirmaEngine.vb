Imports System.Threading
Imports System.Security.Authentication.ExtendedProtection
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Firma
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.Utils
Imports Generic.Databases
Imports Generic.ServiceComponents.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.ServiceComponents
Imports Utilidades = SolteVan.ComponentesDeServidor.RegistroDocumental.Utils

Partial Public Class FirmaEngine

    Private Shared bEndTestingThread As Boolean = False
    Private Shared m_iTiempoRefrescoHilo As Integer
    Private Shared m_iIdDelegacionDigital As Integer
    Private Shared m_sCodDelegacionDigital As String
    Private Shared m_iIntervaloComprobacionTamIn As Integer
    Private Shared m_dTamIn As Double
    Private Shared m_oArraylistTam As ArrayList

    Shared Sub New()
        Dim dbcommand As IDbCommand

        ' The setting is in seconds and is stored in milliseconds for the wait, so 30
        ' becomes 30000. A missing or non-numeric value makes CInt throw; since this is a
        ' Shared constructor, every later use of the class then fails with
        ' TypeInitializationException.
        Try
            '1) Intervalo de comprobaciones: segundos
            m_iTiempoRefrescoHilo = 1000 * CInt(ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloFirmaTortafen"))
            ' This id limits the pending-to-seal query to a single delegation.
            m_iIdDelegacionDigital = CInt(ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"))
        Catch ex As LogSavedException
            ' Exceptions that have already been logged pass through; any other exception is
            ' logged once and replaced by LogSavedException.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Función para arrancar el hilo de firma automática de Tortafen
    ''' </summary>
    Public Shared Function ArrancaHiloFirmaTortafen()
        ' Each call starts another worker, so calling this twice runs two loops over the same
        ' pending documents.
        Dim threadTesting As Thread
        Try
            '1) Crear el hilo
            threadTesting = New Thread(AddressOf TestingThread)
            '2) Establecer que el hilo es alguien secundario. Si el principal se cierra el secundario tambien
            threadTesting.IsBackground = True
            '3) Arrancar el hilo
            threadTesting.Start()
            '4) Si el hilo principal termina, el resto de hilos se terminan tambien
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Función para arrancar el hilo de comprobación de certificados
    ''' </summary>
    Public Shared Sub ArrancaHiloComprobacionCertificadosFirmaTortafen()
        Dim threadTesting As Thread
        Try
            '1) Crear el hilo
            threadTesting = New Thread(AddressOf CompruebaValidezCertificadosArchivos)
            '2) Establecer que el hilo es secundario. Si el principal se cierra el secundario tambien
            threadTesting.IsBackground = True
            '3) Arrancar el hilo
            threadTesting.Start()
            '4) Si el hilo principal termina, el resto de hilos se terminan tambien
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Función para parar el hilo de firma automática de Tortafen
    ''' </summary>
    Public Shared Sub FinalizaHilo()
        Try
            '1) Parar el hilo
            bEndTestingThread = True
            '2) Señalizar el cerrojo para que no siga esperando
            SyncLock GetType(FirmaEngine)
                System.Threading.Monitor.PulseAll(GetType(FirmaEngine))
            End SyncLock
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The wait of both threads between passes, m_iTiempoRefrescoHilo; FinalizaHilo's pulse ends it.
    ''' </summary>
    Private Shared Sub EsperaSiguientePasada()
        SyncLock GetType(FirmaEngine)
            If Not bEndTestingThread Then Monitor.Wait(GetType(FirmaEngine), m_iTiempoRefrescoHilo)
        End SyncLock
    End Sub

    Private Shared Sub TestingThread()
        Dim oDocumento As Documento
        Dim dsDocumentosPendientesdeFirmar As DataSet
        Dim oEstructuraDoc As EstructuraDocumental

        ' The wait also runs in the outer Catch, so a failure that reaches it waits
        ' before the next pass.
        While bEndTestingThread = False
            Try
                Try
                    Dim bError As Boolean = True
                    oDocumento = New Documento
                    oEstructuraDoc = New EstructuraDocumental

                    dsDocumentosPendientesdeFirmar = oDocumento.DameDocumentosEstadosWorkFlowInfo(Constantes.EstadosWorkflow.PendienteSellar, New Number(m_iIdDelegacionDigital), Now().AddYears(-1), "")
                    'Quitamos los expedientes interterritoriales.
                    Dim Vista As New DataView(dsDocumentosPendientesdeFirmar.Tables(0))
                    ' Both NULL and 0 count as not interterritorial. Any other value drops the
                    ' row.
                    Vista.RowFilter = "interterritorial is null or interterritorial =0 "
                    ' The loop runs over a detached copy, so changes to the source table
                    ' during processing do not affect the enumeration.
                    For Each rowExpedienteDocumento As DataRow In Vista.ToTable().Copy().Rows
                        Dim dsEstructura As DataSet = Nothing
                        ' sCodExp starts as "<id_Expediente>,<id_documento>" so that a failure
                        ' before the code is obtained still names the current document.
                        Dim sCodExp As String = rowExpedienteDocumento("id_Expediente").ToString() & "," & rowExpedienteDocumento("id_documento").ToString()
                        Try
                            ' Documents with physical handling are skipped entirely; no state
                            ' is inserted for them.
                            If Not oDocumento.ComprobarTratamientoFisicoDocumento(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento")) Then
                                dsEstructura = oEstructuraDoc.DameEstructuraAVisar(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento"))
                                ' The code is made as "<expediente code>,<id_documento>", for
                                ' example "X,57". It is used both for signing and as the mail
                                ' subject.
                                sCodExp = oDocumento.ObtenerCodigoExpediente(rowExpedienteDocumento("id_Expediente")) & "," & rowExpedienteDocumento("id_documento").ToString()
                                Dim IdTituloDoc As Integer = oDocumento.iDameIdTituloDocumento(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento"))
                                ' Rows(0) requires at least one visa row. An empty result
                                ' throws and the document is reported by mail. The query runs
                                ' again in the next line for fecha_entrada.
                                Dim dFechaVisado As Date = CDate(oDocumento.ComprobarVisado(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento")).Rows(0)("fecha_visado"))
                                Dim dFechaFirmaDipuBar As Date = CDate(oDocumento.ComprobarVisado(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento")).Rows(0)("fecha_entrada"))
                                If dsEstructura.Tables("Archivos") IsNot Nothing Then
                                    If (dsEstructura.Tables("Archivos").Rows.Count) > 0 Then
                                        ' The files are filtered by sealing mode before the
                                        ' CVE and protection are attached, so only the
                                        ' remaining files get them.
                                        oEstructuraDoc.FiltradoArchivosSegunModalidadSellado(dsEstructura.Tables("Archivos"), rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento"))
                                        oDocumento.AnexarCVEyProteccionEstructura(Nothing, dsEstructura, True)
                                        Dim StrRefExpediente As String = ""
                                        ' Day and month are both 1, so CDate parses this the
                                        ' same way under day-first and month-first cultures.
                                        ' It is used when the document is not a final-works
                                        ' certificate.
                                        Dim dFechaVisado_CFO As String = "01/01/1900"
                                        Dim DocCfoGen As Boolean = False
                                        'Generación de PDF con respuesta AUS /SDC si es CFO
                                        If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(IdTituloDoc) Then
                                            ' The result must hold at least three items: the
                                            ' already-generated flag, the file reference, and
                                            ' the visa date.
                                            Dim ListParam As Object() = oDocumento.DameParametrosParaSelladoCfo(rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento"))
                                            DocCfoGen = ListParam(0) 'Si es True ya se ha generado el CFO y no se vuelve a generar, hay que generar el sello y adherírselo
                                            StrRefExpediente = ListParam(1)
                                            dFechaVisado_CFO = ListParam(2)
                                            ' This guards only an empty table. A missing
                                            ' SelloBackGround table throws here.
                                            If (dsEstructura.Tables("SelloBackGround").Rows.Count > 0) Then
                                                dsEstructura.Tables("SelloBackGround").Rows(0)("SelloBackGround") = 0
                                            End If
                                        End If
                                        oDocumento.FirmarPDFs(Nothing, dsEstructura, sCodExp, dFechaVisado, oEstructuraDoc.DameRutaBaseEstructuraDocumental, IdTituloDoc, dFechaFirmaDipuBar,
                                        rowExpedienteDocumento("id_Expediente"), rowExpedienteDocumento("id_documento"), DocCfoGen, StrRefExpediente, CDate(dFechaVisado_CFO))
                                    End If
                                End If

                                ' This runs even when the Archivos table is missing or empty,
                                ' so such a document is marked certified without any PDF
                                ' having been signed.
                                oDocumento.InsertarEstadoDocumento(rowExpedienteDocumento("id_documento"), rowExpedienteDocumento("id_Expediente"), Constantes.EstadosDocumento.CertificacionesRealizadas, New Object() {"sa"})
                                ' If this insert fails after the previous one succeeded, the
                                ' first state stays recorded.
                                oDocumento.InsertarEstadoDocumento(rowExpedienteDocumento("id_documento"), rowExpedienteDocumento("id_Expediente"), Constantes.EstadosDocumento.CertificacionesRealizadasCopiaColegial, New Object() {"sa"})
                            End If
                        Catch ex As Exception
                            'Capar la excepcion para que siga ejecutando todos los expedientes
                            LogServer.SaveErrorInLogFile(ex)
                            ' If sending this mail throws, the exception reaches the outer
                            ' Catch. The rest of the batch is abandoned, and that Catch waits
                            ' before the next pass.
                            Dim oMail As SendMail
                            oMail = New SendMail
                            oMail.From = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
                            oMail.Subject = "REVISAR FIRMADO DOC. " & sCodExp
                            oMail.ToPerson = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
                            oMail.MailServer = ConfigurationSettings.AppSettings.Get("ServidorCorreoInterno")
                            oMail.Message = sCodExp & ":  " & ex.Message
                            oMail.MessageType = SendMail.MessageTypes.HTML
                            oMail.Send()
                        End Try
                    Next
                    '3) Dormir el hilo unos segundos
                    EsperaSiguientePasada()
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                    EsperaSiguientePasada()
                End Try
            Finally
                'lo meto en el Finally para que se ejecute siempre
                oDocumento = Nothing
                oEstructuraDoc = Nothing
                dsDocumentosPendientesdeFirmar = Nothing
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Si existe texto lo notifica por mail
    ''' </summary>
    ''' <param name="sTextoAsunto">Texto que describe el envío </param>
    Private Overloads Shared Sub NotificaMail(ByVal res As Object, ByVal drow As DataRow, ByVal sTextoAsunto As String)

        ' When res is Nothing, the status text is left out of the message. drow must contain
        ' numeroSerie, NombreCa, Nif, Expediente_Codigo and id_documento.
        Try
            Dim oMail As SendMail
            'Notificamos el objeto
            oMail = New SendMail
            'Enviamos el email
            oMail.From = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
            oMail.Subject = sTextoAsunto
            oMail.ToPerson = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
            ' This uses ServidorCorreo, while the per-document failure mail uses
            ' ServidorCorreoInterno.
            oMail.MailServer = ConfigurationSettings.AppSettings.Get("ServidorCorreo")
            If Not res Is Nothing Then
                oMail.Message = sTextoAsunto & " " & res.ToString & " " & drow("numeroSerie") & " emitido por " & drow("NombreCa") & " de " & drow("Nif") & " Exp: " & drow("Expediente_Codigo") & "," & drow("id_documento").ToString
            Else
                oMail.Message = sTextoAsunto & " " & drow("numeroSerie") & " emitido por " & drow("NombreCa") & " de " & drow("Nif") & " Exp: " & drow("Expediente_Codigo") & "," & drow("id_documento").ToString
            End If

            oMail.MessageType = SendMail.MessageTypes.HTML
            oMail.Send()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' If res is Nothing, the text reports that there was no OCSP result. The incidence is
    ''' recorded as "sa" together with the list of affected document titles.
    ''' </summary>
    Private Overloads Shared Sub GenerarIncidenciaCertificadoNoValido(ByVal res As Object, ByVal drow As DataRow)
        Dim oDocumento As New Documento
        Dim oArquitecto As New Arquitecto
        Dim oEstructuraDoc As New EstructuraDocumental
        Try
            Dim Texto As String
            Texto = "Certificado "
            If oArquitecto.GetEsColegiado(drow("id_entidad")) Then
                Texto &= " de arquitecto"
            Else
                Texto &= " de técnico"
            End If
            If Not res Is Nothing Then
                Texto &= " con nif " & drow("Nif") & ", número de serie " & drow("numeroSerie") & " está " & res.ToString & " en momento que se presenta documentación. "
            Else
                Texto &= " con nif " & drow("Nif") & ", número de serie " & drow("numeroSerie") & " sin resultado OCSP en momento que se presenta documentación. "
            End If

            'Recuperamos los documentos con dicho certificado
            Dim dsDocsConCertificadoIncorrectoAAnular As DataSet = oEstructuraDoc.dSetArchivosFirmasDigitalesEnDocumentosPresentadosConNumerodeSerie(drow("id_expediente"), drow("id_documento"), "", drow("numeroserie"))

            'Recorremos las filas para ir mostrando todos los documentos asociados.
            Dim Documentacion = vbCrLf & vbCrLf & "Documentación afectada:" & vbCrLf
            For Each drowDocumento As DataRow In dsDocsConCertificadoIncorrectoAAnular.Tables(0).Rows
                ' The check matches a whole line of the text built so far, so only titles
                ' already listed are skipped.
                If Not Documentacion.Contains(vbCrLf & " - " & drowDocumento("titulo") & vbCrLf) Then
                    Documentacion &= (" - " & drowDocumento("titulo") & vbCrLf)
                End If
            Next

            'Generamos la incidencia en el documento con el texto generado
            oDocumento.InsertarIncidenciaDocumento(drow("id_expediente"), drow("id_documento"), 490, Texto & " " & Documentacion, "sa")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'lo meto en el Finally para que se ejecute siempre
            oDocumento = Nothing
            oArquitecto = Nothing
            oEstructuraDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Incidence type 490 matches the one inserted by GenerarIncidenciaCertificadoNoValido, so
    ''' this clears that incidence.
    ''' </summary>
    Private Overloads Shared Sub DesactivarIncidenciaCertificadoNoValido(ByVal drow As DataRow)
        Dim oDocumento As New Documento
        Try
            oDocumento.DarDeBajaIncidenciaDeDocumento(Nothing, drow("id_expediente"), drow("id_documento"), -1, Now, "sa", 490)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'lo meto en el Finally para que se ejecute siempre
            oDocumento = Nothing
        End Try
    End Sub

End Class
