' Reads the serial number of the user's token certificate and its signature, both handed back
' through the ByRef arguments, and marks the shared user state as having a validated token. A
' first failure whose message contains "Referenc" is handled by synchronizing the certificate
' table and reading once more. Any other failure, or a failure on that second read, is logged if
' needed and thrown again as a LogSavedException with localized text.
#Region " Imports "
Imports SolteVan.EvlaRex


Imports Generic.AppUpdating
Imports Generic.Log.Server.LogServer
Imports Generic.Log
Imports Generic.Resources.ResourcesPool
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.TiposComunes
Imports SolteVan.EvlaRex.PagalaPCR
Imports Generic
Imports Generic.Convert
Imports SolteVan.ComponentesDeServidor.Sincronizacion.Vo
Imports SolteVan.ComponentesDeServidor.Seguridad.Vos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Security.Cryptography.X509Certificates
Imports Generic.Log.CapturaErrores
Imports SolteVan.ComponentesDeServidor.Entidades.Vos

Imports Generic.Resources
Imports Generic.ServiceComponents
#End Region

Partial Public Class EnviarRecibir
  Implements System.IDisposable

#Region " Public methods "

  ''' <summary>
  ''' Comprueba que el usuario tiene un certificado valido
  ''' </summary>
  ''' <param name="sNumSerie">Número de serie del certificado del Token obtenido por OUT</param>
  ''' <param name="sFirmaNumSerieToken">Firma del número de serie, real o no.</param>
  ''' <returns>Boolean</returns>
  Public Function bComprobarAutenticacion(ByRef sNumSerie As String, ByRef sFirmaNumSerieToken As String) As Boolean
    Dim oSeguridad As New SolteVan.EvlaRex.Seguridad.Autenticacion
    Dim bError As Boolean
    Dim bRecuperamosNumSerie As Boolean

    bError = False
    Try
      ' The inner Try only separates the recoverable "Referenc" failure from every other error,
      ' which it passes on to the outer handlers.
      Try
        oSeguridad.ObtenerNumSerieTokenYFirmaDelMismo(sNumSerie, sFirmaNumSerieToken)

        EstadoDeUsuario.TokenValidado = True

      Catch ex As Exception
        ' Any message containing this fragment leads to one resync of the certificate table
        ' followed by a single second read below; there is no further loop.
        If ex.Message.IndexOf("Referenc") <> -1 Then
          Try
            SincronizaTablaCertificados()
          Catch exi As Exception
            Throw exi
          End Try
          bRecuperamosNumSerie = True
        Else
          Throw ex
        End If
      End Try
      ' The second read runs outside the inner Try, so if it fails it goes straight to the outer
      ' handlers and is reported rather than retried.
      If bRecuperamosNumSerie Then
        oSeguridad.ObtenerNumSerieTokenYFirmaDelMismo(sNumSerie, sFirmaNumSerieToken)
        EstadoDeUsuario.TokenValidado = True
      End If
      ' bError only ends up True here; every failure leaves as an exception, so the function only
      ' ever returns True.
      bError = True
    Catch ex As Log.LogSavedException
      If ex.Message.IndexOf("Error interno") <> -1 Then
        Throw New LogSavedException(GetString("TextErrorObtenerFirma") & " Error interno")
      Else
        Throw New LogSavedException(GetString("TextErrorObtenerFirma"))
      End If
    Catch ex As Exception
      If ex.Message.IndexOf("Error interno") <> -1 Then
        SaveErrorInLogFile(ex)
        Throw New LogSavedException(GetString("TextErrorObtenerFirma") & " Error interno")
      Else
        SaveErrorInLogFile(ex)
        Throw New LogSavedException(GetString("TextErrorObtenerFirma"))
      End If
    Finally
      oSeguridad = Nothing
    End Try
    Return bError
  End Function

#End Region

End Class
