' Sends the client cache to the server's "SincronizaCache" operation as XML that carries the data
' and its schema, and turns the XML reply back into a DataSet.
' Util_EnviarRecibir.CompruebaNuevaSincro chooses which web-service access path is used.
Imports Generic.Log
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports System.Data
Imports SolteVan.ComponentesDeServidor.Sincronizacion

Public Class CacheBDClienteTorneRa
    Inherits EvlaRex.CacheBDCliente

    Protected Overrides Function LlamadaServidor(ByVal dSetCacheCliente As DataSet) As DataSet

        Dim sXmlRes As String = Nothing

        Try

            Dim bNuevaSincro As Boolean = Util_EnviarRecibir.CompruebaNuevaSincro(True)
            Dim sXml As String = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetCacheCliente)
            If bNuevaSincro Then
                sXmlRes = CType(MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "SincronizaCache", sXml), String)
            Else
                sXmlRes = CType(AccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "SincronizaCache", sXml), String)
            End If
            Return XmlUtils.GetDataSetFromXmlString(sXmlRes)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' sXmlRes is logged with the error. It is still Nothing when the failure happens
            ' before the server replies.
            Server.LogServer.SaveErrorInLogFile(ex, sXmlRes)
            Throw New LogSavedException
        End Try

    End Function

End Class
