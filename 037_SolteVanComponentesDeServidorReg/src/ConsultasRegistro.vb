' Builds the SQL commands behind a document registry but does not run them. It reads, steps
' through, inserts and updates rows of SECRE_Registro, and maintains four catalogues: registry
' groups, senders and recipients, document types and departments. Each catalogue is a base table
' plus an _Idiomas table that holds one name per language. Every function writes its statement
' into a StringBuilder, turns each value into a literal with the QueryLiteral helpers of the
' database registered as DBCentral, and returns a new command from that same database for the
' caller to execute and dispose. On a failure while building, a function disposes any command it
' created, writes the exception to the log file and throws Generic.Log.LogSavedException instead.
' The functions are linked through the EsUltimaRevision flag: the revision update maintains it,
' and the registry navigation query filters on it.
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Web
Imports Generic.ServiceComponents
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Common

''' <summary>
''' As a Module, its functions are shared and called without an instance. They keep no fields, so
''' concurrent callers share nothing except the DBCentral database object that each call looks up
''' again.
''' </summary>
Public Module ConsultasRegistro


#Region "Consultas Registro Documental"
    ''' <summary>
    ''' Método utilizado para obtener el id de la delegación a través de su codigo.
    ''' </summary>
    Public Function dbCmdSelectIdDelegacionPorCodigo(ByVal sCodigo As String) As IDbCommand

        ' Gets the delegation id for a delegation code. A code that matches nothing gives an empty
        ' result, not an error, and the caller must handle that case.
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The number passed to the StringBuilder is only its starting capacity. Longer text
            ' grows the buffer, so the figure never limits the query.
            sql = New StringBuilder(175)
            sql.Append("SELECT id_entidad_delegacion ")
            sql.Append("FROM datos_entidades_colegios_delegaciones ")
            sql.Append("WHERE codigo_delegacion = ")
            ' The code is turned into a literal by QueryLiteral.FromString, so its quoting follows
            ' the DBCentral database and is not written by hand here.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCodigo))
            sql.Append(" ")

            ' The command comes from the same database object that formatted the literals, so the
            ' text and the command use the same dialect. Ownership passes to the caller, who must
            ' execute and dispose it.
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            ' Disposes a command that exists when a later step fails, so a command the caller
            ' never receives is not left open.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The original exception goes only to the log file; the new exception gets no
            ' reference to it. Callers see only LogSavedException and must read the log to find
            ' the cause.
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Clearing the builder in Finally only drops the local reference and does not affect
            ' the command already returned.
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a one-row query that returns the highest registry counter already used for one
    ''' delegation, one group and the calendar year of dtFecha. The month, day and time of dtFecha
    ''' play no part.
    ''' </summary>
    Public Function dbCmdSelectSiguienteNumRegistro(ByVal iDelegacion As Integer, iIdGrupo As Integer, ByVal dtFecha As DateTime) As IDbCommand

        ' The counter starts at character 5 of codigo_registro and takes 10 characters. For a code
        ' such as 20240000000042 the substring is 0000000042. dbCmdSelectNextPreviousRegistro uses
        ' the same positions, so change both together.
        Const NUM_CARACTERES_A_RECUPERAR As Integer = 10
        Const POSICION_INICIO_CONTADOR As Integer = 5

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Dim sColumnMaxNumRegistro As String

        Try
            sql = New StringBuilder(120)

            'Obtiene el número de Registro Máximo del año.
            sColumnMaxNumRegistro = "substring(codigo_registro," & POSICION_INICIO_CONTADOR.ToString & "," & NUM_CARACTERES_A_RECUPERAR.ToString & ")"

            ' MAX compares the substrings as text, so it gives the numeric maximum only when every
            ' counter has the same number of digits. If no row matches, the query returns one row
            ' holding NULL, not an empty result, and the caller must read that as no counter yet.
            sql.Append("SELECT max ( " & sColumnMaxNumRegistro & ")")
            sql.Append("FROM SECRE_Registro ")
            ' dtFecha.Year is joined in as a plain integer, for example 2024, and compared with
            ' DatePart(yyyy, Fecha). This keeps only rows dated within that calendar year.
            sql.Append("WHERE DatePart(yyyy,Fecha) = " & dtFecha.Year & " ")
            ' Delegation and group are both required filters, so each delegation and group has its
            ' own counter within a year.
            sql.Append("AND Id_Delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iDelegacion) & " ")
            sql.Append("AND Id_Registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
            ' Clearing dbCmd here does not change the result, because Return has already taken the
            ' reference and the caller still gets the command.
            dbCmd = Nothing
            sColumnMaxNumRegistro = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a query that moves from one registry counter to the nearest one after it
    ''' (iNextPrevious = 1) or before it (iNextPrevious = -1). It searches codes whose first four
    ''' characters equal sDelAno and whose group is iIdGrupo, and returns that row's id_registro and
    ''' counter text.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousRegistro(ByVal iContadorDelAno As Integer, sDelAno As String, iIdGrupo As Integer, ByVal iNextPrevious As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(183)

            ' The same positions as POSICION_INICIO_CONTADOR and NUM_CARACTERES_A_RECUPERAR in
            ' dbCmdSelectSiguienteNumRegistro, written here as literals.
            Dim sColumnMaxNumRegistro As String = "substring(codigo_registro," & 5.ToString & "," & 10.ToString & ")"


            ' The select list is the same for either direction. Direction comes only from the
            ' comparison and the sort order added further down.
            If iNextPrevious = 1 Then
                sql.Append("SELECT top 1 id_registro," & sColumnMaxNumRegistro & "")
            Else
                sql.Append("SELECT top 1 id_registro," & sColumnMaxNumRegistro & "")
            End If

            sql.Append("FROM SECRE_Registro ")

            ' Compares characters 1 to 4 of each code with sDelAno as text, so sDelAno must carry
            ' the exact four characters that begin the codes wanted.
            sql.Append("WHERE substring(codigo_registro,1," & 4.ToString & " )= " & Database.Item("DBCentral").QueryLiteral.FromString(sDelAno))



            ' Any value other than 1 or -1 adds no counter condition and no descending sort. In
            ' that case TOP 1 returns the lowest counter for the prefix and group.
            If iNextPrevious = 1 Then
                ' Converts the counter to int for the comparison, so leading zeros do not matter.
                ' For example, 0000000042 against iContadorDelAno 41 gives 42 > 41, and the row
                ' qualifies as next.
                sql.Append("AND convert(int," & sColumnMaxNumRegistro & ") > " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            ElseIf iNextPrevious = -1 Then
                sql.Append("AND convert(int," & sColumnMaxNumRegistro & ") < " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            End If
            ' iIdGrupo is joined in with ToString and not through QueryLiteral. As an Integer it
            ' always renders as plain digits.
            sql.Append(" And id_registro_grupo= " & iIdGrupo.ToString())
            ' Visits only rows flagged as the latest revision, so each registry code appears once
            ' in navigation even when it has several revisions. dbCmdUpdateSECRERegistroRevision
            ' keeps that flag current.
            sql.Append(" And EsUltimaRevision=1 ")

            ' Sorts by the counter text, ascending by default. With TOP 1 this picks the nearest
            ' higher counter: with counters 40, 42 and 45 and iContadorDelAno 42, next gives 45.
            sql.Append(" order by " & sColumnMaxNumRegistro)

            ' For previous, the descending sort makes TOP 1 the nearest lower counter, so from 42
            ' the same data gives 40.
            If iNextPrevious = -1 Then
                sql.Append(" desc ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a query that moves from one revision of a registry code to the nearest later revision
    ''' (iNextPrevious = 1) or earlier revision (-1) with the same code, delegation and group, and
    ''' returns its id_registro. Unlike the counter navigation, it does not filter on
    ''' EsUltimaRevision, so every stored revision can be reached.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousRevisionRegistro(ByVal sCodigoRegistro As String, ByVal iIdGrupo As Integer, ByVal iNextPrevious As Integer, ByVal iIdDelegacion As Byte, ByVal iRevision As Byte) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Dim sColumnMaxNumRegistro As String

        Try
            sql = New StringBuilder(183)

            ' The select list is the same for either direction. Direction comes only from the
            ' revision comparison and the sort order below.
            If iNextPrevious = 1 Then
                sql.Append("SELECT top 1 id_registro ")
            Else
                sql.Append("SELECT top 1 id_registro ")
            End If

            sql.Append("FROM SECRE_Registro ")

            ' The code is matched in full here. The counter navigation matches only its prefix and
            ' counter parts.
            sql.Append("WHERE codigo_registro = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoRegistro))

            ' iRevision is a Byte, so revisions run from 0 to 255 and render as plain digits. With
            ' stored revisions 0, 1 and 3 and iRevision 1, next gives 3 and previous gives 0.
            If iNextPrevious = 1 Then
                sql.Append("AND Revision> " & iRevision.ToString())
            ElseIf iNextPrevious = -1 Then
                sql.Append("AND Revision< " & iRevision.ToString())
            End If
            ' The delegation is a Byte in this function, so the caller's value must fit in 0 to
            ' 255 when the argument is passed.
            sql.Append(" And id_delegacion= " & iIdDelegacion.ToString())
            sql.Append(" And id_registro_grupo= " & iIdGrupo.ToString())
            ' Ascending revision order makes TOP 1 the nearest later revision. With an
            ' iNextPrevious other than 1 or -1 there is no revision filter, so the query returns
            ' the lowest stored revision.
            sql.Append(" order by revision ")
            ' Descending order for previous makes TOP 1 the nearest earlier revision, not the
            ' oldest one.
            If iNextPrevious = -1 Then
                sql.Append(" desc ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Método público utilizado para obtener las tablas de código existentes en idioma.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal iIdioma As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' No starting capacity is given, because the length depends on the table and column
            ' names passed in.
            sql = New StringBuilder()

            ' SELECT * returns the columns of both joined tables, so the join column appears twice
            ' in each result row.
            sql.Append("SELECT * ")
            ' sNombreTabla and sNombreColumnaJoin are inserted as bare identifiers, not as
            ' literals, so they must be exact table and column names. For example, tipos_x with
            ' column id_x gives FROM tipos_x INNER JOIN tipos_x_Idiomas ON tipos_x.id_x =
            ' tipos_x_Idiomas.id_x.
            sql.Append("FROM " & sNombreTabla & " ")
            ' The language table is found by naming convention: the base table name followed by
            ' _Idiomas. A catalogue without such a table cannot use this function.
            sql.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
            sql.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sql.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & " ")
            ' id_Idioma and Fecha_Final carry no table name, so each must exist in only one of the
            ' two joined tables, or the server rejects the query as ambiguous. iIdioma is joined
            ' in as plain digits.
            sql.Append(" WHERE id_Idioma = " & iIdioma & " ")
            ' Keeps only rows with no end date, so entries whose end date has been set drop out of
            ' these lists.
            sql.Append("AND Fecha_Final is NULL ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Método utilizado para obtener los datos de un Registro del archivo.
    ''' </summary>
    Public Function dbCmdSelectSECRERegistro(ByVal iId_Delegacion As Integer, ByVal NumeroRegistro As String, ByVal NumeroRevision As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(414)

            ' The column list is the same in the overload below that looks a row up by id. Change
            ' both together so callers get the same row shape from either.
            sql.Append("SELECT id_registro , codigo_registro, id_registro_grupo , id_departamento , id_tipo_documento ")
            sql.Append(", fecha , revision , procedencia_destino , remitente_destinatario ")
            sql.Append(", extracto , contesta , esultimarevision , remitente_destinatario_interno ")
            sql.Append(", ultima_modificacion_usuario, ultima_modificacion_fecha ")

            sql.Append("FROM secre_registro ")

            ' The same code is stored once per revision, so the code alone would match every
            ' revision. Revision and delegation are added to narrow the match to one row.
            sql.Append("WHERE codigo_registro = " & Database.Item("DBCentral").QueryLiteral.FromString(NumeroRegistro))
            ' The revision arrives as text and is rendered by FromNumber, so the caller must pass
            ' a numeric string that matches the revision column.
            sql.Append(" AND revision = " & Database.Item("DBCentral").QueryLiteral.FromNumber(NumeroRevision))
            sql.Append(" ")
            sql.Append(" AND id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Delegacion))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Método utilizado para obtener los datos de un Registro del archivo.
    ''' </summary>
    Public Function dbCmdSelectSECRERegistro(ByVal iIdRegistro As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(414)

            sql.Append("SELECT id_registro , codigo_registro, id_registro_grupo , id_departamento , id_tipo_documento ")
            sql.Append(", fecha , revision , procedencia_destino , remitente_destinatario ")
            sql.Append(", extracto , contesta , esultimarevision , remitente_destinatario_interno ")
            sql.Append(", ultima_modificacion_usuario, ultima_modificacion_fecha ")

            sql.Append("FROM secre_registro ")

            ' id_registro identifies one row on its own, so this form needs neither revision nor
            ' delegation. The whole registry record comes back in the same shape as the other
            ' overload.
            sql.Append("WHERE id_registro = " & Database.Item("DBCentral").QueryLiteral.FromString(iIdRegistro))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Método utilizado para actualizar los datos de un Registro del archivo.
    ''' </summary>
    Public Function dbCmdUpdateSECRE_Registro(ByVal iIdRegistro As Integer, ByVal IdRegistroGrupo As Number, ByVal IdDepartamento As Number, ByVal IdTipoDocumento As Number, ByVal Fecha As DateTime, ByVal Revision As String, ByVal ProcedenciaDestino As String, ByVal RemitenteDestinatario As String, ByVal Extracto As String, ByVal Contesta As String, ByVal EsUltimaRevision As String, ByVal RemitenteDestinatarioInterno As String, ByVal UltimoUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(1115)

            ' Rewrites every editable column of the row with id_registro = iIdRegistro.
            ' codigo_registro and id_delegacion are not in the SET list, so this command cannot
            ' move a row to another code or delegation.
            sql.Append("UPDATE secre_registro SET id_registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdRegistroGrupo))
            sql.Append(" , id_departamento ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDepartamento))
            sql.Append(" , id_tipo_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdTipoDocumento))
            sql.Append(" , fecha = ")
            ' FromDateTime renders the full date value, so the stored fecha is exactly what the
            ' caller passes. That fecha also decides which year dbCmdSelectSiguienteNumRegistro
            ' counts the row under.
            sql.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha))
            sql.Append(" , revision = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Revision))
            sql.Append(" , procedencia_destino = " & Database.Item("DBCentral").QueryLiteral.FromString(ProcedenciaDestino))
            sql.Append(" ")
            sql.Append(", remitente_destinatario = " & Database.Item("DBCentral").QueryLiteral.FromString(RemitenteDestinatario))
            sql.Append(" , extracto = " & Database.Item("DBCentral").QueryLiteral.FromString(Extracto))
            sql.Append(" ")
            sql.Append(", contesta = " & Database.Item("DBCentral").QueryLiteral.FromString(Contesta))
            ' EsUltimaRevision is rendered by FromBoolean. Setting it here does not clear the flag
            ' on other revisions; dbCmdUpdateSECRERegistroRevision does that.
            sql.Append(" , esultimarevision = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(EsUltimaRevision))
            sql.Append(" , remitente_destinatario_interno ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromString(RemitenteDestinatarioInterno))
            sql.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(UltimoUsuario))
            sql.Append(" ")
            ' The modification time is this process's local clock (Now) at the moment the text is
            ' built, not when the command later runs.
            sql.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))

            ' An iIdRegistro that matches no row updates nothing and raises no error, so the
            ' caller can only detect a miss from the affected-row count.
            sql.Append(" WHERE id_registro = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRegistro))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Método utilizado para actualizar los datos de un Registro del archivo.
    ''' </summary>
    Public Function dbCmdUpdateSECRERegistroRevision(ByVal sNumeroRegistro As String, ByVal iIdRegistroGrupo As Integer, ByVal iIdDelegacion As Integer, ByVal iNumeroRevision As Byte) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(1115)

            ' Clears the latest-revision flag on earlier revisions of one registry code within one
            ' delegation and group. With stored revisions 0, 1 and 2 and iNumeroRevision 2, it
            ' clears 0 and 1 and leaves 2 unchanged. With iNumeroRevision 0, no row changes.
            sql.Append(" UPDATE secre_registro SET esultimarevision = 0 ")
            sql.Append(" WHERE ")
            ' All three keys are required, because the same code may exist under other delegations
            ' or groups, and those rows must keep their own flags.
            sql.Append(" Codigo_Registro =" & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroRegistro))
            sql.Append(" And Id_Delegacion =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sql.Append(" And Id_Registro_Grupo =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRegistroGrupo))
            ' Uses strictly less than, so the row for iNumeroRevision itself keeps whatever flag
            ' it was inserted with.
            sql.Append(" And Revision < " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroRevision))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Método utilizado para insertar los datos de un Registro del archivo.
    ''' </summary>
    Public Function dbCmdInsertSECRE_Registro(ByVal iIdRegistro As Integer, ByVal CodigoRegistro As String, ByVal IdRegistroGrupo As Integer, ByVal IdDepartamento As Number, ByVal IdTipoDocumento As Number, ByVal iIdDelegacion As Integer, ByVal Fecha As DateTime, ByVal Revision As String, ByVal ProcedenciaDestino As String, ByVal RemitenteDestinatario As String, ByVal Extracto As String, ByVal Contesta As String, ByVal EsUltimaRevision As String, ByVal RemitenteDestinatarioInterno As String, ByVal UltimoUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(1191)

            ' id_registro is supplied by the caller and stored as given; it is not generated here.
            ' The column list must match the VALUES order below one for one.
            sql.Append("INSERT INTO secre_registro ( id_registro , codigo_registro,id_registro_grupo , id_departamento ")
            sql.Append(", id_tipo_documento , id_delegacion, fecha , revision , procedencia_destino , remitente_destinatario ")
            sql.Append(", extracto , contesta , esultimarevision , remitente_destinatario_interno ")
            sql.Append(", ultima_modificacion_usuario , ultima_modificacion_fecha ) VALUES ")
            sql.Append("( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRegistro))
            sql.Append(" , ")
            ' CodigoRegistro is stored as passed. The navigation functions read its first four
            ' characters as the prefix compared with sDelAno, and characters 5 to 14 as the
            ' counter.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(CodigoRegistro))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(IdRegistroGrupo))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(IdDepartamento))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(IdTipoDocumento))
            sql.Append(" , ")
            ' id_delegacion is set only at insert, because dbCmdUpdateSECRE_Registro never changes
            ' it.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Revision))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(ProcedenciaDestino))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(RemitenteDestinatario))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Extracto))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Contesta))
            sql.Append(" , ")
            ' Inserting with EsUltimaRevision true, then running dbCmdUpdateSECRERegistroRevision
            ' with the same revision, leaves the earlier revisions of the code unflagged. The
            ' counter navigation then lands on this row.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromBoolean(EsUltimaRevision))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(RemitenteDestinatarioInterno))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(UltimoUsuario))
            sql.Append(", ")
            ' The modification stamp, like the one in the update, comes from Now at build time.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" )")


            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Método utilizado para obtener los tipos de los Registros del archivo.
    ''' </summary>
    Public Function dbCmdSelectTIPOS_SECRE_Registro_Grupos() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(121)

            ' Returns only groups with no end date, each with its entrada_salida value.
            ' dbCmdSelectAdministracion_Tipos_SECRE_Registro_Grupos returns all groups, including
            ' ended ones.
            sql.Append("SELECT id_registro_grupo , entrada_salida ")
            sql.Append("FROM tipos_secre_registro_grupos ")
            sql.Append("WHERE fecha_final IS NULL ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Método utilizado para obtener los empleados del colegio.
    ''' </summary>
    Public Function dbCmdSelectEmpleados() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(170)

            ' In SQL Server, + returns NULL when any part is NULL under the default
            ' CONCAT_NULL_YIELDS_NULL setting. A person with any name part NULL therefore gets a
            ' NULL nombre.
            sql.Append("SELECT id_entidad AS identificador , nombre + ' '")
            sql.Append("+ apellido1 + ' ' ")
            sql.Append("+ apellido2 AS nombre ")
            sql.Append("FROM datos_entidades_personas AS dep ")
            ' Only persons flagged as employees are returned, and identificador carries their
            ' id_entidad.
            sql.Append("WHERE dep.esempleado = 1 ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Método utilizado para obtener los tipos de los Registros del archivo.
    ''' </summary>
    Public Function dbCmdSelectTipos_Secre_Registro_Grupos_Idiomas(ByVal ilanguage As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(224)

            ' The comma join with its condition in WHERE behaves as an inner join, so a language
            ' row whose group is missing from the base table is left out. No fecha_final filter is
            ' applied, so ended groups still appear.
            sql.Append("SELECT tgi.id_registro_grupo , tgi.id_idioma , tgi.nombre ")
            sql.Append("FROM tipos_secre_registro_grupos_idiomas AS tgi , tipos_secre_registro_grupos ")
            sql.Append("AS tg ")
            sql.Append("WHERE tgi.id_registro_grupo = tg.id_registro_grupo AND  ")
            ' ilanguage selects one language, so each group appears at most once per language row
            ' stored for it.
            sql.Append(" tgi.Id_Idioma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(ilanguage))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists every group whatever its fecha_final, with both dates, so rows hidden by the filtered
    ''' group query can still be seen and edited.
    ''' </summary>
    Public Function dbCmdSelectAdministracion_Tipos_SECRE_Registro_Grupos() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(158)

            sql.Append("SELECT id_registro_grupo , descripcion , entrada_salida , fecha_inicial ")
            sql.Append(", fecha_final ")
            sql.Append("FROM tipos_secre_registro_grupos ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a group with an id chosen by the caller. FechaInicial and FechaFinal are typed
    ''' Object, so the literal written depends on how FromDateTime handles the value passed.
    ''' ultima_modificacion_fecha comes from Now at build time.
    ''' </summary>
    Public Function dbCmdInsertGrupo(ByVal iIdGrupo As Integer, ByVal sDescripcion As String, ByVal sentradasalida As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal susuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(635)

            sql.Append("INSERT INTO tipos_secre_registro_grupos ( id_registro_grupo , descripcion,entrada_salida ")
            sql.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sentradasalida))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(susuario))
            sql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds a group's name in one language. The group id and language id together are the key that
    ''' the update and delete for group names also use.
    ''' </summary>
    Public Function dbCmdInsertGrupoIdioma(ByVal iIdGrupo As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(463)

            sql.Append("INSERT INTO tipos_secre_registro_grupos_Idiomas ( id_registro_grupo , id_idioma ")
            sql.Append(", nombre , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes only the name and the audit columns. A group and language pair with no row updates
    ''' nothing, so a new language needs dbCmdInsertGrupoIdioma instead.
    ''' </summary>
    Public Function dbCmdUpdateGrupoIdioma(ByVal iIdGrupo As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(455)

            sql.Append("UPDATE tipos_secre_registro_grupos_Idiomas SET nombre = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ultima_modificacion_fecha ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces the description, entrada_salida, both dates and the audit columns of one group.
    ''' Setting fecha_final to a date is what drops the group from
    ''' dbCmdSelectTIPOS_SECRE_Registro_Grupos.
    ''' </summary>
    Public Function dbCmdUpdateGrupo(ByVal iIdGrupo As Integer, ByVal sDescripcion As String, ByVal sEntradaSalida As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(584)

            sql.Append("UPDATE tipos_secre_registro_grupos SET descripcion = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append("entrada_salida = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEntradaSalida))
            sql.Append(" , fecha_inicial = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" , ")
            sql.Append("fecha_final = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(" ultima_modificacion_fecha = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append("ultima_modificacion_usuario=  ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes only the base row, using the T-SQL form of DELETE without FROM. The group's language
    ''' rows are removed separately by dbCmdDeleteGrupoIdioma.
    ''' </summary>
    Public Function dbCmdDeleteGrupo(ByVal iIdGrupo As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(142)

            sql.Append("Delete tipos_secre_registro_grupos ")
            sql.Append("WHERE id_registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes one language name of one group, keyed by group id and language id, and leaves the
    ''' base group row in place.
    ''' </summary>
    Public Function dbCmdDeleteGrupoIdioma(ByVal iIdGrupo As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(226)

            sql.Append("DELETE tipos_secre_registro_grupos_idiomas ")
            sql.Append("WHERE id_registro_grupo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupo))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Lists sender and recipient names in one language. The comma join keeps only names whose id
    ''' also exists in tipos_secre_remitentes_destinos, and ended entries are not filtered out.
    ''' </summary>
    Public Function dbCmdSelecttipos_secre_remitentes_destinos_Idiomas(ByVal ilanguage As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(224)

            sql.Append("SELECT tgi.id , tgi.id_idioma , tgi.nombre ")
            sql.Append("FROM tipos_secre_remitentes_destinos_idiomas AS tgi , tipos_secre_remitentes_destinos ")
            sql.Append("AS tg ")
            sql.Append("WHERE tgi.id = tg.id AND  ")
            sql.Append(" tgi.Id_Idioma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(ilanguage))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns every sender and recipient entry with its dates, whether or not an end date is set.
    ''' </summary>
    Public Function dbCmdSelectAdministracion_tipos_secre_remitentes_destinos() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(158)

            sql.Append("SELECT id , descripcion, fecha_inicial ")
            sql.Append(", fecha_final ")
            sql.Append("FROM tipos_secre_remitentes_destinos ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a sender and recipient entry with an id supplied by the caller. The two dates are
    ''' Object values rendered by FromDateTime, and the audit time comes from Now at build time.
    ''' </summary>
    Public Function dbCmdInsertRemitentesDestinatarios(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal susuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(635)

            sql.Append("INSERT INTO tipos_secre_remitentes_destinos( id , descripcion ")
            sql.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(susuario))
            sql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one language name for a sender and recipient entry, keyed by the entry id and the
    ''' language id.
    ''' </summary>
    Public Function dbCmdInsertRemitentesDestinatariosIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(463)

            sql.Append("INSERT INTO tipos_secre_remitentes_destinos_Idiomas ( id , id_idioma ")
            sql.Append(", nombre , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Updates the name and audit columns of an existing language row. A missing entry and language
    ''' pair changes nothing, so dbCmdInsertRemitentesDestinatariosIdioma must come first.
    ''' </summary>
    Public Function dbCmdUpdateRemitentesDestinatariosIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(455)

            sql.Append("UPDATE tipos_secre_remitentes_destinos_Idiomas SET nombre = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ultima_modificacion_fecha ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the description, both dates and the audit columns of one sender and recipient
    ''' entry. id is the key and is not itself changed.
    ''' </summary>
    Public Function dbCmdUpdateRemitentesDestinatarios(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(584)

            sql.Append("UPDATE tipos_secre_remitentes_destinos SET descripcion = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(" fecha_inicial = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" , ")
            sql.Append("fecha_final = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(" ultima_modificacion_fecha = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append("ultima_modificacion_usuario=  ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Deletes only the base sender and recipient row. Its language rows are removed separately by
    ''' dbCmdDeleteRemitentesDestinatariosIdioma.
    ''' </summary>
    Public Function dbCmdDeleteRemitentesDestinatarios(ByVal iId As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(142)

            sql.Append("Delete tipos_secre_remitentes_destinos ")
            sql.Append("WHERE id = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes a single language name of one sender and recipient entry.
    ''' </summary>
    Public Function dbCmdDeleteRemitentesDestinatariosIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(226)

            sql.Append("DELETE tipos_secre_remitentes_destinos_idiomas ")
            sql.Append("WHERE id = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists document type names in one language, joined to tipos_secre_documentos on
    ''' id_tipo_documento. Names whose base row is missing are left out.
    ''' </summary>
    Public Function dbCmdSelecttipos_secre_documentos_Idiomas(ByVal ilanguage As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(224)

            sql.Append("SELECT tgi.id_tipo_documento , tgi.id_idioma , tgi.nombre ")
            sql.Append("FROM tipos_secre_documentos_idiomas AS tgi , tipos_secre_documentos ")
            sql.Append("AS tg ")
            sql.Append("WHERE tgi.id_tipo_documento = tg.id_tipo_documento AND  ")
            sql.Append(" tgi.Id_Idioma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(ilanguage))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns every document type with its start and end dates, including types that have ended.
    ''' </summary>
    Public Function dbCmdSelectAdministracion_tipos_secre_documentos() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(158)

            sql.Append("SELECT id_tipo_documento , descripcion, fecha_inicial ")
            sql.Append(", fecha_final ")
            sql.Append("FROM tipos_secre_documentos ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a document type with a caller-chosen id_tipo_documento, its two dates as passed, and
    ''' an audit time taken from Now.
    ''' </summary>
    Public Function dbCmdInsertSecreDocumento(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal susuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(635)

            sql.Append("INSERT INTO tipos_secre_documentos( id_tipo_documento , descripcion ")
            sql.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(susuario))
            sql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one language name for a document type, keyed by id_tipo_documento and id_idioma.
    ''' </summary>
    Public Function dbCmdInsertSecreDocumentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(463)

            sql.Append("INSERT INTO tipos_secre_documentos_Idiomas ( id_tipo_documento , id_idioma ")
            sql.Append(", nombre , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes only the name and audit columns of one document type's language row. A missing pair
    ''' leaves the table unchanged.
    ''' </summary>
    Public Function dbCmdUpdateSecreDocumentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(455)

            sql.Append("UPDATE tipos_secre_documentos_Idiomas SET nombre = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ultima_modificacion_fecha ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_tipo_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the description, dates and audit columns of one document type found by
    ''' id_Tipo_Documento.
    ''' </summary>
    Public Function dbCmdUpdateSecreDocumento(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(584)

            sql.Append("UPDATE tipos_secre_documentos SET descripcion = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(" fecha_inicial = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" , ")
            sql.Append("fecha_final = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(" ultima_modificacion_fecha = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append("ultima_modificacion_usuario=  ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_Tipo_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Deletes the base document type row only. Its names in each language are removed by
    ''' dbCmdDeleteSecreDocumentoIdioma.
    ''' </summary>
    Public Function dbCmdDeleteSecreDocumento(ByVal iId As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(142)

            sql.Append("Delete tipos_secre_documentos ")
            sql.Append("WHERE id_Tipo_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes one language name of a document type and keeps the type itself.
    ''' </summary>
    Public Function dbCmdDeleteSecreDocumentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(226)

            sql.Append("DELETE tipos_secre_documentos_idiomas ")
            sql.Append("WHERE id_tipo_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Lists department names in one language. Only names whose id_departamento also exists in
    ''' tipos_secre_empleados_departamentos are returned.
    ''' </summary>
    Public Function dbCmdSelecttipos_secre_empleados_departamentos_Idiomas(ByVal ilanguage As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(224)

            sql.Append("SELECT tgi.id_departamento , tgi.id_idioma , tgi.nombre ")
            sql.Append("FROM tipos_secre_empleados_departamentos_idiomas AS tgi , tipos_secre_empleados_departamentos ")
            sql.Append("AS tg ")
            sql.Append("WHERE tgi.id_departamento = tg.id_departamento AND  ")
            sql.Append(" tgi.Id_Idioma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(ilanguage))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns every department with its dates, whatever the value of fecha_final.
    ''' </summary>
    Public Function dbCmdSelectAdministracion_tipos_secre_empleados_departamentos() As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(158)

            sql.Append("SELECT id_departamento , descripcion, fecha_inicial ")
            sql.Append(", fecha_final ")
            sql.Append("FROM tipos_secre_empleados_departamentos ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a department with an id supplied by the caller, its two dates rendered from Object
    ''' values, and the build-time Now as its audit time.
    ''' </summary>
    Public Function dbCmdInsertSecreDepartamento(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal susuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(635)

            sql.Append("INSERT INTO tipos_secre_empleados_departamentos( id_departamento , descripcion ")
            sql.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" ")
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(susuario))
            sql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one language name for a department, keyed by id_departamento and id_idioma.
    ''' </summary>
    Public Function dbCmdInsertSecreDepartamentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(463)

            sql.Append("INSERT INTO tipos_secre_empleados_departamentos_Idiomas ( id_departamento , id_idioma ")
            sql.Append(", nombre , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sql.Append(") VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Updates the name and audit columns of an existing department language row. A pair with no
    ''' row matches nothing.
    ''' </summary>
    Public Function dbCmdUpdateSecreDepartamentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer, ByVal Nombre As String, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(455)

            sql.Append("UPDATE tipos_secre_empleados_departamentos_Idiomas SET nombre = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(Nombre))
            sql.Append(" , ultima_modificacion_fecha ")
            sql.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_departamento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the description, dates and audit columns of one department found by
    ''' id_departamento.
    ''' </summary>
    Public Function dbCmdUpdateSecreDepartamento(ByVal iId As Integer, ByVal sDescripcion As String, ByVal FechaInicial As Object, ByVal FechaFinal As Object, ByVal sUsuario As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(584)

            sql.Append("UPDATE tipos_secre_empleados_departamentos SET descripcion = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sql.Append(" , ")
            sql.Append(" fecha_inicial = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaInicial))
            sql.Append(" , ")
            sql.Append("fecha_final = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(FechaFinal))
            sql.Append(" , ")
            sql.Append(" ultima_modificacion_fecha = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(" , ")
            sql.Append("ultima_modificacion_usuario=  ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" ")
            sql.Append("WHERE id_departamento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Deletes only the base department row. Its language rows are removed separately by
    ''' dbCmdDeleteSecreDepartamentoIdioma.
    ''' </summary>
    Public Function dbCmdDeleteSecreDepartamento(ByVal iId As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(142)

            sql.Append("Delete tipos_secre_empleados_departamentos ")
            sql.Append("WHERE id_departamento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes a single department name in one language, keyed by department id and language id.
    ''' </summary>
    Public Function dbCmdDeleteSecreDepartamentoIdioma(ByVal iId As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sql = New StringBuilder(226)

            sql.Append("DELETE tipos_secre_empleados_departamentos_idiomas ")
            sql.Append("WHERE id_departamento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId))
            sql.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sql.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString())

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try

    End Function

#End Region


End Module
