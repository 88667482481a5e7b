Imports System.IO
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.InformesEImpresion

''' <summary>
''' The wait for a report asked to be downloaded, the part of InformeSolicitado that no file holds;
''' written from its caller (FormSolicitarInformesCode runs it on a background thread).
''' </summary>
Partial Public Class InformeSolicitado

    ''' <summary>
    ''' Asks the server every PeriodoEsperaGeneracionInforme milliseconds how the report is going.
    ''' Once it is finished, it is copied from the server's report folder into the user's
    ''' (CarpetaInformes), where FormInformesDescargados lists it, and, when the report is one to
    ''' be archived, the server stamps its CVE on that copy. A failed report ends the wait.
    ''' </summary>
    Public Sub ComprobandoInforme()
        Dim oGestor As New GestorInformes
        Dim oInformes As New Informes
        Try
            Dim iEstado As GestorInformes.EstadosDeInforme = oGestor.EstadoDeInforme(m_iIdInforme, m_sNombreInforme)
            Do While iEstado = GestorInformes.EstadosDeInforme.EnProceso
                System.Threading.Thread.Sleep(m_iTiempo)
                iEstado = oGestor.EstadoDeInforme(m_iIdInforme, m_sNombreInforme)
            Loop
            If iEstado = GestorInformes.EstadosDeInforme.Acabado Then
                Dim sDestino As String = m_sCarpetaInformes & m_sNombreInforme
                File.Copy(Path.Combine(oInformes.DameRutaDeInformesEnServidor(), m_sNombreInforme), sDestino, True)
                If m_bArchivar Then
                    oGestor.InsertarCVEEnInforme(sDestino, oInformes.GetIdSerieCVEDeInforme(m_iIdInforme), ResourcesPool.ActualLanguage, _
                                                 EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado, m_dSetParametros)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, m_iIdInforme.ToString, m_sNombreInforme)
            Throw New LogSavedException
        End Try
    End Sub

End Class
