' Produces the RTF text of a report for a document in a case file by reading a workflow object id
' from the central database, then passing it with the report type to InformeRtf. Failures are
' logged once and surfaced as LogSavedException, and the command is disposed whenever it was
' created.
Imports System.Data
Imports Generic.Databases
Imports Generic.Log.Server.LogServer


Imports Generic.Log


Public Class GestorInformesRtf
    Inherits MarshalByRefObject

    Public Function GeneraInformeRtf(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iTipoInforme As Integer) As String
        Dim oCmd As IDbCommand = Nothing
        Dim iIdInformeRtf As Integer
        Dim infRtf As InformeRtf

        Try
            'recuperar cod_obj workflow del documento de entrada
            oCmd = Consultas.dbCmdSelectIdObjetoWorkFlow(iIdExpediente, iIdDocumento)

            'ejecutar comando
            iIdInformeRtf = CInt(Database.Item("DBCentral").GetScalarFromQuery(oCmd))


            infRtf = New InformeRtf(iTipoInforme, iIdInformeRtf)

            Return infRtf.TextoRtf
        Catch ex As LogSavedException
            ' Already logged, so it is rethrown without logging it again.
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            infRtf = Nothing
            If (oCmd IsNot Nothing) Then
                'liberar recursos
                oCmd.Dispose()
                oCmd = Nothing
            End If
        End Try
    End Function

End Class
