' Builds SQL commands, without running them, against the database registered as "DBCentral". The
' commands cover certificate validity, signed elements, owner records in arq_autorizados, web-user
' credentials and per-user configuration. Each function writes the SQL text into a StringBuilder,
' turns every argument into a literal through that database's QueryLiteral helpers, and returns
' the IDbCommand from NewCommand, which then belongs to the caller. The functions share no state
' beyond the Database("DBCentral") lookup. The parameterless certificate overloads delegate with
' -1, meaning no entity filter. When building fails, the error is written to the server log file
' and LogSavedException is thrown in place of the original exception.
Imports System.Text
Imports System.Data
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Seguridad.Apoyo

Partial Public Module Consultas

#Region "Varios"


    ''' <summary>
    ''' Counts the renewal-certificate rows of one entity, so the caller reads a single scalar: 0
    ''' means certificados_renovacion has no row for it. count(id_certificado) skips rows whose
    ''' id_certificado is NULL.
    ''' </summary>
    Public Function dbCmdSelectExisteCertificadoRenovado(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing

        Try

            ' 154 is only the starting capacity; the StringBuilder grows if the text is longer, so
            ' changing the SQL needs no change here.
            sb = New StringBuilder(154)

            sb.Append("Select count(id_certificado) ")
            sb.Append("FROM certificados_renovacion ")
            ' The entity id goes through QueryLiteral.FromNumber, so it is written in the numeric
            ' literal form of the DBCentral provider instead of plain string formatting.
            sb.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            ' If a command was already created, it is disposed here, because on failure the caller
            ' never receives it and could not release it.
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            ' Only the log file keeps the original exception; the caller gets a LogSavedException
            ' with none of these details attached.
            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            ' Clearing sb only drops the local reference and does not touch the command being
            ' returned.
            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Devuelve certificados vigentes para una entidad
    ''' </summary>
    ''' <param name="iIdEntidad">Entidad</param>
    ''' <returns>IDbCommand</returns>
    Public Function dbCmdSelectCertificadosVigentes(ByVal iIdEntidad As Integer) As IDbCommand
        ' Certificates count as valid when fecha_inicio_validez <= now <= fecha_fin_validez, with
        ' both ends inclusive. Rows can also be limited to one entity plus the rows stored under
        ' entity 0.
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing
        Dim sFecha As String
        Dim dFecha As System.DateTime


        Try
            ' Now is read once and used for both bounds, so both comparisons refer to the same
            ' instant. That instant is the time the command is built, not the time it runs.
            dFecha = Now
            sb = New StringBuilder(154)

            sb.Append("Select * ")
            sb.Append("FROM certificados ")
            sb.Append("WHERE ")
            ' Both dates pass through FromDateTime, so the provider's date-time literal format
            ' applies and no culture-dependent string conversion is involved.
            sb.Append(" ( fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(dFecha) & ") ")
            sb.Append(" And ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(dFecha) & " )")
            ' -1 is the value the parameterless overload passes to mean all entities. Any other
            ' value, including 0, adds the filter.
            If iIdEntidad <> -1 Then
                ' With the filter, rows of entity 0 are returned together with the entity's own
                ' rows. For example, iIdEntidad = 7 yields id_entidad In (0, 7). Passing 0 yields
                ' In (0, 0), so only entity 0 rows match.
                sb.Append(" And ( id_entidad In (0, " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & ")) ")
            End If
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Devuelve todos los certificados vigentes
    ''' </summary>
    ''' <returns>IDbCommand</returns>
    Public Function dbCmdSelectCertificadosVigentes() As IDbCommand
        Try
            ' Passing -1 skips the entity clause, so every certificate valid at this moment is
            ' returned. A failure inside the call arrives here already as LogSavedException; this
            ' catch logs it again and throws a new LogSavedException.
            Return dbCmdSelectCertificadosVigentes(-1)

        Catch exc As Exception

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Devuelve certificados de renovación vigentes para una entidad
    ''' </summary>
    ''' <param name="iIdEntidad">Entidad</param>
    ''' <returns>IDbCommand</returns>
    Public Function dbCmdSelectCertificadosRenovacionVigentes(ByVal iIdEntidad As Integer) As IDbCommand
        ' Applies the same inclusive validity window as dbCmdSelectCertificadosVigentes, but to
        ' certificados_renovacion.
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing
        Dim sFecha As String
        Dim dFecha As System.DateTime


        Try
            ' A single Now value serves both bounds, for the same reason as in the certificados
            ' query.
            dFecha = Now
            sb = New StringBuilder(154)

            sb.Append("Select * ")
            sb.Append("FROM certificados_renovacion ")
            sb.Append("WHERE ")
            sb.Append(" ( fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(dFecha) & ") ")
            sb.Append(" And ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(dFecha) & " )")

            ' -1 again means no entity filter and is what the parameterless overload passes.
            If iIdEntidad <> -1 Then
                ' Unlike the certificados query, this filter is plain equality, so entity 0 rows
                ' are not added. For example, iIdEntidad = 7 returns only id_entidad = 7.
                sb.Append(" And ( id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & ") ")
            End If
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Devuelve todos los certificados renovación vigentes
    ''' </summary>
    ''' <returns>IDbCommand</returns>
    Public Function dbCmdSelectCertificadosRenovacionVigentes() As IDbCommand

        Try
            ' Delegates with -1, so every renewal certificate valid now is returned. Errors from
            ' the inner call are logged a second time here before a new LogSavedException is
            ' thrown.
            Return dbCmdSelectCertificadosRenovacionVigentes(-1)

        Catch exc As Exception

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Sets ultima_modificacion_fecha to the current time for one certificate. If the certificate
    ''' has no row, the UPDATE affects zero rows and raises no error.
    ''' dbCmdInsertCertificadosUltimaModificacionFecha, below, creates such a row with the same kind
    ''' of timestamp.
    ''' </summary>
    Public Function dbCmdUpdateCertificadosUltimaModificacionFecha(ByVal iIdCertificado As String) As IDbCommand
        Dim sb As StringBuilder
        Dim cmdUpdate As IDbCommand = Nothing

        Try

            ' A capacity of 5 is far below the text length; the StringBuilder simply grows as
            ' parts are appended.
            sb = New StringBuilder(5)
            sb.Append("UPDATE certificados_Ultima_Modificacion Set  ")
            ' Now is captured when the command is built. If the caller runs the command later, the
            ' stored date is the build time, not the execution time.
            sb.Append(" ultima_modificacion_fecha = " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            ' The certificate id arrives as a String and is still written through FromNumber, so
            ' it has to hold a number's text.
            sb.Append("WHERE Id_certificado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & "")

            cmdUpdate = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdUpdate Is Nothing Then
                cmdUpdate.Dispose()
                cmdUpdate = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdUpdate
    End Function
    ''' <summary>
    ''' Adds the certificados_Ultima_Modificacion row for one certificate, stamped with the
    ''' build-time value of Now, the same way the update above stamps it.
    ''' </summary>
    Public Function dbCmdInsertCertificadosUltimaModificacionFecha(ByVal iIdCertificado As String) As IDbCommand
        Dim sb As StringBuilder
        Dim cmdInsert As IDbCommand = Nothing

        Try
            sb = New StringBuilder(5)

            sb.Append("INSERT INTO certificados_Ultima_Modificacion  (id_certificado,ultima_modificacion_fecha) ")
            ' The column order in the VALUES list matches the column list above: the certificate
            ' id first, then the date.
            sb.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & "," & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ") ")

            cmdInsert = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdInsert
    End Function

    ''' <summary>
    ''' Sets id_elemento_firmado_Forzar_Envio to 1 only on instancias_firmas rows that match both
    ''' the signed element and the certificate. Rows of the same element under other certificates
    ''' are left unchanged.
    ''' </summary>
    Public Function dbCmdUpdateInstanciasFirmasMarcarElementoFirmadoParaEnvioForzado(ByVal iIdelementoFirmado As Integer, ByVal iIdCertificado As Integer) As IDbCommand
        ' Here the StringBuilder is created at declaration, outside the Try, unlike most functions
        ' in this module.
        Dim sb As New StringBuilder(127)
        Dim cmdUpdate As IDbCommand = Nothing

        Try
            sb.Append("UPDATE instancias_firmas Set id_elemento_firmado_Forzar_Envio=1")
            sb.Append(" WHERE id_elemento_firmado=" & Database("DBCentral").QueryLiteral.FromNumber(iIdelementoFirmado))
            sb.Append(" And id_certificado=" & Database("DBCentral").QueryLiteral.FromNumber(iIdCertificado))

            cmdUpdate = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdUpdate Is Nothing Then
                cmdUpdate.Dispose()
                cmdUpdate = Nothing
            End If

            ' This logger call also passes exc.Message as an extra argument, as the
            ' Elementos_Firmados insert does. The other functions here pass only the exception.
            Log.Server.LogServer.SaveErrorInLogFile(exc, New String() {exc.Message})
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdUpdate
    End Function


    ''' <summary>
    ''' Returns every row and column of TIPOS_Entidades_Certificadoras, with no filter or ordering.
    ''' </summary>
    Public Function dbCmdSelectTiposEntidadesCertificadoras() As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing

        Try
            sb = New StringBuilder(398)
            sb.Append("Select * ")
            sb.Append("FROM TIPOS_Entidades_Certificadoras ")

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Returns the Id_Elemento_Firmado of one row of Archivos. The result set is empty when the
    ''' Id_Archivo does not exist.
    ''' </summary>
    Public Function dbCmdSelectIdElementoFirmado(ByVal iIdArchivo As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing

        Try
            sb = New StringBuilder(398)
            sb.Append("Select Id_Elemento_Firmado ")
            sb.Append("FROM Archivos ")
            sb.Append("WHERE Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))


            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Builds an INSERT whose first column is always id_Elemento_Firmado; sInsertInto and
    ''' sInsertValues are appended exactly as received. Each must therefore begin with a comma and
    ''' list columns and values in the same order, with values already written as SQL literals. For
    ''' example, id 5, sInsertInto ", a, b" and sInsertValues ", 1, 'x'" produce INSERT INTO
    ''' Elementos_Firmados ( id_Elemento_Firmado , a, b ) VALUES ( 5 , 1, 'x') .
    ''' </summary>
    Public Function m_dbCmdInsertDatosElementosFirmados(ByVal iIdElementoFirmado As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
        Dim sb As New StringBuilder(198)
        Dim cmdInsert As IDbCommand = Nothing

        Try
            sb.Append("INSERT INTO Elementos_Firmados ( id_Elemento_Firmado ")
            sb.Append(sInsertInto)
            ' Only the element id passes through QueryLiteral here; nothing in sInsertValues is
            ' converted.
            sb.Append(" ) VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sb.Append(sInsertValues)
            sb.Append(") ")
            cmdInsert = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc, New String() {exc.Message})
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdInsert
    End Function

    ''' <summary>
    ''' Returns id_colegiado from every arq_autorizados row with espropietario=1. The result can
    ''' have zero, one or several rows, and the caller handles whichever occurs.
    ''' </summary>
    Public Function dbCmdSelectNumColArqAutorizado() As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing

        Try
            sb = New StringBuilder(147)
            sb.Append("Select arq_autorizados.id_colegiado ")
            sb.Append("FROM arq_autorizados ")
            sb.Append("WHERE arq_autorizados.espropietario=1 ")

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function

    ''' <summary>
    ''' Uses the same espropietario=1 filter as dbCmdSelectNumColArqAutorizado but returns
    ''' id_entidad.
    ''' </summary>
    Public Function dbCmdSelectEntidadArqAutorizado() As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing

        Try
            sb = New StringBuilder(147)
            sb.Append("Select arq_autorizados.id_entidad ")
            sb.Append("FROM arq_autorizados ")
            sb.Append("WHERE arq_autorizados.espropietario=1 ")

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function
    ''' <summary>
    ''' Uses the same espropietario=1 filter and takes nif through an inner join. Owner rows without
    ''' a matching Datos_Entidades_Entidades row are therefore left out of the result.
    ''' </summary>
    Public Function dbCmdSelectNifColArqAutorizado() As IDbCommand
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing


        Try
            sb = New StringBuilder(147)
            sb.Append("Select nif ")
            sb.Append("FROM arq_autorizados inner join Datos_Entidades_Entidades On arq_autorizados.id_entidad=Datos_Entidades_Entidades.id_entidad ")
            sb.Append("WHERE arq_autorizados.espropietario=1 ")

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

            sb = Nothing
        End Try

        Return cmdSelect
    End Function
#End Region 'Varios

#Region "Usuarios Web"

    ''' <summary>
    ''' Counts Validacion_Usuarios rows where both Usuario and Contrasinal equal the given values,
    ''' so 0 means no match. The password is compared exactly as passed, so it must be in the same
    ''' form as the stored Contrasinal.
    ''' </summary>
    Friend Function dbCmdUsuarioWeb(ByVal sLogin As String, ByVal sPass As String) As IDbCommand

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" Select count(id)")
            sb.Append(" FROM [Validacion_Usuarios] ")
            ' Login and password both pass through QueryLiteral.FromString, so quoting and
            ' escaping follow the DBCentral provider.
            sb.Append("WHERE [Usuario] =  " & Database("DBCentral").QueryLiteral.FromString(sLogin))
            sb.Append(" AND [Contrasinal] = " & Database("DBCentral").QueryLiteral.FromString(sPass))
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Returns the stored contrasinal for a login instead of comparing it, so any comparison
    ''' happens in the caller. The result is empty when the login is unknown, with one row per
    ''' matching Usuario.
    ''' </summary>
    Friend Function dbCmdUsuarioWebPasswordMd5(ByVal sLogin As String) As IDbCommand

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" Select contrasinal ")
            sb.Append(" FROM [Validacion_Usuarios] ")
            sb.Append("WHERE [Usuario] =  " & Database("DBCentral").QueryLiteral.FromString(sLogin))
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Returns all columns of the Validacion_Usuarios_Claves rows whose ClientID and ClientSecret
    ''' both match. An empty result means the pair is not registered.
    ''' </summary>
    Friend Function dbCmdSelectDatosDeClavesClienteWeb(ByVal sClaveClienteId As String, ByVal sClaveSecretId As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosDeClavesClienteWeb
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" SELECT * ")
            sb.Append(" FROM [Validacion_Usuarios_Claves] ")
            sb.Append("WHERE [ClientID] =  " & Database("DBCentral").QueryLiteral.FromString(sClaveClienteId))
            sb.Append(" AND [ClientSecret] = " & Database("DBCentral").QueryLiteral.FromString(sClaveSecretId))
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Counts the credential rows that match both the ClientID and the UserId, so 0 means the pair
    ''' is not registered.
    ''' </summary>
    Friend Function dbCmdSelectDatosDeUsuarioYClaveClienteWeb(ByVal sUserId As String, ByVal sClaveClienteId As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosDeUsuarioYClaveClienteWeb
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" SELECT count(userid) ")
            sb.Append(" FROM [Validacion_Usuarios_Claves] ")
            sb.Append("WHERE [ClientID] =  " & Database("DBCentral").QueryLiteral.FromString(sClaveClienteId))
            sb.Append(" AND [UserId] = " & Database("DBCentral").QueryLiteral.FromString(sUserId))
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function


    ''' <summary>
    ''' An Integer overload with the same name: a call with an Integer argument comes here instead
    ''' of the two-String version. It counts credential rows for one Id_Colegiado, whatever their
    ''' ClientID.
    ''' </summary>
    Friend Function dbCmdSelectDatosDeUsuarioYClaveClienteWeb(ByVal sIdColegiado As Integer) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosDeUsuarioYClaveClienteWeb
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" SELECT count(userid) ")
            sb.Append(" FROM [Validacion_Usuarios_Claves] ")
            sb.Append("WHERE [Id_Colegiado] =  " & Database("DBCentral").QueryLiteral.FromString(sIdColegiado))

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Returns the validated user's data only when Usuario and Contrasinal both match. A row
    ''' appears only when the user has a Validacion_Usuarios_Claves row and that row's Id_Colegiado
    ''' exists in ARQ_Colegiados.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuarioValidadoWeb(ByVal sUsername As String, ByVal sPassword As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosUsuarioValidadoWeb
        ' Fecha creación: 20110525
        ' -----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing


        Try

            ' The FROM clause nests joins. Claves INNER JOIN Usuarios INNER JOIN ARQ_Colegiados is
            ' the kept side of a RIGHT OUTER JOIN, and the entity tables hang off
            ' Validacion_Usuarios.IdEntidad. When entity data is missing, the user's row still
            ' comes back, with NULL entity columns.
            sb = New StringBuilder()

            sb.Append(" Select Validacion_Usuarios.Id, Validacion_Usuarios.Usuario, Validacion_Usuarios_Claves.Id_Colegiado, Validacion_Usuarios_Claves.Es_Usuario_Delegado, Validacion_Usuarios_Claves.Es_Sociedad, ")
            sb.Append(" Validacion_Usuarios_Claves.Mail, Validacion_Usuarios_Claves.Fecha_Ultima_Conexion, Validacion_Usuarios_Claves.ClientID, Validacion_Usuarios_Claves.ClientSecret, ")
            ' Nombre builds a person's full name, with a NULL apellido2 replaced by an empty
            ' string and the trailing space trimmed. For example, 'A', 'B', NULL gives 'A B ',
            ' trimmed to 'A B'. Under SQL Server's default NULL concatenation, a NULL person
            ' Nombre or apellido1 makes the whole expression NULL, so the organism's Nombre is
            ' used instead.
            sb.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad, COALESCE(RTrim(DATOS_ENTIDADES_Personas.Nombre + ' ' + apellido1 + ' ' + COALESCE(apellido2, '')), DATOS_ENTIDADES_Organismos.Nombre) AS Nombre ")
            sb.Append(" From DATOS_ENTIDADES_Personas RIGHT OUTER Join ")
            sb.Append(" DATOS_ENTIDADES_Entidades On DATOS_ENTIDADES_Personas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER Join ")
            sb.Append(" DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad RIGHT OUTER Join ")
            sb.Append(" Validacion_Usuarios_Claves INNER Join ")
            sb.Append(" Validacion_Usuarios On Validacion_Usuarios_Claves.UserID = Validacion_Usuarios.Id INNER Join ")
            ' This final ON belongs to the RIGHT OUTER JOIN opened before
            ' Validacion_Usuarios_Claves. It ties the entity chain to the nested user join through
            ' IdEntidad.
            sb.Append(" ARQ_Colegiados On Validacion_Usuarios_Claves.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ON DATOS_ENTIDADES_Entidades.Id_Entidad = Validacion_Usuarios.IdEntidad ")
            sb.Append("WHERE Validacion_Usuarios.Usuario =  " & Database("DBCentral").QueryLiteral.FromString(sUsername))
            sb.Append(" AND Contrasinal = " & Database("DBCentral").QueryLiteral.FromString(sPassword))

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Looks up entity, NIF, current colegiado and name data by user name alone, with no password
    ''' check. The inner joins return no row unless the user's entity is also in ARQ_Colegiados.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuarioValidadoWebPeritos(ByVal sUsuario As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosUsuarioValidadoWebPeritos
        ' Fecha creación: 20110525
        '-----------------------------------------------------------------------------------------------------------------------------------------
        Dim sb As StringBuilder
        Dim cmdSelect As IDbCommand = Nothing


        Try
            sb = New StringBuilder()

            sb.Append(" Select DATOS_ENTIDADES_Entidades.Id_Entidad, DATOS_ENTIDADES_Entidades.NIF, Id_Colegiado_Actual as Id_Colegiado,COALESCE(DATOS_ENTIDADES_Personas.Nombre, DATOS_ENTIDADES_Organismos.Nombre) As Nombre,  ")
            sb.Append(" DATOS_ENTIDADES_Personas.Apellido1, DATOS_ENTIDADES_Personas.Apellido2, ")
            ' The Mail column takes one address among the entity's mails with fecha_final NULL and
            ' id_tipo_mail 1 or 3. With no ORDER BY, which address comes back when several qualify
            ' is not fixed. The column is NULL when none qualify.
            sb.Append(" (select top 1 DATOS_ENTIDADES_Mail.Mail from Datos_entidades_entidades_mail inner join datos_entidades_mail on  Datos_entidades_entidades_mail.id_mail=datos_entidades_mail.id_mail ")
            sb.Append(" where fecha_final Is null And id_tipo_mail In (1, 3) And id_entidad = datos_entidades_entidades.id_entidad) As Mail ")
            sb.Append(" From Validacion_Usuarios INNER Join ")
            sb.Append(" DATOS_ENTIDADES_Entidades On Validacion_Usuarios.IdEntidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER Join ")
            sb.Append(" ARQ_Colegiados On DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad LEFT OUTER Join ")
            sb.Append(" DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER Join ")
            sb.Append(" DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            ' If(sUsuario, "") turns Nothing into an empty string, so FromString always receives a
            ' String.
            sb.Append(" where usuario =  " & Database("DBCentral").QueryLiteral.FromString(If(sUsuario, "")))


            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Reads a configuration row straight by Usuarios_Configuraciones.id. Calls with an Integer
    ''' argument go to the overload below, which finds the row through the user's entity instead.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuarioConfiguraciones(ByVal sid As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función: dbCmdSelectDatosUsuarioConfiguraciones
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" Select Id, Id_Idioma_Predefinido As Idioma_Predefinido, Envio_Administracion, Numero_Trabajos_Acciones_Pendientes ")
            sb.Append(" FROM Usuarios_Configuraciones  ")
            ' The id is written as a string literal, so it has to match the stored id column
            ' exactly as text.
            sb.Append("WHERE id =  " & Database("DBCentral").QueryLiteral.FromString(sid))

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Devuelve las configuraciones del usuario.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuarioConfiguraciones(ByVal iIdEntidadUsuario As Integer) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función: dbCmdSelectDatosUsuarioConfiguraciones
        ' Fecha modificación:
        ' 20131000 Se selecciona el nuevo campo Incluir_Codigo_Estudio_En_Resultados
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        ' Joins Usuarios_Configuraciones to Validacion_usuarios on equal id and filters on the
        ' user's identidad, so one entity with several users can return several rows.
        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()
            ' Unlike the String overload, this query also returns
            ' Incluir_Codigo_Estudio_En_Resultados.
            sb.Append(" Select Usuarios_Configuraciones.Id, Usuarios_Configuraciones.Id_Idioma_Predefinido As Idioma_Predefinido, Usuarios_Configuraciones.Envio_Administracion, Usuarios_Configuraciones.Numero_Trabajos_Acciones_Pendientes, Incluir_Codigo_Estudio_En_Resultados ")
            sb.Append(" FROM Usuarios_Configuraciones inner join Validacion_usuarios on  Usuarios_Configuraciones.id=Validacion_usuarios.id ")
            sb.Append("WHERE Validacion_usuarios.identidad =  " & Database("DBCentral").QueryLiteral.FromString(iIdEntidadUsuario))

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Returns the current language id stored for a session token in
    ''' Validacion_Usuarios_TokensManager. The result is empty when the token is not present.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuarioSesion(ByVal sTokenKey As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función:  dbCmdSelectDatosUsuarioSesion
        ' Fecha creación: 20110528
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" Select id_idioma_actual ")
            sb.Append(" FROM Validacion_Usuarios_TokensManager  ")
            sb.Append("WHERE TokenKey =  " & Database("DBCentral").QueryLiteral.FromString(sTokenKey))

            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Creates a user's configuration row with fixed starting values: Id_Idioma_Predefinido 2,
    ''' Envio_Administracion 0 and Numero_Trabajos_Acciones_Pendientes 50. The
    ''' dbCmdSelectDatosUsuarioConfiguraciones overloads above read these values back through the
    ''' same id.
    ''' </summary>
    Friend Function dbCmdInsertDatosUsuarioConfiguraciones(ByVal sid As String) As IDbCommand
        '-----------------------------------------------------------------------------------------------------------------------------------------
        ' Función: dbCmdInsertDatosUsuarioConfiguraciones
        '-----------------------------------------------------------------------------------------------------------------------------------------

        Dim sb As StringBuilder

        Dim cmdSelect As IDbCommand = Nothing


        Try

            sb = New StringBuilder()


            sb.Append(" INSERT INTO Usuarios_Configuraciones (id, Id_Idioma_Predefinido, Envio_Administracion, Numero_Trabajos_Acciones_Pendientes, ultima_modificacion_fecha) ")
            ' If(sid, "") turns Nothing into an empty string before quoting. The three numbers
            ' after it are written as literal values and follow the column order of the INSERT
            ' list.
            sb.Append(" values (" & Database("DBCentral").QueryLiteral.FromString(If(sid, "")) & ",2, 0,50, ")
            ' The modification date uses QueryLiteral.FromDate, not the FromDateTime used
            ' elsewhere in this module, and it is taken from Now when the command is built.
            sb.Append(Database("DBCentral").QueryLiteral.FromDate(Now) & " ) ")
            cmdSelect = Database("DBCentral").NewCommand(sb.ToString)


        Catch exc As Exception

            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return cmdSelect

    End Function

#End Region 'Usuarios Web

End Module
