' Builds the data bundles that feed Excel and PDF report generation, reports a generated file's
' state from the files in the configured destination directory, and hands CVE insertion to
' PdfManager. Both builders ask Informes for a report's stored-method ids and run each one through
' a StoredMembersManager on "DBCentral". Each result is flattened to tab- and CRLF-separated text,
' and the template path and archiving flag come from Informes. Status is read from sibling files
' that carry the TEMP_ and FALLIDO_ prefixes. All members except the path check log unexpected
' errors once and rethrow them as LogSavedException, passing an existing LogSavedException through
' untouched; the path check returns False instead.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Exceptions
Imports Generic.ServiceComponents
Imports System.IO
Imports Generic.Reports
Imports System.Type
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Deriving from MarshalByRefObject lets callers in another application domain or remoting process
''' use an instance by reference instead of receiving a copy.
''' </summary>
Public Class GestorInformes
    Inherits MarshalByRefObject

    ''' <summary>
    ''' These prefixes go in front of the report file name inside the destination directory.
    ''' EstadoDeInforme reads TEMP_name as still being generated and FALLIDO_name as failed.
    ''' </summary>
    Private Const PREFIJO_TEMP As String = "TEMP_"
    Private Const PREFIJO_FALLIDO As String = "FALLIDO_"


    ''' <summary>
    ''' These are AppSettings keys. This class reads only KEY_DIRECTORIO_DESTINO and
    ''' KEY_RUTA_PLANTILLAS.
    ''' </summary>
    Private Const KEY_DIRECTORIO_DESTINO As String = "DirectorioDestinoDeInformes"
    Private Const KEY_DIRECTORIO_TEMPORAL_DE_GENERACION As String = "DirectorioTemporalGeneracionInformes"
    Private Const KEY_DIRECTORIO_INFORMES_A_CONVERTIR As String = "DirectorioInformesAConvertir"
    Private Const KEY_MACRO_EXCEL As String = "MacroVbaDentroDeDocumentoExcel"
    Private Const KEY_RUTA_PLANTILLAS As String = "RutaPlantillas"

    ''' <summary>
    ''' The numeric values matter. EnProceso is 0, so EstadoDeInforme returns it when no matching
    ''' file is found, because its result starts at the enum default.
    ''' </summary>
    Public Enum EstadosDeInforme
        Fallido = -1
        EnProceso = 0
        Acabado = 1
    End Enum

    Public Enum Aplicaciones
        Excel = 1
        Word = 2
        PowerPoint = 3
        pdf = 4
    End Enum

    ''' <summary>
    ''' Runs each stored method of report iIdInforme in the order Informes returns them and fills
    ''' three parallel arrays indexed by that order: sheet data text, per-sheet macro name and
    ''' per-sheet visibility. The result also carries the template path (the RutaPlantillas setting
    ''' plus the language-specific template name), the archiving flag, and the extra sMacroAEjecutar
    ''' passed in.
    ''' </summary>
    Private Function GeneraExcelReportData(ByVal iIdInforme As Integer, ByVal sNombreInforme As String, ByVal oParametros As Hashtable, _
                                           ByVal iIdIdioma As Integer, ByVal sDirectorioDondeDejarElInforme As String, _
                                           ByVal sMacroAEjecutar As String) _
        As ExcelReportData
        Dim lGeneraReport As Informes
        Dim dsMetodos As DataSet
        Dim dsDatosInforme As DataSet
        Dim oBDCentral As StoredMembersManager
        Try
            lGeneraReport = New Informes
            dsMetodos = lGeneraReport.GetMetodosDeInforme(iIdInforme)

            ' With zero methods the arrays get upper bound -1, which makes them empty, and the
            ' bundle carries no sheets.
            Dim iNumMetodos As Integer = dsMetodos.Tables(0).Rows.Count
            Dim asData(iNumMetodos - 1) As String
            Dim asMacroAEjecutar(iNumMetodos - 1) As String
            Dim asVisibilidad(iNumMetodos - 1) As String
            Dim iMethodId As Integer
            oBDCentral = New StoredMembersManager("DBCentral")
            Dim aoParams() As Object
            Dim sMessage As String
            'Si Hay parámetros los cargo
            'Ejecuto los métodos y los meto en la estructura

            For i As Integer = 0 To dsMetodos.Tables(0).Rows.Count - 1
                ' Column 0 of each method row is the stored-method id and also the key looked up
                ' in oParametros. The hashtable must therefore be keyed by Integer values for the
                ' lookup to match.
                iMethodId = dsMetodos.Tables(0).Rows(i).Item(0)

                If Not oParametros Is Nothing Then
                    ' A method with no entry in the hashtable gets Nothing, and that Nothing is
                    ' what InvokeMethod receives as its argument array.
                    aoParams = oParametros.Item(iMethodId)
                End If
                dsDatosInforme = oBDCentral.InvokeMethod(iMethodId, aoParams)
                ' Each result's first table becomes one string, with columns separated by tabs and
                ' rows by CRLF. For example, a two-row, two-column result becomes two lines of two
                ' tab-separated fields.
                sMessage = Generic.ServiceComponents.Utilities.GetSeparatedStringFromDataTable(dsDatosInforme.Tables(0), vbTab, vbCrLf)
                asData(i) = sMessage

                'Obtengo los datos de las macros y la visibilidad para cada "hoja".
                Dim sMacroAEjecutarEnEstaHoja As String = dsMetodos.Tables(0).Rows(i).Item(1)
                ' Columns 1 and 2 hold this sheet's macro and visibility. A DBNull in either
                ' cannot convert to String and ends in a LogSavedException.
                Dim sVisibilidadDeEstaHoja As String = dsMetodos.Tables(0).Rows(i).Item(2)

                asMacroAEjecutar(i) = sMacroAEjecutarEnEstaHoja.Trim
                asVisibilidad(i) = sVisibilidadDeEstaHoja.Trim

                ' The reset stops a method that is missing from oParametros from being invoked
                ' with the previous method's arguments.
                aoParams = Nothing
            Next

            ' The setting is concatenated as it stands, so it must end with a path separator for
            ' the template name to land inside that directory.
            Dim sRutaPlantillas As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_RUTA_PLANTILLAS)
            Dim PlantillaInforme As String = sRutaPlantillas & lGeneraReport.GetPlantillaDeInforme(iIdInforme, iIdIdioma)
            Dim intruduceCVE As Integer = lGeneraReport.GetArchivarInforme(iIdInforme)

            GeneraExcelReportData = New ExcelReportData(asData, asMacroAEjecutar, asVisibilidad, _
                                                     intruduceCVE, sNombreInforme, PlantillaInforme, sDirectorioDondeDejarElInforme, _
                                                      sMacroAEjecutar)

        Catch ex As LogSavedException
            ' This exception was already logged further down, so it is passed up without logging
            ' it a second time.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged here and replaced by a bare LogSavedException, so the
            ' original details remain only in the log.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' This block runs on both success and failure. The data has already been copied into
            ' strings, so the returned ExcelReportData does not depend on these DataSets.
            lGeneraReport = Nothing
            If Not dsMetodos Is Nothing Then
                dsMetodos.Dispose()
                dsMetodos = Nothing
            End If
            If Not dsDatosInforme Is Nothing Then
                dsDatosInforme.Dispose()
                dsMetodos = Nothing
            End If
            oBDCentral = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Uses the same method loop as the Excel builder but collects no macros. It keeps the last
    ''' method's DataSet, appends a Parametros table and a DatosInforme table to it, and passes that
    ''' DataSet to PdfReportData along with the text array. The template directory comes from
    ''' IOUtils rather than from the raw AppSettings value.
    ''' </summary>
    Private Function GeneraPdfReportData(ByVal iIdInforme As Integer, ByVal sNombreInforme As String, ByVal oParametros As Hashtable, _
                                           ByVal iIdIdioma As Integer, ByVal sDirectorioDondeDejarElInforme As String) _
        As PdfReportData
        Dim lGeneraReport As Informes
        Dim dsMetodos As DataSet
        Dim dsDatosInforme As DataSet
        Dim oBDCentral As StoredMembersManager
        Dim aoParams() As Object
        Try
            lGeneraReport = New Informes
            dsMetodos = lGeneraReport.GetMetodosDeInforme(iIdInforme)

            Dim iNumMetodos As Integer = dsMetodos.Tables(0).Rows.Count
            Dim asData(iNumMetodos - 1) As String
            Dim iMethodId As Integer
            oBDCentral = New StoredMembersManager("DBCentral")
            Dim sMessage As String
            'Si Hay parámetros los cargo
            'Ejecuto los métodos y los meto en la estructura

            For i As Integer = 0 To dsMetodos.Tables(0).Rows.Count - 1
                iMethodId = dsMetodos.Tables(0).Rows(i).Item(0)

                ' Unlike the Excel loop, aoParams is not reset between methods. After the loop it
                ' holds the entry looked up for the last method, or Nothing if that method had
                ' none or oParametros is Nothing, and the Parametros table is built from that
                ' value.
                If Not oParametros Is Nothing Then
                    aoParams = oParametros.Item(iMethodId)
                End If
                ' Each call replaces dsDatosInforme, so after the loop it holds the last method's
                ' result. With no methods it stays Nothing, and the Tables calls below then fail
                ' into a LogSavedException.
                dsDatosInforme = oBDCentral.InvokeMethod(iMethodId, aoParams)
                sMessage = Generic.ServiceComponents.Utilities.GetSeparatedStringFromDataTable(dsDatosInforme.Tables(0), vbTab, vbCrLf)
                asData(i) = sMessage
            Next

            Dim sRutaPlantillas As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("rutaplantillas")
            Dim PlantillaInforme As String = sRutaPlantillas & lGeneraReport.GetPlantillaDeInforme(iIdInforme, iIdIdioma)
            Dim intruduceCVE As Integer = lGeneraReport.GetArchivarInforme(iIdInforme)

            'Debo pasar los Parámetros 
            If Not aoParams Is Nothing AndAlso aoParams.Length > 0 Then
                ' A Byte counter limits this to 256 parameters, because a longer array's upper
                ' limit does not fit in a Byte.
                Dim plop As Byte
                dsDatosInforme.Tables.Add("Parametros")
                For plop = 0 To aoParams.Length - 1
                    dsDatosInforme.Tables("Parametros").Columns.Add("Parametro" & plop.ToString)
                Next

                Dim rowParameter As DataRow = dsDatosInforme.Tables("Parametros").NewRow
                For plop = 0 To aoParams.Length - 1
                    rowParameter(plop) = aoParams(plop)
                    ' Dates and date-like strings are rewritten with ToShortDateString, so their
                    ' format follows the server's current culture.
                    If IsDate(rowParameter(plop)) Then rowParameter(plop) = CDate(rowParameter(plop)).ToShortDateString
                Next
                dsDatosInforme.Tables("Parametros").Rows.Add(rowParameter)
            End If

            dsDatosInforme.Tables.Add("DatosInforme")
            dsDatosInforme.Tables("DatosInforme").Columns.Add("Fecha_Informe")
            dsDatosInforme.Tables("DatosInforme").Columns.Add("Registros_Informe")
            dsDatosInforme.Tables("DatosInforme").Columns.Add("Idioma_Informe")
            ' Registros_Informe is the row count of the first table of the last method's result,
            ' not a total across all methods.
            dsDatosInforme.Tables("DatosInforme").Rows.Add(New Object() {Now.ToShortDateString, dsDatosInforme.Tables(0).Rows.Count, iIdIdioma})
            GeneraPdfReportData = New PdfReportData(asData, dsDatosInforme, intruduceCVE, sNombreInforme, PlantillaInforme, sDirectorioDondeDejarElInforme)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            lGeneraReport = Nothing
            If Not dsMetodos Is Nothing Then
                dsMetodos.Dispose()
                dsMetodos = Nothing
            End If
            If Not dsDatosInforme Is Nothing Then
                dsDatosInforme.Dispose()
                dsMetodos = Nothing
            End If
            oBDCentral = Nothing
            aoParams = Nothing

        End Try

    End Function

    Private Sub GenerarWordReportData()
        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Looks for the finished name, the TEMP_ name and the FALLIDO_ name in the destination
    ''' directory. Later checks overwrite earlier ones, so FALLIDO_ wins over TEMP_, which wins over
    ''' the plain file. For example, with both report.pdf and TEMP_report.pdf present the answer is
    ''' EnProceso. With none present the result stays at its default of 0, which is also EnProceso.
    ''' </summary>
    Public Function EstadoDeInforme(ByVal iIdInforme As Integer, ByVal sNombreInforme As String) _
        As EstadosDeInforme

        Try
            Dim lGeneraReport As New Informes
            ' The backslash is appended to whatever the setting holds, so a missing setting yields
            ' just "\".
            Dim sDirectorioReports As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_DESTINO) & "\"

            Dim sRutaAcabado As String = sDirectorioReports & sNombreInforme
            Dim sRutaTemporal As String = sDirectorioReports & PREFIJO_TEMP & sNombreInforme
            Dim sRutaFallido As String = sDirectorioReports & PREFIJO_FALLIDO & sNombreInforme

            ' Each candidate path must resolve inside the directory, so a name such as "..\x" is
            ' treated as absent rather than checked somewhere else.
            If RutaDentroDeDirectorio(sDirectorioReports, sRutaAcabado) AndAlso File.Exists(sRutaAcabado) Then
                EstadoDeInforme = EstadosDeInforme.Acabado

            End If

            If RutaDentroDeDirectorio(sDirectorioReports, sRutaTemporal) AndAlso File.Exists(sRutaTemporal) Then
                EstadoDeInforme = EstadosDeInforme.EnProceso
            End If

            ' Deleting the failure marker makes Fallido a one-time answer. The next call sees only
            ' the files that remain, or falls back to EnProceso.
            If RutaDentroDeDirectorio(sDirectorioReports, sRutaFallido) AndAlso File.Exists(sRutaFallido) Then
                EstadoDeInforme = EstadosDeInforme.Fallido
                'Borro el archivo fallido
                File.Delete(sRutaFallido)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Compares fully resolved paths, so ".." segments and relative parts are collapsed before the
    ''' check. The base gets a trailing separator so that "C:\Inf" does not accept "C:\Informes\a",
    ''' and the comparison ignores case. Any exception from GetFullPath, such as one caused by
    ''' illegal characters, counts as outside.
    ''' </summary>
    Private Shared Function RutaDentroDeDirectorio(ByVal sDirectorio As String, ByVal sRuta As String) As Boolean
        Try
            Dim sBase As String = Path.GetFullPath(sDirectorio)
            If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sBase &= Path.DirectorySeparatorChar
            Return Path.GetFullPath(sRuta).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper over PdfManager.InsertarCVEEnInforme that returns its Boolean unchanged and
    ''' converts errors into LogSavedException the same way as the rest of the class.
    ''' </summary>
    Public Function InsertarCVEEnInforme(ByVal sRutaInforme As String, ByVal iIdSerieCVE As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposCVESeries, ByVal iIdIdioma As Integer, _
                                        ByVal iIdDelegacion As Integer, ByVal sUsuario As String, ByVal dSetParametros As DataSet) As Boolean
        Dim lGeneraPdfReport As New PdfManager
        Try
            Return lGeneraPdfReport.InsertarCVEEnInforme(sRutaInforme, iIdSerieCVE, iIdIdioma, iIdDelegacion, sUsuario, dSetParametros)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            lGeneraPdfReport = Nothing
        End Try
    End Function

End Class
