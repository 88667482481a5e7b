' Builds ready-to-run database commands against the connection registered as "DBCentral". They
' cover file protection records and their CVE codes, the annex protection table, CVE series types
' and their counters, and the trace data and parent links of documentary structures. Each method
' builds a SQL string in a StringBuilder, turns every parameter into literal text through the
' connection's QueryLiteral helper, and returns the command from NewCommand without running it, so
' the caller runs and disposes of it. Most inserts and updates ask the Audit helper for extra
' column and value text and splice it in when audit columns are present. Every method logs a
' failure through LogServer and rethrows it as a LogSavedException.
Option Strict Off
Option Explicit On

Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports System.Text

Partial Friend Module ConsultasEstructuras


#Region "Archivos_Proteccion_Anexa"

    ''' <summary>
    ''' Inserts one row into archivos_proteccion_Anexa with the protection hash, the CVE, its date,
    ''' the revocation date and reason, and the cancellation flag. The column list and the VALUES
    ''' list are built in the same order, so a new column must be added in both places at matching
    ''' positions. iIdArchivoAsociado uses -1 to mean no associated file, which is written as NULL:
    ''' 12 gives ", 12" and -1 gives ", NULL ".
    ''' </summary>
    Friend Function dbCmdInsertArchivosCVEEnTablaAnexa(ByVal iIdArchivo As Integer, ByVal sHashProteccion As String, sCVE As String, _
                                                   ByVal dFechaCve As Date, ByVal dFechaRevocacion As Date, _
                                                   ByVal sMotivoRevocacion As String, ByVal iAnulado As Integer, iIdArchivoAsociado As Integer, _
                               Optional ByVal oAuditValues() As Object = Nothing) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)
            Dim sSqlInsertAudit As String
            Dim sSqlValuesInsertAudit As String

            'Si hay que insertar informacion de auditoria
            If Audit.IsAuditColumnsPresent Then
                'Lo obtenemos para cada servidor de datos
                sSqlInsertAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
                ' Both audit fragments are taken in the same branch, so the extra column names and
                ' their values are either both spliced in or both left out; otherwise the column
                ' and value counts would differ.
                sSqlValuesInsertAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                ' With empty strings the later Append calls add nothing, and the statement keeps
                ' just the eight fixed columns.
                sSqlInsertAudit = ""
                sSqlValuesInsertAudit = ""
            End If


            'Creamos la sentencia SQL
            oSbCmd.Append("INSERT INTO archivos_proteccion_Anexa ")
            oSbCmd.Append(" (Id_Archivo,Proteccion,CVE,Fecha_CVE,Fecha_Revocacion_CVE,Motivo_Revocacion_CVE,Anulado,Id_Archivo_Asociado ")
            ' The audit column names go after Id_Archivo_Asociado, which matches where the audit
            ' values are appended after the last fixed value further down.
            oSbCmd.Append(sSqlInsertAudit)
            ' The file id is written with Integer.ToString rather than QueryLiteral, so it appears
            ' as plain digits; the hash goes through FromString, so its quoting follows the
            ' DBCentral dialect.
            oSbCmd.Append(") VALUES (" & iIdArchivo.ToString & "," & Database.Item("DBCentral").QueryLiteral.FromString(sHashProteccion))


            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCVE))
            ' Both dates are always written, including the revocation date; no value of either
            ' date is turned into NULL here.
            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaCve))
            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaRevocacion))
            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sMotivoRevocacion))

            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAnulado))

            ' Only -1 is treated as absent; 0 or any other number is written as an actual id.
            If iIdArchivoAsociado <> -1 Then
                oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAsociado))
            Else
                oSbCmd.Append(", " & "NULL ")
            End If

            ' The closing parenthesis comes after the audit values, so they stay inside the VALUES
            ' list.
            oSbCmd.Append(sSqlValuesInsertAudit)
            oSbCmd.Append(") ")

            'Creamos el comando
            dbCmdInsertArchivosCVEEnTablaAnexa = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdInsertArchivosCVEEnTablaAnexa Is Nothing Then
                ' The result is assigned only by the final NewCommand call, so it is still Nothing
                ' when any earlier step fails, and this guard keeps Dispose from being called on
                ' an unset result.
                dbCmdInsertArchivosCVEEnTablaAnexa.Dispose()
                dbCmdInsertArchivosCVEEnTablaAnexa = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            ' The original exception is already in the log, so only a LogSavedException travels
            ' up; a caller that needs the cause must read the log.
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

#End Region

#Region "Archivos_Proteccion"

    ''' <summary>
    ''' Deletes the archivos_proteccion rows for every file id in the table, reading each id from
    ''' the column named Id_Archivo. dbCmdDeleteArchivosProteccion builds the same statement but
    ''' reads column 0, so pick the one that matches the shape of the DataTable at hand.
    ''' </summary>
    Friend Function dbCmdDeleteArchivosCVE(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)
            Dim iFila As Integer
            'Creamos la sentencia SQL
            oSbCmd.Append("DELETE FROM archivos_proteccion  ")
            oSbCmd.Append(" WHERE id_archivo In (")
            For iFila = 0 To dTableIdArchivos.Rows.Count - 1
                ' Each cell is turned into text with the invariant culture and then parsed with
                ' Val, which expects "." as the decimal mark and returns a Double. Text that does
                ' not start with a number yields 0. FromNumber then writes the value as a numeric
                ' literal.
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(Convert.ToString(dTableIdArchivos.Rows(iFila).Item("Id_Archivo"), System.Globalization.CultureInfo.InvariantCulture))))

                ' A comma goes after every id except the last, so ids 3, 7 and 8 give "IN (3,7,8)
                ' ".
                If iFila < dTableIdArchivos.Rows.Count - 1 Then
                    oSbCmd.Append(",")
                End If
            Next
            oSbCmd.Append(") ")
            'Creamos el comando
            dbCmdDeleteArchivosCVE = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdDeleteArchivosCVE Is Nothing Then
                dbCmdDeleteArchivosCVE.Dispose()
                dbCmdDeleteArchivosCVE = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets a new CVE and CVE date on the archivos_proteccion row of one file and leaves the
    ''' Proteccion value as it is.
    ''' </summary>
    Friend Function dbCmdUpdateArchivosCVE(ByVal iIdArchivo As Integer, _
                                    ByVal sCVE As String, _
                                    ByVal dFechaCve As Date, _
                                    Optional ByVal oAuditValues() As Object = Nothing) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)
            Dim sSqlUpdateAudit As String

            'Si hay que insertar informacion de auditoria
            If Audit.IsAuditColumnsPresent Then
                'Lo obtenemos para cada servidor de datos
                sSqlUpdateAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            Else
                sSqlUpdateAudit = ""
            End If
            'Creamos la sentencia SQL
            oSbCmd.Append("UPDATE archivos_proteccion Set ")
            ' sCVE goes through FromString, so its quoting follows the DBCentral dialect;
            ' Fecha_CVE is written the same way through FromDateTime.
            oSbCmd.Append(" CVE = " & Database.Item("DBCentral").QueryLiteral.FromString(sCVE) & " ")
            oSbCmd.Append(", Fecha_CVE =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaCve) & " ")
            ' The audit update text is placed as-is between the SET list and WHERE, so it must
            ' read as further assignments that continue that list. Without audit columns only
            ' spaces are added here.
            oSbCmd.Append(" " & sSqlUpdateAudit & " ")
            ' The equality on id_archivo limits the update to the row of this one file.
            oSbCmd.Append(" WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")
            'Creamos el comando
            dbCmdUpdateArchivosCVE = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdUpdateArchivosCVE Is Nothing Then
                dbCmdUpdateArchivosCVE.Dispose()
                dbCmdUpdateArchivosCVE = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the protection and CVE columns of one file from Archivos_Proteccion; there is no row
    ''' when the file has no protection record.
    ''' </summary>
    Friend Function dbCmdSelectArchivoCVE(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(186)
            'Creamos la sentencia SQL
            oSbCmd.Append("Select id_archivo,Proteccion,CVE,Fecha_CVE ")
            oSbCmd.Append("FROM Archivos_Proteccion ")
            oSbCmd.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            'Creamos el comando
            dbCmdSelectArchivoCVE = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not dbCmdSelectArchivoCVE Is Nothing Then
                dbCmdSelectArchivoCVE.Dispose()
                dbCmdSelectArchivoCVE = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists protection and CVE data for the files linked to the structures of one expediente and
    ''' document. The inner joins run from Estructura_Documental through its file links and Archivos
    ''' to Archivos_Proteccion, so files without a protection row are left out. A file linked to
    ''' several matching structures appears once per link, and Id_Estructura shows which structure
    ''' each row came from.
    ''' </summary>
    Friend Function dbCmdSelectArchivosCVE(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(186)
            'Creamos la sentencia SQL
            oSbCmd.Append("Select Archivos_Proteccion.id_archivo, Proteccion, CVE, Fecha_CVE, Estructura_Documental.Id_Estructura, importada_version_procedencia ")
            oSbCmd.Append("FROM Estructura_Documental INNER JOIN ")
            oSbCmd.Append("Estructura_Documental_Archivos On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura INNER JOIN ")
            oSbCmd.Append("Archivos On Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo INNER JOIN ")
            oSbCmd.Append("Archivos_Proteccion On Archivos.Id_Archivo = Archivos_Proteccion.Id_Archivo ")
            oSbCmd.Append("WHERE Estructura_Documental.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Both conditions must hold, so the pair of expediente and document selects the
            ' structures.
            oSbCmd.Append(" And Estructura_Documental.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            'Creamos el comando
            dbCmdSelectArchivosCVE = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not dbCmdSelectArchivosCVE Is Nothing Then
                dbCmdSelectArchivosCVE.Dispose()
                dbCmdSelectArchivosCVE = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the same DELETE as dbCmdDeleteArchivosCVE, but reads each id from the first column of
    ''' the row, whatever that column is named.
    ''' </summary>
    Friend Function dbCmdDeleteArchivosProteccion(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)
            Dim iFila As Integer
            'Creamos la sentencia SQL
            oSbCmd.Append("DELETE FROM archivos_proteccion  ")
            oSbCmd.Append(" WHERE id_archivo In (")
            For iFila = 0 To dTableIdArchivos.Rows.Count - 1
                ' Because column index 0 is used, the first column of the DataTable must hold the
                ' file id.
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(Convert.ToString(dTableIdArchivos.Rows(iFila).Item(0), System.Globalization.CultureInfo.InvariantCulture))))

                If iFila < dTableIdArchivos.Rows.Count - 1 Then
                    oSbCmd.Append(",")
                End If
            Next
            oSbCmd.Append(") ")
            'Creamos el comando
            dbCmdDeleteArchivosProteccion = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdDeleteArchivosProteccion Is Nothing Then
                dbCmdDeleteArchivosProteccion.Dispose()
                dbCmdDeleteArchivosProteccion = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts the base protection row for one file with only its id and protection text, plus
    ''' audit columns when present. This insert does not set CVE or Fecha_CVE;
    ''' dbCmdUpdateArchivosCVE sets them on the same id_archivo.
    ''' </summary>
    Friend Function dbCmdInsertArchivosProteccion(ByVal iIdArchivo As Integer, ByVal sProteccion As String, _
                                                  Optional ByVal oAuditValues() As Object = Nothing) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)
            Dim sSqlInsertAudit As String
            Dim sSqlValuesInsertAudit As String

            'Si hay que insertar informacion de auditoria
            If Audit.IsAuditColumnsPresent Then
                'Lo obtenemos para cada servidor de datos
                sSqlInsertAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSqlValuesInsertAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sSqlInsertAudit = ""
                sSqlValuesInsertAudit = ""
            End If

            'Creamos la sentencia SQL
            oSbCmd.Append("INSERT INTO archivos_proteccion ")
            oSbCmd.Append(" (Id_Archivo,Proteccion ")
            oSbCmd.Append(sSqlInsertAudit)
            ' As in the annex insert, the id goes in as plain digits. The audit values come after
            ' the protection literal, so they line up with the audit column names added after
            ' Proteccion.
            oSbCmd.Append(") VALUES (" & iIdArchivo.ToString & "," & Database.Item("DBCentral").QueryLiteral.FromString(sProteccion))
            oSbCmd.Append(sSqlValuesInsertAudit)
            oSbCmd.Append(") ")
            'Creamos el comando
            dbCmdInsertArchivosProteccion = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdInsertArchivosProteccion Is Nothing Then
                dbCmdInsertArchivosProteccion.Dispose()
                dbCmdInsertArchivosProteccion = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Finds the ids of files whose Ruta matches exactly, looking only at structures that have no
    ''' end date. The search can be limited to the children of one parent structure.
    ''' </summary>
    Friend Function dbCmdSelectArchivoConRuta(ByVal sRuta As String, ByVal iIdEstructuraPadre As Integer) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(684)
            'Creamos la sentencia SQL
            oSbCmd.Append("Select Archivos.Id_Archivo ")
            oSbCmd.Append(" FROM Estructura_Documental INNER JOIN (Archivos INNER JOIN Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ")
            oSbCmd.Append(" On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            oSbCmd.Append("WHERE (Ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sRuta) & ") ")
            ' Only structures whose Fecha_Final is NULL are searched, so closed structures are
            ' skipped.
            oSbCmd.Append("And (Estructura_Documental.Fecha_Final Is NULL) ")
            ' Comparing an Integer with Nothing compares it with 0, so a parent id of 0 adds no
            ' parent filter. For example, 15 appends "And id_estructura_padre= 15" and 0 appends
            ' nothing.
            If iIdEstructuraPadre <> Nothing Then
                oSbCmd.Append("And id_estructura_padre= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & "")
            End If
            'Creamos el comando
            dbCmdSelectArchivoConRuta = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdSelectArchivoConRuta Is Nothing Then
                dbCmdSelectArchivoConRuta.Dispose()
                dbCmdSelectArchivoConRuta = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches by path alone by passing 0 as the parent, which the other overload treats as no
    ''' parent filter.
    ''' </summary>
    Friend Function dbCmdSelectArchivoConRuta(ByVal sRuta As String) As IDbCommand
        Try
            Return dbCmdSelectArchivoConRuta(sRuta, 0)
        Catch oEx As Exception
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#Region "TIPOS_CVE_Series"
    ''' <summary>
    ''' Reads one CVE series type with its code, counter, visibility flag, validity dates and
    ''' last-change data. It joins the language table so that only the row for iIdIdioma comes back;
    ''' if that language has no row, the query returns nothing.
    ''' </summary>
    Public Function dbCmdSelectCVESerie(ByVal iIdTipoSerie As Integer,
                               ByVal iIdIdioma As Integer) As IDbCommand

        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder()

            'Creamos la sentencia SQL
            oSbCmd.Append("Select tcs.Id_Tipo_CVE_serie, Codigo, Contador, Mostrable, Fecha_Inicial, Fecha_Final, tcs.Ultima_Modificacion_Fecha, tcs.Ultima_Modificacion_Usuario, Serie ")
            oSbCmd.Append("FROM TIPOS_CVE_Series tcs ")
            oSbCmd.Append("INNER JOIN TIPOS_CVE_Series_Idiomas tcsi On tcs.Id_Tipo_Cve_Serie = tcsi.Id_Tipo_Cve_Serie ")
            oSbCmd.Append("WHERE tcs.Id_Tipo_Cve_Serie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
            ' The id condition is qualified with tcs because Id_Tipo_Cve_Serie exists in both
            ' joined tables, as the join condition shows.
            oSbCmd.Append(" And Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))

            'Creamos el comando
            dbCmdSelectCVESerie = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not (dbCmdSelectCVESerie Is Nothing) Then
                dbCmdSelectCVESerie.Dispose()
                dbCmdSelectCVESerie = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads only Codigo for one series type and has no language join, so it returns a row whenever
    ''' the type exists.
    ''' </summary>
    Public Function dbCmdSelectCodigoCVESerie(ByVal iIdTipoSerie As Integer) As IDbCommand

        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder()

            'Creamos la sentencia SQL
            oSbCmd.Append("Select Codigo ")
            oSbCmd.Append("FROM TIPOS_CVE_Series ")
            oSbCmd.Append("WHERE Id_Tipo_Cve_Serie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))

            'Creamos el comando
            dbCmdSelectCodigoCVESerie = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not (dbCmdSelectCodigoCVESerie Is Nothing) Then
                dbCmdSelectCodigoCVESerie.Dispose()
                dbCmdSelectCodigoCVESerie = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Advances the counter of one CVE series type by one, with audit columns when present.
    ''' </summary>
    Public Function dbCmdUpdateContadorSerie(ByVal iIdTipoSerie As Integer, _
                                            Optional ByVal oAuditValues() As Object = Nothing) As IDbCommand
        Dim oSbCmd As StringBuilder
        Dim sSqlUpdateAudit As String

        Try
            'Si hay que insertar informacion de auditoria
            If Audit.IsAuditColumnsPresent Then
                'Lo obtenemos para cada servidor de datos
                sSqlUpdateAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            Else
                sSqlUpdateAudit = ""
            End If

            'Creamos un comando vacio
            oSbCmd = New StringBuilder()

            'Creamos la sentencia SQL
            oSbCmd.Append("UPDATE TIPOS_CVE_Series ")
            ' The database computes the increment from the stored value, so a counter at 41
            ' becomes 42 whatever the caller last read. The caller can read the new value with
            ' dbCmdSelectCVESerie.
            oSbCmd.Append("Set Contador = Contador + 1 ")
            ' The audit text follows the "Contador = Contador + 1 " assignment directly, so it
            ' must carry its own separator to continue the SET list.
            oSbCmd.Append(sSqlUpdateAudit)
            oSbCmd.Append(" WHERE Id_Tipo_Cve_Serie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))

            'Creamos el comando
            dbCmdUpdateContadorSerie = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not dbCmdUpdateContadorSerie Is Nothing Then
                dbCmdUpdateContadorSerie.Dispose()
                dbCmdUpdateContadorSerie = Nothing
            End If
            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Updates the trace data of one documentary structure. orden is always set, and each other
    ''' column is added only when its argument differs from the value that means leave unchanged.
    ''' Here the audit text arrives ready-made in sAuditUpdate; it is not built from audit values.
    ''' </summary>
    Friend Function dbCmdUpdateInformacionTrazaEstructura(ByVal iIdEstructura As Integer, ByVal iOrden As Integer, _
                                                            ByVal iIdEstructuraOriginal As Integer, ByVal iIdEstructuraOriginalEnEntregaActual As Integer, _
                                                            ByVal iImportadaVersionAnterior As Integer, _
                                                            ByVal iIdFase As Generic.ServiceComponents.Number, ByVal dtFechaFinal As Date, _
                                                            ByVal sAuditUpdate As String) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(223)


            'Creamos la sentencia SQL
            oSbCmd.Append("UPDATE estructura_documental Set orden = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iOrden) & " ")

            ' -1 leaves id_estructura_original unchanged, and any other value is written: 30 sets
            ' it to 30. The Integer is passed to FromString, which Option Strict Off allows
            ' through implicit conversion to text.
            If iIdEstructuraOriginal <> -1 Then
                oSbCmd.Append(" ,id_estructura_original =" & Database.Item("DBCentral").QueryLiteral.FromString(iIdEstructuraOriginal) & " ")
            End If

            ' The same -1 rule applies to Importada_Version_procedencia, which is also handed to
            ' FromString.
            If iImportadaVersionAnterior <> -1 Then
                oSbCmd.Append(" ,Importada_Version_procedencia =" & Database.Item("DBCentral").QueryLiteral.FromString(iImportadaVersionAnterior) & " ")
            End If

            ' Date.MinValue means no end date to write, so this method can set fecha_final to a
            ' date but never clear it to NULL.
            If Not dtFechaFinal.Equals(Date.MinValue) Then
                oSbCmd.Append(" ,fecha_final =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            End If

            ' iIdFase is a Number that can report IsNothing; id_fase is written only when it holds
            ' a value.
            If Not iIdFase.IsNothing Then
                oSbCmd.Append(", id_fase =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")
            End If

            ' sAuditUpdate is inserted as given between the SET list and WHERE; an empty string
            ' adds only spaces.
            oSbCmd.Append(" " & sAuditUpdate & " ")
            oSbCmd.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            'Creamos el comando
            dbCmdUpdateInformacionTrazaEstructura = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not dbCmdUpdateInformacionTrazaEstructura Is Nothing Then
                dbCmdUpdateInformacionTrazaEstructura.Dispose()
                dbCmdUpdateInformacionTrazaEstructura = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns importada_version_procedencia for one structure. iIdEstructura has no declared type,
    ''' so under Option Strict Off it is an Object and is passed to FromNumber as such.
    ''' </summary>
    Friend Function dbCmdSelectEsEstructuraImportada(ByVal iIdEstructura) As IDbCommand
        Dim oSbCmd As StringBuilder
        Try
            'Creamos un comando vacio
            oSbCmd = New StringBuilder(186)
            'Creamos la sentencia SQL
            oSbCmd.Append("Select importada_version_procedencia ")
            oSbCmd.Append("FROM estructura_documental ")
            oSbCmd.Append("WHERE id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            'Creamos el comando
            dbCmdSelectEsEstructuraImportada = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)

        Catch oEx As Exception
            If Not dbCmdSelectEsEstructuraImportada Is Nothing Then
                dbCmdSelectEsEstructuraImportada.Dispose()
                dbCmdSelectEsEstructuraImportada = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbCmd = Nothing
        End Try
    End Function

    'Consultamos todas las relaciones que hay en la tabla
    Friend Function m_dbCmdSelectTpAccionesEstructurasDeExpedientes(ByVal oArrayEstr As ArrayList) As IDbCommand
        ' For each listed structure, returns its Tp_Acciones_Estructura_Documental rows with a
        ' nonzero id_accion. Each row also carries the structure's expediente, document and title,
        ' plus the title, original structure id and file path of the earlier structure named by
        ' Id_Estructura_Anterior. DISTINCT merges identical rows, such as those from several
        ' linked files that share a path.
        Dim oSbStSql As New StringBuilder(556)
        Try
            oSbStSql.Append("Select  DISTINCT Tp_Acciones_Estructura_Documental.*,Estructura_Documental.id_expediente,Estructura_Documental.id_documento, Estructura_Documental.Titulo,Estructura_Documental_Anterior.Titulo As Titulo_Anterior,Estructura_Documental_Anterior.Id_Estructura_Original, ruta As ruta_anterior")

            oSbStSql.Append(" FROM (Estructura_Documental INNER JOIN Tp_Acciones_Estructura_Documental On Estructura_Documental.Id_Estructura = Tp_Acciones_Estructura_Documental.Id_Estructura) ")
            oSbStSql.Append(" INNER JOIN (Archivos INNER JOIN (Estructura_Documental As Estructura_Documental_Anterior ")
            oSbStSql.Append(" INNER JOIN Estructura_Documental_Archivos On Estructura_Documental_Anterior.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            oSbStSql.Append(" On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) On Tp_Acciones_Estructura_Documental.Id_Estructura_Anterior = Estructura_Documental_Anterior.Id_Estructura ")
            oSbStSql.Append(" WHERE ( ( ( id_accion ) <> 0 ) And ")

            oSbStSql.Append(" ( ")
            ' An empty list would leave "( )" in the WHERE clause; "( 1 = 0 )" keeps the statement
            ' well formed and makes it match no rows.
            If oArrayEstr.Count = 0 Then
                oSbStSql.Append(" ( 1 = 0 ) ")
            Else

                Dim x As Integer
                ' Each id becomes its own equality test, and the tests are joined with Or. Ids 5
                ' and 9 give one test for 5 and one for 9 on estructura_documental.id_estructura.
                For x = 0 To oArrayEstr.Count - 1
                    If x > 0 Then
                        oSbStSql.Append(" Or ")
                    End If
                    oSbStSql.Append(" ( ")
                    ' Items are read through Convert.ToString and Val in the same way as the
                    ' DataTable ids above, so the list may hold numbers or numeric strings.
                    oSbStSql.Append(" (estructura_documental.id_estructura ) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(Convert.ToString(oArrayEstr(x), System.Globalization.CultureInfo.InvariantCulture))) & " )")
                Next x
            End If

            ' Closes both the id group and the outer group opened with the id_accion test.
            oSbStSql.Append(" ) ) ")

            m_dbCmdSelectTpAccionesEstructurasDeExpedientes = Database.Item("DBCentral").NewCommand(oSbStSql.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not m_dbCmdSelectTpAccionesEstructurasDeExpedientes Is Nothing Then
                m_dbCmdSelectTpAccionesEstructurasDeExpedientes.Dispose()
                m_dbCmdSelectTpAccionesEstructurasDeExpedientes = Nothing
            End If


            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException

        Finally
            oSbStSql = Nothing

        End Try
    End Function

    'Consultamos todos los archivos asociados a las estructuras originales
    Friend Function m_dbCmdSelectTpArchivosDeEstructurasOriginales(ByVal oArrayEstr As ArrayList) As IDbCommand
        ' For each listed structure, returns the files linked to its original structure, joining
        ' ed.id_estructura_original to eda.id_estructura. Each row has the link dates and the
        ' file's path, state, type, verification, format and validation data.
        Dim oSbStSql As New StringBuilder(556)
        Try
            oSbStSql.Append("Select eda.id_archivo , eda.id_estructura , eda.fecha_final, a.ruta, a.id_estado_informatico, ")
            oSbStSql.Append("a.id_tipo_archivo, a.id_estatus_verificado, eda.fecha_inicial, ")
            oSbStSql.Append("a.id_entrada_archivo, a.id_formato, a.usuario_validacion, a.fecha_validacion, a.id_elemento_firmado ")

            ' When the ActivarTraza setting equals 1, orden and importada_version_procedencia are
            ' added. The number of result columns then depends on configuration, so readers should
            ' look these columns up by name.
            If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                oSbStSql.Append(",ed.orden, ed.importada_version_procedencia ")
            End If
            oSbStSql.Append("FROM (estructura_documental ed ")
            oSbStSql.Append("INNER JOIN estructura_documental_archivos eda ")
            oSbStSql.Append("On ed.id_estructura_original = eda.id_estructura) ")
            oSbStSql.Append("INNER JOIN archivos a ")
            oSbStSql.Append("On eda.id_archivo = a.id_archivo ")

            oSbStSql.Append(" WHERE ( ( ( ed.id_estructura ) <> 0 ) And ")

            oSbStSql.Append(" ( ")
            If oArrayEstr.Count = 0 Then
                oSbStSql.Append(" ( 1 = 0 ) ")
            Else

                Dim x As Integer
                ' Builds the same Or list as the actions query but tests ed.id_estructura; an
                ' empty list again falls back to "1 = 0" and returns nothing.
                For x = 0 To oArrayEstr.Count - 1
                    If x > 0 Then
                        oSbStSql.Append(" Or ")
                    End If
                    oSbStSql.Append(" ( ")
                    oSbStSql.Append(" (ed.id_estructura ) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(Convert.ToString(oArrayEstr(x), System.Globalization.CultureInfo.InvariantCulture))) & " )")
                Next x
            End If

            oSbStSql.Append(" ) ) ")

            m_dbCmdSelectTpArchivosDeEstructurasOriginales = Database.Item("DBCentral").NewCommand(oSbStSql.ToString)

        Catch oEx As Exception
            'Liberamos el comando
            If Not m_dbCmdSelectTpArchivosDeEstructurasOriginales Is Nothing Then
                m_dbCmdSelectTpArchivosDeEstructurasOriginales.Dispose()
                m_dbCmdSelectTpArchivosDeEstructurasOriginales = Nothing
            End If


            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException

        Finally
            oSbStSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Moves one structure under a new parent and documentation. ultima_modificacion_fecha gets the
    ''' local time of the machine building the command (Now) and ultima_modificacion_usuario gets
    ''' sUsuario, both written directly rather than through the Audit helper.
    ''' </summary>
    Friend Function dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion(ByVal iIdEstructura As Integer, ByVal iIdNuevaEstructuraPadre As Integer, _
                                                                                ByVal iIdNuevaDocumentacion As Integer, ByVal sUsuario As String) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            'Cadena sql
            oSbSql = New StringBuilder(281)
            'Primera parte de la cadena SQL
            oSbSql.Append("UPDATE Estructura_Documental Set ")
            'Segunda parte
            oSbSql.Append(" Id_Estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdNuevaEstructuraPadre))
            oSbSql.Append(" ,Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdNuevaDocumentacion))
            oSbSql.Append(" ,ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oSbSql.Append(" ,ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            'Tercera parte
            oSbSql.Append(" WHERE Id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            'Creamos el comando
            dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion = Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch oEx As Exception
            If Not dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion Is Nothing Then
                dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion.Dispose()
                dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reparents in bulk: every structure whose current parent is iIdEstructuraPadre is given
    ''' iIdNuevaEstructuraPadre, optionally only those of one type. The filter is on the parent, not
    ''' on one structure's id, so one command can move many rows.
    ''' </summary>
    Friend Function dbCmdUpdateEstructuraDocumentalIdEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal iIdNuevaEstructuraPadre As Integer, _
                                                                     ByVal iIdTipoEstructura As TiposEstructuras, _
                                                                    Optional ByVal oAuditValues() As Object = Nothing) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            Dim sSqlUpdateAudit As String

            'Si hay que insertar informacion de auditoria
            If Audit.IsAuditColumnsPresent Then
                'Lo obtenemos para cada servidor de datos
                sSqlUpdateAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            Else
                sSqlUpdateAudit = ""
            End If

            'Cadena sql
            oSbSql = New StringBuilder(281)
            'Primera parte de la cadena SQL
            oSbSql.Append("UPDATE Estructura_Documental Set ")
            'Segunda parte
            oSbSql.Append(" Id_Estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdNuevaEstructuraPadre))
            oSbSql.Append(" ")
            ' The audit assignments sit between the Id_Estructura_padre assignment and WHERE,
            ' after the single separating space.
            oSbSql.Append(sSqlUpdateAudit)
            'Tercera parte
            oSbSql.Append(" WHERE Id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre))

            ' -1 as the type moves every child whatever its type; any other TiposEstructuras value
            ' moves only the children of that type.
            If iIdTipoEstructura <> -1 Then
                oSbSql.Append(" And id_tipo_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEstructura))
            End If
            'Creamos el comando
            dbCmdUpdateEstructuraDocumentalIdEstructuraPadre = Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch oEx As Exception
            If Not dbCmdUpdateEstructuraDocumentalIdEstructuraPadre Is Nothing Then
                dbCmdUpdateEstructuraDocumentalIdEstructuraPadre.Dispose()
                dbCmdUpdateEstructuraDocumentalIdEstructuraPadre = Nothing
            End If

            'Inserta la pila de errores en el log
            Call LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

End Module
