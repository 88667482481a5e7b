' Builds commands for the "DBCentral" database that work on file records (Archivos) tied to the
' document structure of a dossier. The commands read signature and certificate data for a
' document's files, read one file's path, find files whose path contains a dossier code, and
' rewrite paths when files move to another document. Each function builds its SQL in a
' StringBuilder and hands the text to NewCommand. It returns that command unexecuted for the
' caller to run. On any exception a function logs the error through LogServer and throws
' LogSavedException instead of returning.
Option Explicit On 


Imports System.Text

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server


Partial Friend Module ConsultasEstructuras


    ''' <summary>
    ''' Returns a command listing signer name, NIF, issuing authority, serial number and validity
    ''' dates for signatures on files of one document in one dossier. The file set is narrowed by
    ''' dTableArchivos.
    ''' </summary>
    Friend Function dbCmdSelectWebCeCertificadosDeFirmaEnArchivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableArchivos As DataTable) As System.Data.IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder
            sSQL.Append(" SELECT DISTINCT Archivos.Id_Archivo,instancias_Nuevas_firmas.Id_Elemento_Firmado,instancias_Nuevas_firmas.Id_Entidad, Nombre_En_Archivo as Nombre,  Nif_En_Archivo as Nif,  NombreCa_En_Archivo as Autoridad_Certificadora, Numero_Serie,Instancias_Nuevas_firmas.Fecha_Firma,Fecha_Inicio_validez_Certificado , Fecha_Fin_Validez_Certificado, instancias_Nuevas_firmas.Id_Entidad_Certificadora ")
            sSQL.Append(" FROM Estructura_Documental INNER JOIN ((((((Elementos_Firmados INNER JOIN instancias_Nuevas_firmas ON Elementos_Firmados.Id_Elemento_Firmado = instancias_Nuevas_firmas.Id_Elemento_Firmado) ")
            ' The INNER joins drop signatures whose certifying entity or file row is missing. The
            ' LEFT joins keep signatures that have no entity or person row. DISTINCT collapses
            ' duplicates the joins can produce.
            sSQL.Append(" INNER JOIN TIPOS_Entidades_Certificadoras ON instancias_Nuevas_firmas.Id_Entidad_Certificadora = TIPOS_Entidades_Certificadoras.Id_Entidad_Certificadora) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Entidades ON instancias_Nuevas_firmas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad) ")
            sSQL.Append(" INNER JOIN Archivos ON Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado)  ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sSQL.Append(" INNER JOIN Estructura_Documental_Archivos ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            sSQL.Append("WHERE ( estructura_documental.id_expediente = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" ) ")
            sSQL.Append("AND ( estructura_documental.id_documento = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" ) ")

            ' Nothing means no file filter, so every file of the document is returned. An empty
            ' table appends id_archivo=0, which matches only a file stored with id 0.
            If Not dTableArchivos Is Nothing Then
                Dim sFiltro As String
                If dTableArchivos.Rows.Count > 0 Then

                    Dim sDataRow As Data.DataRow
                    sFiltro = "And ( "
                    ' Each row adds an OR term using its id_archivo value. The closing -1 term
                    ' makes the trailing OR valid. For example, ids 5 and 7 give "(
                    ' archivos.id_archivo =5 OR archivos.id_archivo =7 OR archivos.id_archivo = -1
                    ' )".
                    For Each sDataRow In dTableArchivos.Rows
                        sFiltro = sFiltro & " archivos.id_archivo =" & sDataRow("id_archivo") & " OR "
                    Next
                    sFiltro = sFiltro & " archivos.id_archivo = " & -1 & " )"

                Else
                    sFiltro = "And archivos.id_archivo=0"

                End If
                sSQL.Append(sFiltro)
            End If


            Return Database("DBCentral").NewCommand(sSQL.ToString)

        Catch excepcion As Exception
            If Not (dbCmdSelectWebCeCertificadosDeFirmaEnArchivo Is Nothing) Then
                dbCmdSelectWebCeCertificadosDeFirmaEnArchivo.Dispose()
                dbCmdSelectWebCeCertificadosDeFirmaEnArchivo = Nothing
            End If
            ' The original exception is written to the log and replaced by LogSavedException, so
            ' callers receive that type rather than the original.
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException()

        Finally
            sSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns a command reading the Ruta column of the file record with the given id.
    ''' </summary>
    Public Function dbCmdSelectRutaFromIdArchivo(ByVal iIdArchivo As Integer) As System.Data.IDbCommand

        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(218)

            sSQL.Append("Select Ruta ")

            sSQL.Append("FROM Archivos ")
            sSQL.Append("WHERE Id_Archivo = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            sSQL.Append(" ")

            Return Database("DBCentral").NewCommand(sSQL.ToString())

        Catch excepcion As Exception
            If Not (dbCmdSelectRutaFromIdArchivo Is Nothing) Then
                dbCmdSelectRutaFromIdArchivo.Dispose()
                dbCmdSelectRutaFromIdArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException()

        Finally
            sSQL = Nothing
        End Try
    End Function

    Public Function dbCmdSelectIdArchivos(ByVal sCodExpediente As String) As System.Data.IDbCommand

        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(218)

            sSQL.Append("Select Id_Archivo ")

            sSQL.Append("FROM Archivos ")
            sSQL.Append("WHERE Ruta Like ")
            ' Wildcards go on both sides of the code followed by a backslash. "EXP1" therefore
            ' matches any path containing "EXP1\" anywhere, not only at its start.
            sSQL.Append(Database("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sCodExpediente & "\", QueryLiteral.WildCard.Both))
            sSQL.Append(" ")

            Return Database("DBCentral").NewCommand(sSQL.ToString())

        Catch excepcion As Exception
            If Not (dbCmdSelectIdArchivos Is Nothing) Then
                dbCmdSelectIdArchivos.Dispose()
                dbCmdSelectIdArchivos = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException()

        Finally
            sSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns a command that re-roots the stored path of every file in iIdDocumentoExistente of
    ''' dossier iIdExpediente under iIdDocumentoNuevo. The part of the old path from
    ''' iPosicionComienzaEntregaEnRuta onward is kept. Being a Byte, that position is limited to
    ''' 0–255.
    ''' </summary>
    Friend Function dbCmdUpdateArchivosRutaDocumento( _
   ByVal sCodigoExpediente As String, _
   ByVal iIdExpediente As Integer, _
   ByVal iIdDocumentoExistente As Integer, _
   ByVal iIdDocumentoNuevo As Integer, _
   ByVal iPosicionComienzaEntregaEnRuta As Byte _
) As System.Data.IDbCommand

        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(196)

            sSQL.Append(" update archivos Set ruta= ")
            ' Single quotes in the code are doubled so it stays inside the SQL string. The new
            ' path is the code, a backslash, the new document id, a backslash, then Mid of the old
            ' path, which is 1-based. For example, code "EXP1", new id 9, old path
            ' "EXP1\4\2\a.pdf" and position 8 give "EXP1\9\2\a.pdf".
            sSQL.Append(" '" & Replace(sCodigoExpediente, "'", "''") & "\" & iIdDocumentoNuevo.ToString & "\'+Mid(ruta, " & iPosicionComienzaEntregaEnRuta.ToString & ") ")
            sSQL.Append(" where id_archivo In ")
            sSQL.Append(" (Select archivos.id_Archivo From Estructura_Documental INNER Join (archivos INNER Join Estructura_Documental_Archivos On archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            ' The subquery picks the files linked through Estructura_Documental_Archivos to the
            ' structure rows of the existing document. This limits the update to that document's
            ' files.
            sSQL.Append(" Where id_expediente= " & iIdExpediente.ToString & " And id_documento=" & iIdDocumentoExistente.ToString & ")")




            Return Database("DBCentral").NewCommand(sSQL.ToString)

        Catch excepcion As Exception
            If Not (dbCmdUpdateArchivosRutaDocumento Is Nothing) Then
                dbCmdUpdateArchivosRutaDocumento.Dispose()
                dbCmdUpdateArchivosRutaDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException()
        Finally
            sSQL = Nothing
        End Try
    End Function
End Module
