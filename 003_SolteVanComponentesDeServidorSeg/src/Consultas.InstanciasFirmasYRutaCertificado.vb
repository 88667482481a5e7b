' Builds ADO.NET IDbCommand objects for the DBCentral database but never executes them: signed
' elements, signature instances, the newer signature-instance table, certificate and
' renewal-certificate lookups, and entity lookups by NIF. Every function follows one pattern. It
' builds the SQL text in a StringBuilder, turns each value into a literal with the DBCentral
' QueryLiteral helper, then wraps the text with NewCommand and returns it for the caller to
' execute and dispose. Insert functions add audit column and value fragments from Audit when audit
' columns are present, while update functions take a ready-made fragment, sUpdateAuditoria, placed
' between the SET list and WHERE. On any exception the error is written through LogServer and a
' LogSavedException is thrown instead, and no state is kept between calls.
Imports System.Text
Imports Generic.Databases
Imports Generic.Entities.Seguridad.Certificados
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Types
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Module Consultas

#Region " insert " ' ========================================================



      
    ''' <summary>
    ''' Builds an insert for elementos_firmados with id_transformacion written as NULL. With no
    ''' audit columns and FromNumber rendering 5 as 5, iIdElementoFirmado = 5 yields INSERT INTO
    ''' elementos_firmados ( id_elemento_firmado , id_transformacion ) VALUES ( 5 , null ) apart
    ''' from extra spaces.
    ''' </summary>
    Public Function dbCmdInsertElementosFirmadosSinTransformacion(  _
        ByVal iIdElementoFirmado As Int32, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder
        ' Assigning Nothing to the function name sets the return value before any work, so the
        ' Catch block can test whether a command already exists.
        dbCmdInsertElementosFirmadosSinTransformacion = Nothing
        Try
            ' The audit fragments default to empty strings so the concatenations below still form
            ' valid SQL when the table has no audit columns.
            Dim sSQLAuditColumns As String  : sSQLAuditColumns = ""
            Dim sSQLAuditValues As String   : sSQLAuditValues = ""

            ' Both fragments are taken in the same branch, so the audit column list and its value
            ' list are present or absent together; oAuditValues has to line up with the audit
            ' columns the helper emits.
            If Audit.IsAuditColumnsPresent Then
                sSQLAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSQLAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' 463 is only an initial capacity hint; longer SQL simply makes the builder grow.
            sbSQL = New StringBuilder(463)
            sbSQL.Append("INSERT INTO elementos_firmados ( id_elemento_firmado ")
            ' The audit column fragment follows id_transformacion after only a space, so when it
            ' is non-empty it must carry its own leading comma.
            sbSQL.Append( _
                     ", id_transformacion " & sSQLAuditColumns)
            sbSQL.Append( _
                ") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " , ")
            ' The second value is the literal null for id_transformacion, and the audit values
            ' trail in the same position as their columns before the closing parenthesis.
            sbSQL.Append( _
                    "null " & sSQLAuditValues & " ) ")


            ' Only the command object is created here; nothing runs against the database, and the
            ' caller owns the returned command and its disposal.
            dbCmdInsertElementosFirmadosSinTransformacion = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch oEx As Exception
            ' NewCommand is the last statement in the Try, so whatever is held here is disposed
            ' and cleared rather than returned before the exception is replaced.
            If Not dbCmdInsertElementosFirmadosSinTransformacion Is Nothing Then
                dbCmdInsertElementosFirmadosSinTransformacion.Dispose()
                dbCmdInsertElementosFirmadosSinTransformacion = Nothing
            End If
            ' The element id is logged together with the exception so the failing row can be
            ' identified, and LogSavedException is raised only after that logging.
            LogServer.SaveErrorInLogFile(oEx, _
                                         iIdElementoFirmado)
            Throw New LogSavedException()
        Finally
            ' Dropping the builder reference does not affect the returned command, since ToString
            ' already produced a separate string for it.
            sbSQL = Nothing
        End Try
    End Function



    ''' <summary>
    ''' Builds an insert of one signature row into instancias_firmas keyed by element, certificate
    ''' and order number, with the signature stored as a string literal. iOrden is Int16, so an
    ''' order derived from the max read by dbCmdSelectOrdenFirma has to fit that range.
    ''' </summary>
    Public Function dbCmdInsertInstanciasFirmas(ByVal iIdElementoFirmado As Int32, _
        ByVal iIdCertificado As Int32, _
        ByVal iOrden As Int16, _
        ByVal sFirma As String, _
        ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdInsertInstanciasFirmas = Nothing
        Try
            Dim sSQLAuditColumns As String  : sSQLAuditColumns = ""
            Dim sSQLAuditValues As String   : sSQLAuditValues = ""

            If Audit.IsAuditColumnsPresent Then
                sSQLAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSQLAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(595)
            sbSQL.Append("INSERT INTO instancias_firmas ( id_elemento_firmado ")
            ' The columns are id_elemento_firmado, id_certificado, id_orden, firma, then the audit
            ' columns, and the values below are appended in exactly that sequence, so reordering
            ' one side requires reordering the other.
            sbSQL.Append( _
                     ", id_certificado , id_orden , firma " & sSQLAuditColumns)
            sbSQL.Append( _
                " ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iOrden) & " ")
            ' sFirma goes through FromString to become a string literal, and the audit values then
            ' close the list before the final parenthesis.
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromString(sFirma) & " " & sSQLAuditValues & " ) ")

            dbCmdInsertInstanciasFirmas = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdInsertInstanciasFirmas Is Nothing Then
                dbCmdInsertInstanciasFirmas.Dispose()
                dbCmdInsertInstanciasFirmas = Nothing
            End If
            ' Unlike the element insert, only the exception is logged here, without the ids.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds an insert into instancias_Nuevas_firmas. It holds the signer entity, certifying
    ''' entity, serial number, the NIF, name and authority text read from the file, the signature
    ''' date, the certificate validity window and the Firma_Certificacion value.
    ''' </summary>
    Public Function dbCmdInsertInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Int32, _
        ByVal iIdEntidad As Int32, _
        ByVal iIdEntidadCertificadora As Int32, _
        ByVal sNumeroSerie As String, _
        ByVal dFechaFirma As DateTime, _
        ByVal sNifEnArchivo As String, _
        ByVal sNombreEnArchivo As String, _
        ByVal sAutoridadCertificadoraEnArchivo As String, _
        ByVal dtFechaInicioValidezCertificado As DateTime, _
        ByVal dtFechaFinValidezCertificado As DateTime, _
        ByVal iFirmaCertificacion As Int32, _
        ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdInsertInstanciasNuevasFirmas = Nothing
        Try
            Dim sSQLAuditColumns As String = ""
            Dim sSQLAuditValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sSQLAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSQLAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(595)
            ' Eleven columns precede the audit columns, and eleven values are appended below in
            ' the same order: element, entity, certifying entity, serial, NIF, name, authority
            ' name, signature date, validity start, validity end, Firma_Certificacion. Keep both
            ' lists aligned when adding a field.
            sbSQL.Append("INSERT INTO instancias_Nuevas_firmas ( id_elemento_firmado ")
            sbSQL.Append( _
                     ", id_entidad , id_entidad_certificadora , numero_serie, nif_en_archivo, nombre_en_archivo, nombreca_en_archivo, Fecha_Firma, Fecha_Inicio_Validez_Certificado , Fecha_Fin_Validez_Certificado , Firma_Certificacion " & sSQLAuditColumns)
            sbSQL.Append( _
                " ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadCertificadora) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sNifEnArchivo) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromString(sNombreEnArchivo) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sAutoridadCertificadoraEnArchivo) & " ")
            ' Fecha_Firma is later matched by equality in the update functions, so those must pass
            ' the same DateTime through the same FromDateTime conversion for the rows to be found.
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFirma) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidezCertificado) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidezCertificado) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iFirmaCertificacion) & " " & sSQLAuditValues & " ) ")

            ' The returned command carries literal SQL with no parameters attached, so it can be
            ' executed as returned.
            dbCmdInsertInstanciasNuevasFirmas = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdInsertInstanciasNuevasFirmas Is Nothing Then
                dbCmdInsertInstanciasNuevasFirmas.Dispose()
                dbCmdInsertInstanciasNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds an insert into instancias_Nuevas_firmas_RespuestaOCSP, appending values in the order
    ''' iIdRespuesta, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFecha, followed by the
    ''' audit values.
    ''' </summary>
    Public Function dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP(ByVal iIdRespuesta As Int32, _
        ByVal iIdEntidad As Int32, _
        ByVal iIdEntidadCertificadora As Int32, _
        ByVal sNumeroSerie As String, _
        ByVal dFecha As DateTime, _
        ByVal sNifEnArchivo As String, _
        ByVal sNombreEnArchivo As String, _
        ByVal sAutoridadCertificadoraEnArchivo As String, _
        ByVal oRespuesta As Byte(), _
        ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP = Nothing
        Try
            Dim sSQLAuditColumns As String = ""
            Dim sSQLAuditValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sSQLAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSQLAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(595)
            sbSQL.Append("INSERT INTO instancias_Nuevas_firmas_RespuestaOCSP (  ")
            sbSQL.Append( _
                     " id_entidad ,id_entidad_certificadora , numero_serie,   Fecha, " & sSQLAuditColumns)
            sbSQL.Append( _
                " ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRespuesta) & " ")
            sbSQL.Append( _
                ", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadCertificadora) & " ")
            sbSQL.Append( _
                    ", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
            sbSQL.Append( _
                   ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFecha) & " " & sSQLAuditValues & " ) ")

            dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP Is Nothing Then
                dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP.Dispose()
                dbCmdInsertInstanciasNuevasFirmasRespuestaOCSP = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function




#End Region

#Region " select " ' ========================================================

    ''' <summary>
    ''' Reads the highest id_orden among the signatures of one signed element. As an aggregate
    ''' without GROUP BY, the query returns one row even when the element has no signatures, and
    ''' id_orden is then NULL, so callers must handle DBNull before adding to it.
    ''' </summary>
    Public Function dbCmdSelectOrdenFirma(ByVal iIdElementoFirmado As Int32) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectOrdenFirma = Nothing
        Try
            sbSQL = New StringBuilder(195)

            ' The alias keeps the result column named id_orden so it can be read by name like a
            ' plain column.
            sbSQL.Append("Select max ( id_orden ) As id_orden ")
            sbSQL.Append("FROM instancias_firmas ")
            sbSQL.Append( _
                "WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append(") ")

            dbCmdSelectOrdenFirma = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As Exception
            If Not dbCmdSelectOrdenFirma Is Nothing Then
                dbCmdSelectOrdenFirma.Dispose()
                dbCmdSelectOrdenFirma = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

#End Region

#Region " update " ' ========================================================

    ''' <summary>
    ''' Replaces firma on the instancias_firmas rows identified by element and certificate; id_orden
    ''' is not in the filter, so all rows for that element and certificate pair are updated.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasFirmas(ByVal iIdElementoFirmado As Int32, _
         ByVal iIdCertificado As Int32, _
         ByVal sFirma As String, _
         ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateInstanciasFirmas = Nothing
        Try
            sbSQL = New StringBuilder(528)

            sbSQL.Append("UPDATE instancias_firmas Set firma = " & Database.Item("DBCentral").QueryLiteral.FromString(sFirma) & " ")
            ' sUpdateAuditoria is inserted verbatim. When non-empty it must begin with a comma to
            ' extend the SET list and end with whitespace, because WHERE follows with no leading
            ' space.
            sbSQL.Append(sUpdateAuditoria)
            sbSQL.Append( _
                "WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ") And ( id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")
            sbSQL.Append(") ")

            dbCmdUpdateInstanciasFirmas = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateInstanciasFirmas Is Nothing Then
                dbCmdUpdateInstanciasFirmas.Dispose()
                dbCmdUpdateInstanciasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Corrects the certifying entity and serial number of instancias_Nuevas_firmas rows located by
    ''' element, entity and signature date, the same three-part key used by the retention and
    ''' signature updates below.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Int32, _
        ByVal iIdEntidad As Int32, ByVal dFechaFirma As DateTime, _
        ByVal iIdEntidadCertificadora As Int32, _
        ByVal sNumeroSerie As String, _
        ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateInstanciasNuevasFirmas = Nothing
        Try
            sbSQL = New StringBuilder(528)

            ' Both updated columns come before sUpdateAuditoria, so the audit fragment extends
            ' this SET list.
            sbSQL.Append("UPDATE instancias_Nuevas_firmas Set Id_Entidad_Certificadora = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadCertificadora) & ", ")
            sbSQL.Append("Numero_Serie = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
            sbSQL.Append(sUpdateAuditoria)
            sbSQL.Append( _
                "WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ") And ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            ' Fecha_Firma is compared by equality, so dFechaFirma must equal the stored value at
            ' the stored precision, as written by dbCmdInsertInstanciasNuevasFirmas, or no row
            ' matches.
            sbSQL.Append( _
                      ") And ( Fecha_Firma = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFirma) & ")")

            dbCmdUpdateInstanciasNuevasFirmas = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateInstanciasNuevasFirmas Is Nothing Then
                dbCmdUpdateInstanciasNuevasFirmas.Dispose()
                dbCmdUpdateInstanciasNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets Retencion=1 on the rows matching element, entity and signature date; this command takes
    ''' no value for Retencion and only sets it to 1.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasNuevasFirmasRetencion(ByVal iIdElementoFirmado As Int32, _
       ByVal iIdEntidad As Int32, ByVal dFechaFirma As DateTime, _
       ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateInstanciasNuevasFirmasRetencion = Nothing
        Try
            sbSQL = New StringBuilder(528)

            sbSQL.Append("UPDATE instancias_Nuevas_firmas Set Retencion=1 ")
            sbSQL.Append(sUpdateAuditoria)
            sbSQL.Append( _
                "WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ") And ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append( _
                      ") And ( Fecha_Firma = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFirma) & ")")

            dbCmdUpdateInstanciasNuevasFirmasRetencion = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateInstanciasNuevasFirmasRetencion Is Nothing Then
                dbCmdUpdateInstanciasNuevasFirmasRetencion.Dispose()
                dbCmdUpdateInstanciasNuevasFirmasRetencion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the signature text on instancias_Nuevas_firmas rows matched by the element, entity
    ''' and signature date key.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasNuevasFirmasFirma(ByVal iIdElementoFirmado As Int32, _
       ByVal iIdEntidad As Int32, ByVal dFechaFirma As DateTime, _
       ByVal sFirma As String, _
       ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateInstanciasNuevasFirmasFirma = Nothing
        Try
            sbSQL = New StringBuilder(528)

            sbSQL.Append("UPDATE instancias_Nuevas_firmas Set firma=  " & Database.Item("DBCentral").QueryLiteral.FromString(sFirma) & " ")
            sbSQL.Append(sUpdateAuditoria)
            ' This WHERE has a leading space, so here sUpdateAuditoria needs no trailing
            ' whitespace, unlike the other updates in this file.
            sbSQL.Append(" WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sbSQL.Append( _
                ") And ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append( _
                      ") And ( Fecha_Firma = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFirma) & ")")

            dbCmdUpdateInstanciasNuevasFirmasFirma = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateInstanciasNuevasFirmasFirma Is Nothing Then
                dbCmdUpdateInstanciasNuevasFirmasFirma.Dispose()
                dbCmdUpdateInstanciasNuevasFirmasFirma = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves instancias_Nuevas_firmas rows from entity iIdEntidadInexistente to iIdEntidad, limited
    ''' to rows whose nif_en_archivo equals sNifEnArchivo. With iIdEntidadInexistente = 0 and
    ''' iIdEntidad = 42, only rows holding entity 0 and that NIF become 42, and rows with other NIFs
    ''' keep 0.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente(ByVal iIdEntidadInexistente As Int32, _
      ByVal sNifEnArchivo As String, _
      ByVal iIdEntidad As Int32, ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente = Nothing
        Try
            sbSQL = New StringBuilder(528)

            sbSQL.Append("UPDATE instancias_Nuevas_firmas Set Id_Entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append(sUpdateAuditoria)
            ' The filter uses the NIF read from the file rather than the element id, so one call
            ' can update rows belonging to many signed elements.
            sbSQL.Append( _
                "WHERE ( nif_en_archivo = " & Database.Item("DBCentral").QueryLiteral.FromString(sNifEnArchivo) & " ")
            sbSQL.Append( _
               ") And ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadInexistente) & ") ")

            dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente Is Nothing Then
                dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente.Dispose()
                dbCmdUpdateInstanciasNuevasFirmasIdEntidadInexistente = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Stamps Fecha_Final with the application's local clock (Now), not the database clock, on rows
    ''' of one signed element, optionally narrowed by entity and signature date.
    ''' </summary>
    Public Function dbCmdUpdateFechaFinalInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Int32, _
      ByVal iIdEntidad As Int32, ByVal dFechaFirma As DateTime, _
      ByVal sUpdateAuditoria As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdUpdateFechaFinalInstanciasNuevasFirmas = Nothing
        Try
            sbSQL = New StringBuilder(528)

            ' No space follows the date literal, so the sUpdateAuditoria text, or the WHERE
            ' keyword when it is empty, is appended directly after it.
            sbSQL.Append("UPDATE instancias_Nuevas_firmas Set Fecha_Final =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & "")
            sbSQL.Append(sUpdateAuditoria)
            sbSQL.Append( _
                "WHERE ( id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & ") ")
            ' -1 means any entity and skips the entity condition. For example, iIdEntidad = -1
            ' with dFechaFirma = New DateTime stamps all rows of the element, while iIdEntidad = 7
            ' with a real date stamps only entity 7's rows at that date.
            If iIdEntidad <> -1 Then
                sbSQL.Append( _
                      " And ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & ") ")
            End If
            ' The default DateTime (year 1, 1 January, midnight) stands for no date, so only a
            ' non-default dFechaFirma adds the Fecha_Firma condition.
            If dFechaFirma <> New DateTime Then
                sbSQL.Append( _
                      " And ( Fecha_Firma = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFirma) & ")")
            End If
            dbCmdUpdateFechaFinalInstanciasNuevasFirmas = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdUpdateFechaFinalInstanciasNuevasFirmas Is Nothing Then
                dbCmdUpdateFechaFinalInstanciasNuevasFirmas.Dispose()
                dbCmdUpdateFechaFinalInstanciasNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

#End Region

#Region " delete " ' ========================================================


#End Region

#Region " -- " ' ========================================================



#End Region

#Region " SQL " ' ========================================================


    ''' <summary>
    ''' Returns ruta_certificado for one certificados row by id_certificado; Friend scope limits it
    ''' to this assembly.
    ''' </summary>
    Friend Function dbCmdSelectRutaCertificado(ByVal iIdCertificado As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectRutaCertificado = Nothing
        Try
            sbSQL = New StringBuilder(152)

            sbSQL.Append("Select ruta_certificado ")
            sbSQL.Append("FROM certificados ")
            sbSQL.Append( _
                "WHERE id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")

            dbCmdSelectRutaCertificado = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectRutaCertificado Is Nothing Then
                dbCmdSelectRutaCertificado.Dispose()
                dbCmdSelectRutaCertificado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the same column from certificados_renovacion, keyed by id_entidad instead of a
    ''' certificate id; if an entity has several renewal rows, all of them are returned and the
    ''' caller picks one.
    ''' </summary>
    Friend Function dbCmdSelectRutaCertificadoRenovacion(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectRutaCertificadoRenovacion = Nothing
        Try
            sbSQL = New StringBuilder(152)

            sbSQL.Append("Select ruta_certificado ")
            sbSQL.Append("FROM certificados_renovacion ")
            sbSQL.Append( _
                "WHERE id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            dbCmdSelectRutaCertificadoRenovacion = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectRutaCertificadoRenovacion Is Nothing Then
                dbCmdSelectRutaCertificadoRenovacion.Dispose()
                dbCmdSelectRutaCertificadoRenovacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads nombrecontenedor for an entity from certificados_renovacion, using the same table and
    ''' key as the path and password lookups, one column per command.
    ''' </summary>
    Public Function dbCmdSelectContenedorCertificadoRenovacion(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectContenedorCertificadoRenovacion = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select nombrecontenedor ")
            sbSQL.Append("FROM certificados_renovacion ")
            sbSQL.Append( _
                "WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            dbCmdSelectContenedorCertificadoRenovacion = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectContenedorCertificadoRenovacion Is Nothing Then
                dbCmdSelectContenedorCertificadoRenovacion.Dispose()
                dbCmdSelectContenedorCertificadoRenovacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the PassWord column of the entity's renewal rows as a separate command, keyed like
    ''' the path and container lookups.
    ''' </summary>
    Public Function dbCmdSelectPassWordCertificadoRenovacion(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectPassWordCertificadoRenovacion = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select PassWord ")
            sbSQL.Append("FROM certificados_renovacion ")
            sbSQL.Append( _
                "WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            dbCmdSelectPassWordCertificadoRenovacion = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectPassWordCertificadoRenovacion Is Nothing Then
                dbCmdSelectPassWordCertificadoRenovacion.Dispose()
                dbCmdSelectPassWordCertificadoRenovacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of the renewal container lookup for certificados, keyed by id_certificado
    ''' instead of by entity.
    ''' </summary>
    Public Function dbCmdSelectContenedorCertificado(ByVal iIdCertificado As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectContenedorCertificado = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select nombrecontenedor ")
            sbSQL.Append("FROM certificados ")
            sbSQL.Append( _
                "WHERE id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")

            dbCmdSelectContenedorCertificado = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectContenedorCertificado Is Nothing Then
                dbCmdSelectContenedorCertificado.Dispose()
                dbCmdSelectContenedorCertificado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of one certificados row; because Select * is used, readers working by
    ''' ordinal depend on the table's column order.
    ''' </summary>
    Public Function dbCmdSelectCertificado(ByVal iIdCertificado As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectCertificado = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select * ")
            sbSQL.Append("FROM certificados ")
            sbSQL.Append( _
                "WHERE id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")

            dbCmdSelectCertificado = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectCertificado Is Nothing Then
                dbCmdSelectCertificado.Dispose()
                dbCmdSelectCertificado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists certificados rows ordered by id_entidad. iIdEntidad = -1 omits the WHERE and returns
    ''' every certificate, and any other value, such as 12, returns only entity 12's certificates.
    ''' </summary>
    Public Function dbCmdSelectCertificadosEntidad(ByVal iIdEntidad As Int32) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectCertificadosEntidad = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select * ")
            sbSQL.Append("FROM certificados ")
            If iIdEntidad <> -1 Then
                sbSQL.Append( _
                    "WHERE id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            End If
            sbSQL.Append(" order by id_entidad ")
            dbCmdSelectCertificadosEntidad = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectCertificadosEntidad Is Nothing Then
                dbCmdSelectCertificadosEntidad.Dispose()
                dbCmdSelectCertificadosEntidad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up which entity owns a given certificate id, returning only id_entidad.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadDeCertificado(ByVal iIdCertificado As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectIdEntidadDeCertificado = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select id_entidad ")
            sbSQL.Append("FROM certificados ")
            sbSQL.Append( _
                "WHERE id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")

            dbCmdSelectIdEntidadDeCertificado = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectIdEntidadDeCertificado Is Nothing Then
                dbCmdSelectIdEntidadDeCertificado.Dispose()
                dbCmdSelectIdEntidadDeCertificado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the owning entity by certificate serial number passed through FromString; every
    ''' certificados row with that serial is returned.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadDeNumeroSerie(ByVal sNumSerie As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectIdEntidadDeNumeroSerie = Nothing
        Try
            sbSQL = New StringBuilder(154)

            sbSQL.Append("Select id_entidad ")
            sbSQL.Append("FROM certificados ")
            sbSQL.Append( _
                "WHERE numero_serie = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumSerie) & " ")

            dbCmdSelectIdEntidadDeNumeroSerie = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectIdEntidadDeNumeroSerie Is Nothing Then
                dbCmdSelectIdEntidadDeNumeroSerie.Dispose()
                dbCmdSelectIdEntidadDeNumeroSerie = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves a NIF to id_entidad and id_tipo_entidad from datos_entidades_entidades, a different
    ''' table from the certificate queries, and passes the NIF to the error log if building fails.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadFromNIF(ByVal sNIF As String) As IDbCommand

        Dim sbSQL As StringBuilder
        dbCmdSelectIdEntidadFromNIF = Nothing
        Try
            sbSQL = New StringBuilder(154)
            sbSQL.Append("Select id_entidad, id_tipo_entidad ")
            sbSQL.Append("FROM datos_entidades_entidades ")
            sbSQL.Append( _
                "WHERE nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")
            dbCmdSelectIdEntidadFromNIF = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If Not dbCmdSelectIdEntidadFromNIF Is Nothing Then
                dbCmdSelectIdEntidadFromNIF.Dispose()
                dbCmdSelectIdEntidadFromNIF = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, _
                                         sNIF)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
    End Function

#End Region

End Module
