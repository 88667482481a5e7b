Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class EstructuraDocumental

    ''' <summary>
    ''' Creates the index PDF of a document's delivery: the approval report (PdfManager.GenerarInformeVisado)
    ''' is written and stored, under the index name (DameNombreIndice), in the delivery's index folder
    ''' (setting IdDocumentacionDeCarpetaDeIndice). Joins the caller's transaction. Returns the new file's id,
    ''' or 0 when the delivery has no index folder. The file is audited with the caller's signed-in user (oAuditValues).
    ''' </summary>
    Public Function CrearPDFIndiceDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal iIdioma As Integer, ByVal iIdEntrega As Integer, ByVal sEntrega As String, _
                                            ByVal iIdEntidad As Integer, ByVal iIdSello As Integer, ByVal dtFechaVisado As Date, ByVal oAuditValues() As Object) As Integer
        Dim iIdCarpetaIndice As Integer
        Dim sRutaTemporal As String = Nothing
        Try
            iIdCarpetaIndice = BuscarIdDeTipoCarpetaEnEstructuraPadre(dbtrans, iIdEntrega, CInt(ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice")))
            If iIdCarpetaIndice <= 0 Then Return 0

            sRutaTemporal = IO.Path.GetTempFileName()
            Dim oPdfManager As New PdfManager
            oPdfManager.GenerarInformeVisado(iIdExpediente, iIdDocumento, iIdEntidad, iIdSello, dtFechaVisado, sRutaTemporal, dbtrans)

            Return InsertarArchivoDesdeOrigen(dbtrans, iIdExpediente, iIdDocumento, iIdCarpetaIndice, sEntrega, _
                                              DameNombreIndice(iIdExpediente, iIdDocumento), IO.File.ReadAllBytes(sRutaTemporal), _
                                              1, CByte(iIdioma), oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If sRutaTemporal IsNot Nothing AndAlso IO.File.Exists(sRutaTemporal) Then IO.File.Delete(sRutaTemporal)
        End Try
    End Function

End Class
