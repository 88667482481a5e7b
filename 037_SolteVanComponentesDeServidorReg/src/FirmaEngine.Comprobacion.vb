Imports System.Threading
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class FirmaEngine

    ''' <summary>
    ''' The certificate-checking thread: on each pass, the signatures of documents presented in the last year
    ''' and not yet checked (EstructuraDocumental.dSetFirmasDigitalesEnDocumentosPresentados) are checked by
    ''' OCSP at their checking date. A certificate that is not valid raises incidence 490 on its document and
    ''' is mailed; a valid one clears that incidence. Then the thread waits TiempoEsperaHiloFirmaTortafen.
    ''' </summary>
    Private Shared Sub CompruebaValidezCertificadosArchivos()
        While bEndTestingThread = False
            Try
                Dim oEstructuraDoc As New EstructuraDocumental
                Dim oCertificado As New Seguridad.CertificadoTORTAFENServidor
                Dim dsFirmas As DataSet = oEstructuraDoc.dSetFirmasDigitalesEnDocumentosPresentados(Now.AddYears(-1))
                For Each drow As DataRow In dsFirmas.Tables("DocsConCertificadosParaComprobar").Rows
                    Try
                        Dim oRespuestaOCSP As Byte() = Nothing
                        Dim eRespuesta As ComponentesDeServidor.Constantes.TipoRespuestaOCSP = _
                            oCertificado.ComprobarOCSP(drow("NumeroSerie"), drow("NombreCa"), drow("FechaFinValidezCertificado"), drow("FechaComprobacion"), _
                                                       oRespuestaOCSP, False, True, drow("Nif"))
                        If eRespuesta = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido Then
                            DesactivarIncidenciaCertificadoNoValido(drow)
                        Else
                            GenerarIncidenciaCertificadoNoValido(eRespuesta, drow)
                            NotificaMail(eRespuesta, drow, "CERTIFICADO NO VÁLIDO")
                        End If
                    Catch ex As Exception
                        ' One signature that cannot be checked does not stop the others.
                        LogServer.SaveErrorInLogFile(ex)
                    End Try
                Next
                EsperaSiguientePasada()
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                EsperaSiguientePasada()
            End Try
        End While
    End Sub

End Class
