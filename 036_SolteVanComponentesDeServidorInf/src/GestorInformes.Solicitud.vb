Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Reports

''' <summary>
''' The request of a report, the part of GestorInformes that no file holds; written from its callers
''' (FormSolicitarInformes, the avisos) and from the class's own pieces: the report's data is built
''' here (GeneraExcelReportData / GeneraPdfReportData, for the application the report is made
''' with) and left in DirectorioInformesAConvertir for the report converter, which writes the
''' report into DirectorioDestinoDeInformes, where EstadoDeInforme follows it.
''' </summary>
Partial Public Class GestorInformes

    ''' <summary>What the converter is handed: the report's data and whether to mail it, and to whom.</summary>
    <Serializable()> _
    Public Class SolicitudInforme
        Public Datos As Object
        Public EnviarPorCorreo As Boolean
        Public DireccionCorreo As String
    End Class

    ''' <summary>
    ''' Builds the data of report iIdInforme with its parameters (per method id) in the language and
    ''' leaves the request, named sNombreInforme, for the converter. True once left; False for a
    ''' report made with an application the converter does not take (Word).
    ''' </summary>
    Public Function SolicitudDeInforme(ByVal iIdInforme As Integer, ByVal htParametros As Hashtable, ByVal iIdIdioma As Integer, _
                                       ByVal bEnviarPorCorreo As Boolean, ByVal sNombreInforme As String, ByVal sDireccionCorreo As String) As Boolean
        Dim oSolicitud As New SolicitudInforme
        Try
            Dim sDirectorioDestino As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_DESTINO)
            Select Case CType(New Informes().GetAplicacionDeInforme(iIdInforme), Aplicaciones)
                Case Aplicaciones.Excel
                    oSolicitud.Datos = GeneraExcelReportData(iIdInforme, sNombreInforme, htParametros, iIdIdioma, sDirectorioDestino, _
                                                             System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_MACRO_EXCEL))
                Case Aplicaciones.pdf
                    oSolicitud.Datos = GeneraPdfReportData(iIdInforme, sNombreInforme, htParametros, iIdIdioma, sDirectorioDestino)
                Case Else
                    Return False
            End Select
            oSolicitud.EnviarPorCorreo = bEnviarPorCorreo
            oSolicitud.DireccionCorreo = sDireccionCorreo

            Dim sDirectorioAConvertir As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_INFORMES_A_CONVERTIR)
            If Not RutaDentroDeDirectorio(sDirectorioAConvertir, Path.Combine(sDirectorioAConvertir, sNombreInforme)) Then
                Throw New ArgumentException("Nombre de informe no valido", "sNombreInforme")
            End If
            Directory.CreateDirectory(sDirectorioAConvertir)
            Using oFichero As New FileStream(Path.Combine(sDirectorioAConvertir, sNombreInforme), FileMode.Create, FileAccess.Write)
                Call New BinaryFormatter().Serialize(oFichero, oSolicitud)
            End Using
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

End Class
