' Builds, without running, the SQL commands that insert and update addresses, bank accounts and
' entities in the "DBCentral" database, and the queries that find banks, branch offices, a
' college's entity, address details and row counts. Each method writes its SQL text into a
' StringBuilder, turns each value into a literal through QueryLiteral, and passes the text to
' NewCommand; the caller gets the command back and must run it and dispose of it. On any error,
' the method disposes of any command it has already built, writes the error to the log through
' LogServer, and throws LogSavedException in its place, so callers only ever see that exception
' type. Shorter overloads call the full version with neutral arguments: Nothing for the address
' alias, and 0 for the expediente and documento filters. ListaIdsComoLiteral checks a
' comma-separated list of ids and rebuilds it before it goes into an IN clause.
Imports System.Data
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents


Partial Public Module Consultas

    ''' <summary>
    ''' Permite realizar la inserción de un domicilio de una entidad en la tabla DATOS_Domicilios
    ''' </summary>
    ''' <param name="iIdDomicilio">Identificador del domicilio</param>
    ''' <param name="sCalle">Nombre de calle</param>
    ''' <param name="iIdMunicipio">Identificador del Municipio</param>
    ''' <param name="sAlias">Alias del domicilio</param>
    ''' <param name="oAuditValues">Valores del usario y ip que ha realizado la inserción</param>
    ''' <returns>Objeto de comando para su ejecución en una transacción</returns>
    ''' <remarks>El cierre o eliminación de la conexión debe ser realizado por la función
    ''' que solicita la ejecución del comando.</remarks>
    Friend Function dbCmdInsertDatosDomicilios(ByVal iIdDomicilio As String, ByVal sCalle As String, _
             ByVal sNumero As String, ByVal sPiso As String, ByVal sCP As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number, ByVal dtFechaInicial As Date, ByVal sAlias As String, ByVal oAuditValues As Object()) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            Dim sInsertSentence As String = ""
            Dim sValuesSentence As String = ""

            ' The audit column list and the audit values list are either both fetched, the values
            ' coming from oAuditValues, or both left empty, so the column count and the value
            ' count in the statement stay equal.
            If Audit.IsAuditColumnsPresent Then
                sInsertSentence = Audit.GetSqlInsertIntoStringForAuditColumns()
                sValuesSentence = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(250)

            sbSQL.Append("INSERT INTO datos_Domicilios(id_domicilio,calle,Numero,piso,codigo_postal,id_Municipio,id_Localidad ")
            ' The alias column is added only when sAlias is not Nothing, and the values list below
            ' uses the same test, so the columns and values stay matched; an empty string still
            ' counts as present and is inserted.
            If sAlias IsNot Nothing Then
                ' The audit fragment goes straight after the last column name with nothing between
                ' them, so it must start with its own comma or be empty; the parenthesis then
                ' closes the column list.
                sbSQL.Append(" ,alias " & sInsertSentence & ")")
            Else
                sbSQL.Append(" " & sInsertSentence & ")")
            End If
            ' Values follow the column order exactly: domicilio id, calle, Numero, piso,
            ' codigo_postal, municipio, localidad, then alias if present; the text fields go
            ' through FromString so the database string literal rules apply to them.
            sbSQL.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " , " & Database("DBCentral").QueryLiteral.FromString(sCalle) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sNumero) & " , " & Database("DBCentral").QueryLiteral.FromString(sPiso) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCP) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iIdMunicipio) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdLocalidad))
            If sAlias IsNot Nothing Then
                sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sAlias))
            End If
            ' The audit values are appended after the last data value, which keeps them in the
            ' same position as the audit columns in the column list; the parenthesis closes
            ' VALUES.
            sbSQL.Append(" " & sValuesSentence & " ) ")

            ' The command is only created here; it runs when the caller executes it, so the SQL
            ' text is fixed at this point.
            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            ' Disposing of a partly built command before the LogSavedException is thrown means the
            ' caller never receives a command object after a failure.
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' This runs on success and on failure alike; the return below runs only when no
            ' exception was thrown.
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Permite realizar la inserción de un domicilio de una entidad en la tabla DATOS_Domicilios
    ''' </summary>
    ''' <param name="iIdDomicilio">Identificador del domicilio</param>
    ''' <param name="sCalle">Nombre de calle</param>
    ''' <param name="iIdMunicipio">Identificador del Municipio</param>
    ''' <param name="oAuditValues">Valores del usario y ip que ha realizado la inserción</param>
    ''' <returns>Objeto de comando para su ejecución en una transacción</returns>
    ''' <remarks>El cierre o eliminación de la conexión debe ser realizado por la función
    ''' que solicita la ejecución del comando.</remarks>
    Friend Function dbCmdInsertDatosDomicilios(ByVal iIdDomicilio As String, ByVal sCalle As String, _
         ByVal sNumero As String, ByVal sPiso As String, ByVal sCP As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number, ByVal dtFechaInicial As Date, ByVal oAuditValues As Object()) As IDbCommand

        Try
            ' Passing Nothing as the alias makes the full overload leave the alias column out of
            ' the INSERT altogether, instead of writing a null literal for it.
            Return dbCmdInsertDatosDomicilios(iIdDomicilio, sCalle, sNumero, sPiso, sCP, iIdMunicipio, iIdLocalidad, dtFechaInicial, Nothing, oAuditValues)
        Catch exc As Exception
            ' Any exception that reaches here, including the LogSavedException thrown by the full
            ' overload after its own logging, is logged here and replaced by a new
            ' LogSavedException.
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Changes only the start and end dates of the row that links one entity to one bank account;
    ''' sAuditUpdateValues is appended word for word between the last SET item and WHERE, so it must
    ''' be empty or begin with a comma.
    ''' </summary>
    Friend Function dbCmdUpdateEntidadCuentaBancaria(ByVal iIdEntidad As Integer, ByVal iIdCuenta As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sAuditUpdateValues As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(250)

            sbSQL.Append("UPDATE datos_Entidades_Entidades_cuentas_bancarias Set ")
            sbSQL.Append("Fecha_Inicial = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sbSQL.Append(", Fecha_Final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sbSQL.Append(sAuditUpdateValues)
            ' Both keys are required in the WHERE clause, so only the row for this particular
            ' entity and account pair is updated.
            sbSQL.Append(" WHERE " & "Id_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append(" And " & "Id_cuenta = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCuenta) & " ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Inserts a bank account row; sAuditInsertInto is added to the column list and
    ''' sAuditInsertValues to the values list, so the caller must supply them as a matching pair,
    ''' each empty or each starting with its own comma.
    ''' </summary>
    Friend Function dbCmdInsertCuentaBancaria(ByVal iIdCuenta As Integer, ByVal iIdEntidadOficina As Integer, ByVal sDC As String, ByVal sCuenta As String, ByVal sCuentaCompleta As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(250)

            sbSQL.Append("INSERT INTO datos_Entidades_cuentas_bancarias" & " ( id_cuenta, id_entidad_oficina, numero_dc, numero_cuenta, cuenta_completa " & sAuditInsertInto & ")")
            sbSQL.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdCuenta))
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidadOficina))
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sDC))
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCuenta))
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCuentaCompleta))
            ' The audit values must sit last because the audit columns were appended last in the
            ' column list.
            sbSQL.Append(" " & sAuditInsertValues & " ) ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            ' The single-line If disposes of the command only when it exists; the assignment on
            ' the next line always runs, which has the same effect as the block form used
            ' elsewhere.
            If Not oCommand Is Nothing Then oCommand.Dispose()
            oCommand = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' The account is found by id_cuenta alone, and every data column is rewritten each time, so
    ''' the caller must pass the current values of any fields it is not changing.
    ''' </summary>
    Friend Function dbCmdUpdateCuentaBancaria(ByVal iIdCuenta As Integer, ByVal iIdEntidadOficina As Integer, ByVal sDC As String, ByVal sCuenta As String, ByVal sCuentaCompleta As String, ByVal sAuditUpdateValues As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(250)

            sbSQL.Append("UPDATE datos_Entidades_cuentas_bancarias Set ")
            sbSQL.Append("id_Entidad_Oficina = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidadOficina) & " ")
            sbSQL.Append(", numero_dc = " & Database("DBCentral").QueryLiteral.FromString(sDC) & " ")
            sbSQL.Append(", numero_cuenta= " & Database("DBCentral").QueryLiteral.FromString(sCuenta) & " ")
            sbSQL.Append(", cuenta_completa= " & Database("DBCentral").QueryLiteral.FromString(sCuentaCompleta) & " ")
            ' The audit fragment falls between the last SET item and WHERE, so it must be empty or
            ' begin with a comma.
            sbSQL.Append(sAuditUpdateValues)
            sbSQL.Append(" WHERE ")
            sbSQL.Append(" Id_cuenta = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCuenta) & " ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCommand Is Nothing Then oCommand.Dispose()
            oCommand = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function


    ''' <summary>
    ''' The three tables are joined by WHERE conditions on the entity id, so a bank is returned only
    ''' if it also has rows in organismos and entidades. Select * returns the columns of all three
    ''' tables, including one id_entidad from organismos and one from entidades.
    ''' </summary>
    Friend Function dbCmdSelectBancoCodigoEntidad(ByVal sCodigoEntidad As String) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(192)

            sbSQL.Append("Select * ")
            sbSQL.Append("FROM datos_entidades_bancos, datos_entidades_organismos, datos_entidades_entidades ")
            ' numero_entidad is compared as a string literal, so "0123" and "123" are different
            ' codes; leading zeros are significant.
            sbSQL.Append("WHERE numero_entidad = " & Database("DBCentral").QueryLiteral.FromString(sCodigoEntidad) & " ")
            sbSQL.Append(" And datos_entidades_bancos.id_entidad_banco=datos_entidades_organismos.id_entidad ")
            sbSQL.Append(" And datos_entidades_organismos.id_entidad=datos_entidades_entidades.id_entidad ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    ''' <summary>
    ''' The same bank-to-organismo-to-entidad chain as the previous query, with the office table
    ''' added and joined by id_entidad_banco; one row comes back for each matching office.
    ''' </summary>
    Friend Function dbCmdSelectBancoOficinaCodigoEntidad(ByVal iIdEntidadBanco As Integer, ByVal sCodigoOficina As String) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(192)

            sbSQL.Append("Select * ")
            sbSQL.Append("FROM datos_entidades_bancos, datos_entidades_organismos, datos_entidades_entidades, datos_entidades_bancos_Oficinas ")
            ' The integer bank id is turned into text with CStr and written as a string literal,
            ' so 12 is written as the quoted text "12".
            sbSQL.Append("WHERE datos_entidades_bancos_Oficinas.id_entidad_Banco = " & Database("DBCentral").QueryLiteral.FromString(CStr(iIdEntidadBanco)) & " ")
            ' When sCodigoOficina is Nothing there is no office filter and every office of the
            ' bank is returned; an empty string still adds the filter.
            If Not sCodigoOficina Is Nothing Then sbSQL.Append(" And numero_oficina = " & Database("DBCentral").QueryLiteral.FromString(sCodigoOficina) & " ")
            sbSQL.Append(" And datos_entidades_bancos.id_entidad_banco=datos_entidades_bancos_oficinas.id_entidad_banco ")
            sbSQL.Append(" And datos_entidades_bancos.id_entidad_banco=datos_entidades_organismos.id_entidad ")
            sbSQL.Append(" And datos_entidades_organismos.id_entidad=datos_entidades_entidades.id_entidad ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function
    ''' <summary>
    ''' Sets only Fecha_Final on the economic-channel operation rows for this entity and account
    ''' pair; the start dates are not changed, and the audit fragment must be empty or start with a
    ''' comma.
    ''' </summary>
    Friend Function dbCmdUpdateFechaFinalOperacionesCanalesEconomicosCuentaBancariaEntidad(ByVal iIdEntidad As Integer, ByVal iIdCuenta As String, ByVal dtFechaFinal As Date, ByVal sAuditUpdateValues As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(250)

            sbSQL.Append("UPDATE DATOS_ENTIDADES_Operaciones_Canales_Economicos Set ")
            sbSQL.Append(" Fecha_Final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sbSQL.Append(sAuditUpdateValues)
            sbSQL.Append(" WHERE " & "Id_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append(" And " & "Id_cuenta = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCuenta) & " ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Has no WHERE clause, so every row of arq_autorizados is returned as a pair of colegiado id
    ''' and entity id.
    ''' </summary>
    Friend Function dbCmdSelectEntidadesArqAutorizadas() As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(147)

            sbSQL.Append("Select arq_autorizados.id_colegiado,arq_autorizados.id_entidad ")
            sbSQL.Append("FROM arq_autorizados ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function
    ''' <summary>
    ''' Finds the entity id of a college from its code; the join with organismos (alias DEO) adds no
    ''' columns, but it keeps out entities that have no organismo row.
    ''' </summary>
    Friend Function dbCmdSelectIdEntidadDeColegio(ByVal sIdCodigoColegio As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(394)
            sbSQL.Append("Select dee.id_entidad ")
            sbSQL.Append("FROM datos_entidades_entidades As dee , datos_entidades_organismos As ")
            sbSQL.Append("DEO , datos_entidades_colegios As doc ")
            sbSQL.Append("WHERE doc.codigo_colegio =")
            ' The college code is compared as a string literal, so its exact text, including any
            ' leading zeros, must match.
            sbSQL.Append(Database("DBCentral").QueryLiteral.FromString(sIdCodigoColegio))
            sbSQL.Append(" And dee.id_entidad ")
            sbSQL.Append("= deo.id_entidad And dee.id_entidad = doc.id_entidad_colegio ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCommand Is Nothing Then oCommand.Dispose()
            oCommand = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Unlike the other updates, this one takes no audit fragment and writes the user and the
    ''' modification time directly into the entity row.
    ''' </summary>
    Public Function dbCmdUpdateEntidadTipoEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer, ByVal sUsuario As String) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(187)

            sbSQL.Append("UPDATE datos_entidades_entidades Set  ")
            sbSQL.Append(" Id_Tipo_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoEntidad) & " ")
            sbSQL.Append(" ,ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            ' Now is read while the SQL text is being built, so the stored time is when the
            ' command was built, not when it runs.
            sbSQL.Append(" ,ultima_modificacion_fecha = " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbSQL.Append("WHERE " & "id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    ''' <summary>
    ''' Returns a single scalar, the number of Documentos_Encargantes rows for this encargante; 0
    ''' means the entity is not used as an encargante.
    ''' </summary>
    Friend Function SelectCountDocumentosComoEncargante(ByVal iIdEncargante As Integer) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(194)

            sbSQL.Append("Select Count(*) ")
            sbSQL.Append("From Documentos_Encargantes ")
            sbSQL.Append("Where Id_Encargante = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEncargante) & " ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    Friend Function SelectCountEncargantesComoRepresentante(ByVal iIdRepresentante As Integer) As IDbCommand

        Try
            ' Passing 0 for both the expediente and the documento turns off both optional filters
            ' in the full overload, so every representation held by the representative is counted.
            Return SelectCountEncargantesComoRepresentante(iIdRepresentante, 0, 0)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Friend Function SelectCountEncargantesComoRepresentante(ByVal iIdRepresentante As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(194)

            sbSQL.Append("Select Count(*) ")
            sbSQL.Append("From encargantes_representantes ")
            sbSQL.Append("Where id_representante = " & Database("DBCentral").QueryLiteral.FromNumber(iIdRepresentante) & " ")

            ' An Integer used as a condition is True when it is not zero, so 0 skips the filter
            ' and any other value, including a negative one, adds it. For example, (7, 0, 15)
            ' counts the rows with id_representante 7 and Id_documento 15.
            If iIdExpediente Then
                sbSQL.Append(" And Id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            End If
            If iIdDocumento Then
                sbSQL.Append(" And Id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    ''' <summary>
    ''' Counts the ARQ_Colegiados rows that belong to the entity; the caller reads the count as a
    ''' scalar.
    ''' </summary>
    Friend Function SelectCountArquitectos(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(194)

            sbSQL.Append("Select Count(*) ")
            sbSQL.Append("From ARQ_Colegiados ")
            sbSQL.Append("Where id_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    Public Function dbCmdSelectIdEntidadDeColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder

        Try
            sbSQL = New System.Text.StringBuilder(728)

            sbSQL.Append("SELECT Id_entidad ")
            sbSQL.Append(" From Arq_colegiados ")
            ' The integer is added with ToString instead of QueryLiteral; being an Integer, it can
            ' only produce digits and an optional sign.
            sbSQL.Append("WHERE id_colegiado=  " + iIdColegiado.ToString)

            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception

            If Not oCmd Is Nothing Then oCmd.Dispose()
            oCmd = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function


    ''' <summary>
    ''' Inserts an entity row; the values follow the column order id, tipo, nif, observaciones,
    ''' propietario, entidad colegial, and after them the audit values, which must pair with
    ''' sAuditInsertInto.
    ''' </summary>
    Friend Function dbCmdInsertEntidadPropietario(ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer, _
         ByVal sNIF As String, ByVal iIdPropietario As Integer, ByVal iIdEntidadColegial As Integer, ByVal sObservaciones As String, ByVal sAuditInsertInto As String, _
         ByVal sAuditInsertValues As String) As IDbCommand

        Dim oCommand As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(112)

            sbSQL.Append("INSERT INTO datos_entidades_entidades (")
            sbSQL.Append("id_entidad, id_tipo_entidad, nif, observaciones, Id_Propietario, Id_Entidad_Colegial ")
            sbSQL.Append(sAuditInsertInto)
            sbSQL.Append(" ) VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoEntidad) & " , " & Database("DBCentral").QueryLiteral.FromString(sNIF) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdPropietario) & " ")
            ' The value -1 means there is no colegial entity, and NULL is written for it; every
            ' other value, including 0, is written as a number.
            If Not iIdEntidadColegial = -1 Then
                sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegial) & " ")
            Else
                sbSQL.Append(", NULL ")
            End If
            ' The audit values are appended with no separator in front, so the fragment must be
            ' empty or begin with a comma.
            sbSQL.Append(sAuditInsertValues & " ) ")

            oCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCommand Is Nothing Then oCommand.Dispose()
            oCommand = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Returns one row for each address of each listed entity, with its type name, street fields,
    ''' postal code, and the names and area ids of the municipality, province, region and country;
    ''' MandarFactura is selected without a table prefix.
    ''' </summary>
    Public Function dbCmdSelectDomiciliosCompleto(ByVal sIdsEntidades As String, ByVal iIdIdioma As Integer) As IDbCommand
        Dim oCmd As IDbCommand = Nothing
        Dim sbSQL As System.Text.StringBuilder


        Try
            sbSQL = New System.Text.StringBuilder(728)
            sbSQL.Append(" Select DISTINCT ")
            sbSQL.Append(" datos_Objetos_Domicilios.id_objeto_con_domicilio As Id_Entidad, DATOS_Domicilios.Id_Domicilio, TIPOS_Domicilios_Idiomas.Nombre As TipoDomicilio, DATOS_Domicilios.Calle, ")
            sbSQL.Append("DATOS_Domicilios.Numero, DATOS_Domicilios.Piso, DATOS_Domicilios.Codigo_Postal As cp, TIPOS_Areas_Geograficas_Idiomas.Nombre As municipio,  ")
            sbSQL.Append("tipos_areas_geograficas_idiomas_provincias.Nombre As provincia, tipos_areas_geograficas_idiomas_region.Nombre As region,  ")
            sbSQL.Append("tipos_areas_geograficas_idiomas_pais.Nombre As pais,DATOS_Objetos_Domicilios.Fecha_Inicial, DATOS_Objetos_Domicilios.Fecha_Final, DATOS_Domicilios.Id_Municipio,   ")
            sbSQL.Append("TIPOS_Areas_Geograficas_Idiomas.Id_Area As id_area_municipio, tipos_areas_geograficas_idiomas_provincias.Id_Area As id_area_provincia,  ")
            sbSQL.Append("tipos_areas_geograficas_idiomas_region.Id_Area As id_area_region,tipos_areas_geograficas_idiomas_pais.Id_Area As id_area_pais,TIPOS_Domicilios.Id_Tipo_Domicilio,MandarFactura ")
            ' Each join is wrapped in its own parentheses, with eight opened here and each closed
            ' at the end of a join. The area chain climbs through Id_Padre_Area: municipality,
            ' then province, then region, then country, and each level is joined to its names
            ' table.
            sbSQL.Append(" FROM ((((((((DATOS_Domicilios INNER JOIN Tipos_Areas_Geograficas On DATOS_Domicilios.Id_Municipio = Tipos_Areas_Geograficas.Id_Area) ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas ")
            sbSQL.Append(" On Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area) ")
            sbSQL.Append(" INNER JOIN Tipos_Areas_Geograficas As Tipos_Areas_Geograficas_Provincia ")
            sbSQL.Append(" On Tipos_Areas_Geograficas.Id_Padre_Area = Tipos_Areas_Geograficas_Provincia.Id_Area) ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas As TIPOS_Areas_Geograficas_Idiomas_Provincias ")
            sbSQL.Append(" On Tipos_Areas_Geograficas_Provincia.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Provincias.Id_Area) ")
            sbSQL.Append(" INNER JOIN Tipos_Areas_Geograficas As Tipos_Areas_Geograficas_Region ")
            sbSQL.Append(" On Tipos_Areas_Geograficas_Provincia.Id_Padre_Area = Tipos_Areas_Geograficas_Region.Id_Area) ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas As TIPOS_Areas_Geograficas_Idiomas_Region ")
            sbSQL.Append(" On Tipos_Areas_Geograficas_Region.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Region.Id_Area) ")
            sbSQL.Append(" INNER JOIN Tipos_Areas_Geograficas As Tipos_Areas_Geograficas_Pais ")
            sbSQL.Append(" On Tipos_Areas_Geograficas_Region.Id_Padre_Area = Tipos_Areas_Geograficas_Pais.Id_Area) ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas As TIPOS_Areas_Geograficas_Idiomas_Pais ")
            sbSQL.Append(" On Tipos_Areas_Geograficas_Pais.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Pais.Id_Area) ")
            ' This inner group links each address to its owner row in DATOS_Objetos_Domicilios and
            ' to the address type and type name; the whole group is then attached to
            ' DATOS_Domicilios by Id_Domicilio.
            sbSQL.Append(" INNER JOIN ((DATOS_Objetos_Domicilios INNER JOIN TIPOS_Domicilios ")
            sbSQL.Append(" On DATOS_Objetos_Domicilios.Id_Tipo_Domicilio = TIPOS_Domicilios.Id_Tipo_Domicilio) ")
            sbSQL.Append(" INNER JOIN TIPOS_Domicilios_Idiomas On TIPOS_Domicilios.Id_Tipo_Domicilio = TIPOS_Domicilios_Idiomas.Id_Tipo_Domicilio) ")
            sbSQL.Append(" On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")

            ' The id list goes through ListaIdsComoLiteral, so " (3, 5,8) " becomes "(3,5,8)"; an
            ' entry that is not an integer throws ArgumentException, which the catch below logs
            ' and replaces with LogSavedException.
            sbSQL.Append("WHERE ( datos_Objetos_Domicilios.id_objeto_con_domicilio In " + ListaIdsComoLiteral(sIdsEntidades) + " ")
            ' Only the municipality names table is filtered by language; DISTINCT removes
            ' identical rows from the result.
            sbSQL.Append(") And (tipos_areas_geograficas_idiomas.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ")")


            oCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch exc As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return oCmd
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list of integers, with or without enclosing parentheses, and
    ''' returns it in parentheses with each id rewritten through QueryLiteral; a Nothing argument
    ''' fails on Trim.
    ''' </summary>
    Private Function ListaIdsComoLiteral(ByVal sIds As String) As String
        Dim sLista As String = sIds.Trim()
        ' The outer parentheses are optional, so "(1,2)" and "1,2" give the same result; only one
        ' pair is removed.
        If sLista.StartsWith("(") AndAlso sLista.EndsWith(")") Then
            sLista = sLista.Substring(1, sLista.Length - 2)
        End If

        ' An empty list splits into a single empty entry, and a trailing comma leaves an empty
        ' last entry; either one fails the parse below and throws.
        Dim aIds As String() = sLista.Split(","c)
        Dim aLiterales(aIds.Length - 1) As String
        For i As Integer = 0 To aIds.Length - 1
            Dim lId As Long
            ' NumberStyles.Integer with the invariant culture allows only surrounding spaces and a
            ' leading sign, so "-4" and " 4 " pass, while "1.5", "1e3" and "1 000" are rejected.
            If Not Long.TryParse(aIds(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, lId) Then
                Throw New ArgumentException("Lista de identificadores no válida", "sIds")
            End If
            ' The literal is built from the parsed value, not from the original text, so "007"
            ' becomes 7.
            aLiterales(i) = Database("DBCentral").QueryLiteral.FromNumber(lId.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next

        ' The literals are joined with commas and no spaces and wrapped in parentheses, ready to
        ' follow IN.
        Return "(" & String.Join(",", aLiterales) & ")"
    End Function
End Module
