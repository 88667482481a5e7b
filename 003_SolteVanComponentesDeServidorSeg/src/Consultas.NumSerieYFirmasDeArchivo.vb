' Builds IDbCommand objects for read-only queries against the database registered as "DBCentral",
' without running them: users, certificates looked up by serial number, the signature instances of
' signed elements and files, and renewal certificates. Each builder writes SQL text into a
' StringBuilder, turns most values into literals through QueryLiteral, and passes the text to
' NewCommand; the caller receives the command and is left to execute and dispose it. Where the
' user table is SEG_Usuarios on SQL Server and Usuarios elsewhere, a dispatcher reads
' CurrentDBProvider and calls the matching variant. Every catch block logs through LogServer and
' throws LogSavedException in place of the original exception.
Imports System.Text
Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Security.Cryptography.X509Certificates
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Module Consultas

#Region "usuarios"

    ''' <summary>
    ''' Reads SEG_Usuarios without checking the provider, so callers choose between this and
    ''' dbCmdSelectUsuarioFromIdEntidadTorneRa. No row means the entity has no user.
    ''' </summary>
    Public Function dbCmdSelectUsuarioFromIdEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(154)

            lngSQL.Append("Select * ")
            lngSQL.Append("FROM SEG_Usuarios ")
            ' The id reaches the SQL as whatever literal QueryLiteral.FromNumber produces. The
            ' trailing space keeps the text safe to extend with further appends.
            lngSQL.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            ' In a failure, the function-name return variable is disposed if it holds a command,
            ' the error is logged together with the entity id, and a fresh LogSavedException is
            ' thrown, so callers never see the original exception type. The same pattern repeats
            ' in every builder below.
            If dbCmdSelectUsuarioFromIdEntidad IsNot Nothing Then
                dbCmdSelectUsuarioFromIdEntidad.Dispose()
                dbCmdSelectUsuarioFromIdEntidad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query as dbCmdSelectUsuarioFromIdEntidad, but it reads the Usuarios table instead of
    ''' SEG_Usuarios. It does no provider check either, so choosing the right table is up to the
    ''' caller.
    ''' </summary>
    Public Function dbCmdSelectUsuarioFromIdEntidadTorneRa(ByVal iIdEntidad As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(154)

            lngSQL.Append("Select * ")
            lngSQL.Append("FROM Usuarios ")
            lngSQL.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectUsuarioFromIdEntidadTorneRa IsNot Nothing Then
                dbCmdSelectUsuarioFromIdEntidadTorneRa.Dispose()
                dbCmdSelectUsuarioFromIdEntidadTorneRa = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A SQL Server provider gets the seg_usuarios count. Any other provider, whatever it is, falls
    ''' through to the usuarios variant. Both variants return a single-value count command, so a
    ''' result of 0 means no user has that exact Id_Nombre_Usuario.
    ''' </summary>
    Friend Function dbCmdSelectUsuarioByNombre(ByVal sUsuario As String) As IDbCommand
        Try
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectUsuarioByNombreSqlServer(sUsuario)
            Else
                Return dbCmdSelectUsuarioByNombreOleDB(sUsuario)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Counts the rows in seg_usuarios whose Id_Nombre_Usuario equals the given name. The caller
    ''' reads one scalar, where 0 means the name is free and 1 or more means it is taken.
    ''' </summary>
    Public Function dbCmdSelectUsuarioByNombreSqlServer(ByVal sUsuario As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            ' A capacity of 2 is only the starting buffer; the StringBuilder grows as the three
            ' fragments are appended, so the result is the same with any starting size.
            lngSQL = New StringBuilder(2)

            lngSQL.Append("Select Count(*) ")
            lngSQL.Append("FROM seg_usuarios ")
            lngSQL.Append("WHERE Id_Nombre_Usuario =" & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectUsuarioByNombreSqlServer IsNot Nothing Then
                dbCmdSelectUsuarioByNombreSqlServer.Dispose()
                dbCmdSelectUsuarioByNombreSqlServer = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' OleDb counterpart of dbCmdSelectUsuarioByNombreSqlServer. It runs the identical count
    ''' against the usuarios table, and dbCmdSelectUsuarioByNombre picks it for every non-SQL Server
    ''' provider.
    ''' </summary>
    Public Function dbCmdSelectUsuarioByNombreOleDB(ByVal sUsuario As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(2)

            lngSQL.Append("Select Count(*) ")
            lngSQL.Append("FROM usuarios ")
            lngSQL.Append("WHERE Id_Nombre_Usuario =" & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectUsuarioByNombreOleDB IsNot Nothing Then
                dbCmdSelectUsuarioByNombreOleDB.Dispose()
                dbCmdSelectUsuarioByNombreOleDB = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New Log.LogSavedException()
        End Try
    End Function

#End Region


#Region "Certificados"

    ''' <summary>
    ''' Returns one row with a single column aliased numcertificados. It counts certificates with
    ''' this serial number whose validity window contains the current time. Unlike the two lookups
    ''' below, it has no usage-type filter, and a NULL fecha_fin_validez makes the &gt;= comparison
    ''' unknown in SQL, so such rows are not counted.
    ''' </summary>
    Public Function dbCmdSelectCountCertificadosPorNumSerie(ByVal sNumSerie As String) As IDbCommand

        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(189)

            lngSQL.Append("Select count ( id_certificado ) As numcertificados ")
            lngSQL.Append("FROM certificados ")
            lngSQL.Append("WHERE ( numero_serie = " & Database("DBCentral").QueryLiteral.FromString(sNumSerie) & " ")
            lngSQL.Append(") And ( fecha_inicio_validez ")
            ' Now is read once for each bound. The two literals therefore come from two separate
            ' clock reads and can differ by the time between them.
            lngSQL.Append(" <= " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            lngSQL.Append(") And ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " )")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectCountCertificadosPorNumSerie IsNot Nothing Then
                dbCmdSelectCountCertificadosPorNumSerie.Dispose()
                dbCmdSelectCountCertificadosPorNumSerie = Nothing
            End If
            ' Unlike the user builders, this log call passes only the exception and does not
            ' include the serial number.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns the id, entity, container name and path of every certificate that matches the serial
    ''' number, is valid now, and has usage type 1, 3, 5 or 7. Nothing limits the result to one row,
    ''' so a serial number stored more than once yields several rows.
    ''' </summary>
    Public Function dbCmdSelectCertificadoPorNumSerie(ByVal sNumSerie As String) As IDbCommand

        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(568)

            lngSQL.Append("Select id_certificado , id_entidad , nombrecontenedor , ruta_certificado ")
            lngSQL.Append("FROM certificados ")
            lngSQL.Append("WHERE ( numero_serie = " & Database("DBCentral").QueryLiteral.FromString(sNumSerie) & " ")
            ' With the parentheses traced, the filter reads: numero_serie matches, AND ((end date
            ' is NULL OR end >= now) AND start <= now), AND usage type in {1, 3, 5, 7}. A NULL end
            ' date here counts as a certificate that never expires.
            lngSQL.Append(") And ( ((fecha_fin_validez Is NULL) Or (fecha_fin_validez ")
            lngSQL.Append(">=" & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            lngSQL.Append(")) And (fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            ' This usage-type list is repeated in dbCmdSelectIdEntidadPorNumSerie. If one copy is
            ' edited and the other is not, the two lookups can accept different certificates for
            ' the same serial number.
            lngSQL.Append(") ) And ((id_tipo_uso_certificado = 1) Or (id_tipo_uso_certificado ")
            lngSQL.Append("= 3) Or (id_tipo_uso_certificado = 5) Or ")
            lngSQL.Append("(id_tipo_uso_certificado = 7)) ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectCertificadoPorNumSerie IsNot Nothing Then
                dbCmdSelectCertificadoPorNumSerie.Dispose()
                dbCmdSelectCertificadoPorNumSerie = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns only id_entidad, filtered the same way as dbCmdSelectCertificadoPorNumSerie. It can
    ''' return zero rows, or several if more than one valid certificate shares the serial number.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadPorNumSerie(ByVal sNumSerie As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(142)

            lngSQL.Append("Select id_entidad ")
            lngSQL.Append("FROM certificados ")
            lngSQL.Append("WHERE ( numero_serie = " & Database("DBCentral").QueryLiteral.FromString(sNumSerie) & " ")
            ' This reads as "start <= now, and (end date is NULL or end >= now)". As in
            ' dbCmdSelectCertificadoPorNumSerie, a NULL end date counts as no expiry, but the
            ' start date is always required.
            lngSQL.Append(") And ( fecha_inicio_validez ")
            lngSQL.Append("< = " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            lngSQL.Append(") And ( ( fecha_fin_validez Is NULL ) Or ( fecha_fin_validez > = " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            ' Same usage-type set as in dbCmdSelectCertificadoPorNumSerie, which is 1, 3, 5 and 7.
            lngSQL.Append(") ) And ( (id_tipo_uso_certificado = 1) Or (id_tipo_uso_certificado ")
            lngSQL.Append("= 3) Or (id_tipo_uso_certificado = 5) Or ")
            lngSQL.Append("(id_tipo_uso_certificado = 7) ) ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectIdEntidadPorNumSerie IsNot Nothing Then
                dbCmdSelectIdEntidadPorNumSerie.Dispose()
                dbCmdSelectIdEntidadPorNumSerie = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads EsPropietario from arq_autorizados for the entity. The result has one row for each
    ''' arq_autorizados row of that entity, so it is empty when the entity has no row there.
    ''' </summary>
    Public Function dbCmdSelectEsPropietario(ByVal iIdEntidad As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(154)

            lngSQL.Append("Select EsPropietario ")
            lngSQL.Append("FROM arq_autorizados ")
            lngSQL.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectEsPropietario IsNot Nothing Then
                dbCmdSelectEsPropietario.Dispose()
                dbCmdSelectEsPropietario = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assigning to the function name instead of using Return has the same effect, because the
    ''' function ends right after. SQL Server reads SEG_Usuarios and every other provider reads
    ''' Usuarios.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadFromNombreUsuario(ByVal sNombreUsuario As String) As IDbCommand
        Try
            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                dbCmdSelectIdEntidadFromNombreUsuario = dbCmdSelectIdEntidadFromNombreUsuarioSqlServer(sNombreUsuario)
            Else
                dbCmdSelectIdEntidadFromNombreUsuario = dbCmdSelectIdEntidadFromNombreUsuarioOleDb(sNombreUsuario)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Returns the id_entidad of each Usuarios row whose Id_Nombre_Usuario equals the name. An
    ''' unknown name gives an empty result rather than an error.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadFromNombreUsuarioOleDb(ByVal sNombreUsuario As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(154)

            lngSQL.Append("Select id_entidad ")
            lngSQL.Append("FROM Usuarios ")
            lngSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sNombreUsuario) & " ")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectIdEntidadFromNombreUsuarioOleDb IsNot Nothing Then
                dbCmdSelectIdEntidadFromNombreUsuarioOleDb.Dispose()
                dbCmdSelectIdEntidadFromNombreUsuarioOleDb = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sNombreUsuario)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same query as the OleDb variant but against SEG_Usuarios, chosen by
    ''' dbCmdSelectIdEntidadFromNombreUsuario when the provider is SQL Server.
    ''' </summary>
    Public Function dbCmdSelectIdEntidadFromNombreUsuarioSqlServer(ByVal sNombreUsuario As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(154)

            lngSQL.Append("Select id_entidad ")
            lngSQL.Append("FROM SEG_Usuarios ")
            lngSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sNombreUsuario) & " ")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectIdEntidadFromNombreUsuarioSqlServer IsNot Nothing Then
                dbCmdSelectIdEntidadFromNombreUsuarioSqlServer.Dispose()
                dbCmdSelectIdEntidadFromNombreUsuarioSqlServer = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sNombreUsuario)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function
#End Region

#Region "FIRMAS"
    ''' <summary>
    ''' Returns id_orden and firma for every instancias_firmas row that belongs to one signed
    ''' element and one certificate. The same element and certificate can give several ordered rows.
    ''' </summary>
    Public Function dbCmdSelectInstanciasFirmas(ByVal iIdElementoFirmado As Integer, _
                                ByVal iIdCertificado As Integer) As IDbCommand


        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(274)

            lngSQL.Append("Select id_orden , firma ")
            lngSQL.Append("FROM instancias_firmas ")
            lngSQL.Append("WHERE ( id_elemento_firmado = ")
            ' Both integers go through StringBuilder.Append directly instead of QueryLiteral. For
            ' example, 12 and 4 produce WHERE ( id_elemento_firmado = 12 ) And ( id_certificado =
            ' 4 ).
            lngSQL.Append(iIdElementoFirmado)
            lngSQL.Append(" ) And ( id_certificado ")
            lngSQL.Append("= ")
            lngSQL.Append(iIdCertificado)
            lngSQL.Append(" ) ")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectInstanciasFirmas IsNot Nothing Then
                dbCmdSelectInstanciasFirmas.Dispose()
                dbCmdSelectInstanciasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the certifying entity and serial number of an entity's new-style signatures on one
    ''' element. Only rows with Fecha_Final NULL are returned, meaning rows that are still open.
    ''' </summary>
    Public Function dbCmdSelectInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer, _
                                ByVal iIdEntidad As Integer) As IDbCommand

        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(274)

            lngSQL.Append("Select Id_Entidad_Certificadora, Numero_Serie ")
            lngSQL.Append("FROM instancias_Nuevas_firmas ")
            lngSQL.Append("WHERE ( id_elemento_firmado = ")
            lngSQL.Append(iIdElementoFirmado)
            lngSQL.Append(" ) And ( id_Entidad ")
            lngSQL.Append("= ")
            ' As in dbCmdSelectInstanciasFirmas, the ids are appended as plain integers and not
            ' through QueryLiteral.
            lngSQL.Append(iIdEntidad)
            lngSQL.Append(" ) And Fecha_Final Is NULL ")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectInstanciasNuevasFirmas IsNot Nothing Then
                dbCmdSelectInstanciasNuevasFirmas.Dispose()
                dbCmdSelectInstanciasNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload that drops the entity filter. It returns every column of all open (Fecha_Final
    ''' NULL) new-signature rows of the element, from any entity, and uses QueryLiteral for the id.
    ''' </summary>
    Public Function dbCmdSelectInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer) As IDbCommand


        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(274)

            lngSQL.Append("Select * ")
            lngSQL.Append("FROM instancias_Nuevas_firmas ")
            lngSQL.Append("WHERE ( id_elemento_firmado = ")
            lngSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado))
            lngSQL.Append(" ) And fecha_Final Is NULL")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectInstanciasNuevasFirmas IsNot Nothing Then
                dbCmdSelectInstanciasNuevasFirmas.Dispose()
                dbCmdSelectInstanciasNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns a single count of new-signature rows that match the element, the entity and the
    ''' signing date exactly. A nonzero count means a matching row already exists. Because the date
    ''' is compared with plain equality, it must equal the stored value as rendered by FromDateTime.
    ''' </summary>
    Public Function dbCmdSelectHayInstanciaNuevaFirma(ByVal iIdElementoFirmado As Integer, _
                                ByVal iIdEntidad As Integer, ByVal dtFechaFirma As DateTime) As IDbCommand

        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(274)
            lngSQL.Append("Select count(*) ")
            lngSQL.Append("FROM instancias_Nuevas_firmas ")
            lngSQL.Append("WHERE  id_elemento_firmado = ")
            lngSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado))
            lngSQL.Append("  And fecha_firma = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFirma))
            lngSQL.Append("  And id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectHayInstanciaNuevaFirma IsNot Nothing Then
                dbCmdSelectHayInstanciaNuevaFirma.Dispose()
                dbCmdSelectHayInstanciaNuevaFirma = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects the open new-signature rows for a file by joining Archivos on the element id. Select
    ''' * over the join returns the columns of both tables, so Id_Elemento_Firmado appears twice in
    ''' each row.
    ''' </summary>
    Public Function dbCmdSelectNuevasFirmasArchivo(ByVal iIdArchivo As Integer) As IDbCommand


        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(274)

            lngSQL.Append("Select * ")
            lngSQL.Append("FROM instancias_Nuevas_firmas ")
            lngSQL.Append("INNER JOIN Archivos On Archivos.Id_Elemento_Firmado = Instancias_nuevas_Firmas.Id_Elemento_Firmado ")
            lngSQL.Append("WHERE ( id_archivo = ")
            lngSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            lngSQL.Append(" ) And fecha_Final Is NULL ")


            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectNuevasFirmasArchivo IsNot Nothing Then
                dbCmdSelectNuevasFirmasArchivo.Dispose()
                dbCmdSelectNuevasFirmasArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the certificate id and signature blob of each instancias_firmas row for the file.
    ''' Archivos links the file to its signed element, and that element links to its signature
    ''' instances. A file with no signatures gives an empty result.
    ''' </summary>
    Public Function dbCmdSelectFirmasDeArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(410)


            lngSQL.Append("Select instancias_firmas.id_certificado , instancias_firmas.firma ")
            ' The parentheses around the first join give the nesting that Access-style OleDb SQL
            ' needs for more than one join, and SQL Server accepts it too.
            lngSQL.Append("FROM ( elementos_firmados ")
            lngSQL.Append("INNER JOIN archivos On elementos_firmados.id_elemento_firmado = archivos.id_elemento_firmado ")
            lngSQL.Append(") ")
            lngSQL.Append("INNER JOIN instancias_firmas On elementos_firmados.id_elemento_firmado ")
            lngSQL.Append("= instancias_firmas.id_elemento_firmado ")
            lngSQL.Append("WHERE ( ( ( archivos.id_archivo ) = ")
            lngSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            lngSQL.Append(" ) ) ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectFirmasDeArchivo IsNot Nothing Then
                dbCmdSelectFirmasDeArchivo.Dispose()
                dbCmdSelectFirmasDeArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the new-style signatures of a file. There is no Fecha_Final filter,
    ''' so closed rows are included unless sFiltro excludes them.
    ''' </summary>
    Public Function dbCmdSelectFirmasDeArchivoNuevasFirmas(ByVal iIdArchivo As Integer, ByVal sFiltro As String) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(410)
            lngSQL.Append("Select instancias_nuevas_firmas.* ")
            lngSQL.Append("FROM ( elementos_firmados ")
            lngSQL.Append("INNER JOIN archivos On elementos_firmados.id_elemento_firmado = archivos.id_elemento_firmado ")
            lngSQL.Append(") ")
            lngSQL.Append("INNER JOIN instancias_nuevas_firmas On elementos_firmados.id_elemento_firmado ")
            lngSQL.Append("= instancias_nuevas_firmas.id_elemento_firmado ")
            lngSQL.Append("WHERE ( ( ( archivos.id_archivo ) = ")
            lngSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            lngSQL.Append(" ) ) ")
            ' sFiltro is appended as raw SQL after And, so it must be a complete condition over
            ' these joined tables. For example, "fecha_final Is NULL" ends the text with "… ) )
            ' And fecha_final Is NULL". An empty string adds nothing.
            If sFiltro <> "" Then
                lngSQL.Append(" And " & sFiltro)
            End If

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectFirmasDeArchivoNuevasFirmas IsNot Nothing Then
                dbCmdSelectFirmasDeArchivoNuevasFirmas.Dispose()
                dbCmdSelectFirmasDeArchivoNuevasFirmas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lngSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Calls the filtered overload with an empty filter, so the result has all new-signature rows
    ''' of the file, open and closed.
    ''' </summary>
    Public Function dbCmdSelectFirmasDeArchivoNuevasFirmas(ByVal iIdArchivo As Integer) As IDbCommand

        Try
            Return dbCmdSelectFirmasDeArchivoNuevasFirmas(iIdArchivo, "")
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Returns id_archivo once for each new-signature row of the file that meets every condition in
    ''' the WHERE clause. An empty result therefore means no such signature exists, and several rows
    ''' mean several matching signatures.
    ''' </summary>
    Public Function dbCmdSelectFirmasGenericasEnCarpetasReququierenFirmaNoOtrosTecnicos(ByVal iIdArchivo As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            lngSQL = New StringBuilder(310)

            lngSQL.Append(" Select   archivos.id_archivo ")
            lngSQL.Append(" From Archivos INNER Join ")
            lngSQL.Append(" Instancias_Nuevas_Firmas On Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado INNER Join ")
            lngSQL.Append(" Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo INNER Join ")
            ' Estructura_Documental is joined to Documentos first. The ON that follows on the next
            ' line then attaches that pair to Estructura_Documental_Archivos through
            ' Id_Estructura.
            lngSQL.Append(" Estructura_Documental INNER Join ")
            lngSQL.Append(" Documentos On Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And Estructura_Documental.Id_Documento = Documentos.Id_Documento ON  ")
            lngSQL.Append(" Estructura_Documental_Archivos.Id_Estructura = Estructura_Documental.Id_Estructura INNER JOIN ")
            lngSQL.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            ' Estructura_Documental is joined a second time, under the alias
            ' Estructura_Documental_Carpetas, to reach the parent entry through
            ' Id_Estructura_Padre. The folder conditions below test that parent and not the
            ' document's own entry.
            lngSQL.Append(" Estructura_Documental AS Estructura_Documental_Carpetas ON Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Carpetas.Id_Estructura LEFT OUTER JOIN ")
            ' The outer join keeps signature rows even when TIPOS_Entidades_Certificadoras has no
            ' matching certifying entity.
            lngSQL.Append(" TIPOS_Entidades_Certificadoras ON Instancias_Nuevas_Firmas.Id_Entidad_Certificadora = TIPOS_Entidades_Certificadoras.Id_Entidad_Certificadora ")
            lngSQL.Append(" WHERE ")
            lngSQL.Append(" Archivos.Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            ' Requires certifying entity 6 and a non-empty Nif_En_Archivo. A NULL Nif_En_Archivo
            ' is also excluded, because comparing NULL with '' is unknown in SQL.
            lngSQL.Append(" And (Instancias_Nuevas_Firmas.Id_Entidad_Certificadora = 6) And (Instancias_Nuevas_Firmas.Nif_En_Archivo <> '') ")
            ' Rows whose NombreCa_En_Archivo equals this exact string are dropped. Documents with
            ' Interterritorial set to 0 or NULL are kept.
            lngSQL.Append(" And (Instancias_Nuevas_Firmas.NombreCa_En_Archivo <> 'ca intermedia del beldaro')   AND (Documentos.Interterritorial = 0 Or Documentos.Interterritorial Is NULL)  ")
            lngSQL.Append(" And (Estructura_Documental_Carpetas.Id_Documentacion In ")
            lngSQL.Append("  (SELECT        TIPOS_Documentacion.Id_Documentacion ")
            lngSQL.Append(" From TIPOS_Grupos_Documentales_Documentacion_Funciones INNER Join  ")
            lngSQL.Append(" TIPOS_Documentacion On TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion  ")
            ' A documentation type passes if it has at least one link to a function other than 36.
            ' For example, a type linked to functions 36 and 12 still passes through its link to
            ' 12.
            lngSQL.Append(" Where (TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Funcion <> 36  ))) ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception

            If dbCmdSelectFirmasGenericasEnCarpetasReququierenFirmaNoOtrosTecnicos IsNot Nothing Then
                dbCmdSelectFirmasGenericasEnCarpetasReququierenFirmaNoOtrosTecnicos.Dispose()
                dbCmdSelectFirmasGenericasEnCarpetasReququierenFirmaNoOtrosTecnicos = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()

        Finally

            lngSQL = Nothing

        End Try
    End Function

#End Region

#Region "RENOVACION"
    ''' <summary>
    ''' Returns every column of certificados_renovacion. An id of -1 means all entities, so no WHERE
    ''' clause is added; for example, 15 adds WHERE id_entidad = 15 instead.
    ''' </summary>
    Public Function dbCmdSelectCertificadoRenovacion(ByVal iIdEntidad As Integer) As IDbCommand
        Dim lngSQL As StringBuilder

        Try
            Dim dtAhora As Date = Date.Now
            lngSQL = New StringBuilder(398)

            lngSQL.Append("Select * ")
            lngSQL.Append("FROM certificados_renovacion ")
            If iIdEntidad <> -1 Then

                lngSQL.Append("WHERE  id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            End If

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception

            If dbCmdSelectCertificadoRenovacion IsNot Nothing Then
                dbCmdSelectCertificadoRenovacion.Dispose()
                dbCmdSelectCertificadoRenovacion = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()

        Finally

            lngSQL = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns one value, the highest id_certificado. On an empty certificados table, SQL MAX
    ''' returns NULL, so the caller reads DBNull instead of a number.
    ''' </summary>
    Public Function dbCmdSelectMaxCertificado() As IDbCommand
        Dim lngSQL As StringBuilder

        Try

            lngSQL = New StringBuilder(398)

            lngSQL.Append("Select max(id_certificado) ")
            lngSQL.Append("FROM certificados ")

            Return Database("DBCentral").NewCommand(lngSQL.ToString)
        Catch ex As Exception

            If dbCmdSelectMaxCertificado IsNot Nothing Then
                dbCmdSelectMaxCertificado.Dispose()
                dbCmdSelectMaxCertificado = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()

        Finally

            lngSQL = Nothing

        End Try
    End Function


#End Region

End Module
