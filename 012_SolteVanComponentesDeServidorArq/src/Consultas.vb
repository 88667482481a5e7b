' Builds IDbCommand objects for the member registry (arq_colegiados and its habilitado, laboral,
' colegial and pagos status tables), the entity, person and organisation tables, company
' membership, insurance and registry records, notices, the sync log and the change-tracking rows
' read by the export queries, all on the DBCentral connection. Most functions assemble SQL text in
' a StringBuilder, turn each value into a literal through the connection's QueryLiteral helpers
' and pass the text to NewCommand. None of them runs the command, so executing it, wrapping
' several in one transaction and disposing them is left to the caller. Free-form id lists and
' table names go through the private helpers ListaDeIdentificadores and NombreDeTabla before being
' spliced in, and some builders append caller-supplied audit fragments verbatim. On failure a
' builder writes the exception to the server log and throws LogSavedException in its place.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Text
Imports System.Globalization
Imports Generic.ServiceComponents
Imports System.Data

''' <summary>
''' Declares no fields. The builders look up the DBCentral connection through Database.Item each
''' time they need it, so they keep no shared state and need no set call order among themselves; any
''' order between commands, such as closing a status row before inserting the next, comes from how
''' the caller runs the returned commands.
''' </summary>
Public Module Consultas
    ''' <summary>
    ''' Returns one row per combination of open status rows for the member. The habilitado join is
    ''' inner, so a member with no estatus_habilitado row gives no result at all, while the laboral,
    ''' colegial and pagos joins are outer and only contribute NULL columns when absent.
    ''' </summary>
    Public Function dbCmdSelectColegiados(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            ' The constructor argument is only an initial capacity; longer SQL text still grows
            ' the builder, so the number need not be kept in step when the appended text changes.
            sb = New StringBuilder(815)
            sb.Append("SELECT col.id_colegiado , col.id_tipo_colegiado , col.id_ultima_residencia ")
            sb.Append(", col.fecha_primera_alta , col.numconsejosup , col.id_colegio_origen ")
            sb.Append(", col.codigo_origen , col.id_gestion_cobro , ")
            sb.Append("col.extranjero , eh.id_estatus_habilitado , el.id_estatus_laboral , ")
            sb.Append("ec.id_estatus_colegial , ec.id_tipo_cambio, ep.id_estatus_pagos,col.id_Colegiado_Actual  ")
            sb.Append("FROM (((arq_colegiados col ")
            sb.Append("INNER JOIN arq_estatus_habilitado eh ON col.id_colegiado ")
            sb.Append("= eh.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_laboral el ON col.id_colegiado ")
            sb.Append("= el.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_colegial ec ON col.id_colegiado ")
            sb.Append("= ec.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_pagos ep ON col.id_colegiado ")
            sb.Append("= ep.id_colegiado ")
            ' These filters sit in WHERE rather than in the ON clauses. A member with no laboral,
            ' colegial or pagos row still passes, because the outer join supplies a NULL
            ' fecha_final, but a member whose rows in one of those tables are all closed is
            ' dropped entirely. If a table holds two open rows for the member, the member comes
            ' back twice.
            sb.Append("WHERE ( el.fecha_final IS NULL ) AND ( ec.fecha_final IS NULL ) ")
            sb.Append("AND ( col.id_colegiado = " & iIdColegiado & "  ) AND ( eh.fecha_final IS NULL ) AND ( ep.fecha_final IS NULL ) ")
            ' The command is returned unexecuted; running and disposing it is left to the caller.
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiados Is Nothing Then
                dbCmdSelectColegiados.Dispose()
                dbCmdSelectColegiados = Nothing
            End If
            ' The exception is recorded in the server log first and then replaced by a new
            ' LogSavedException built without arguments, so the caller sees only that type and the
            ' original details live in the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same columns and filters as dbCmdSelectColegiados plus id_entidad, but the habilitado join
    ''' is outer here, so a member without any estatus_habilitado row is still returned, with
    ''' id_estatus_habilitado NULL, as long as the other WHERE tests pass.
    ''' </summary>
    Public Function dbCmdSelectColegiadoParaAltaDocumento(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(815)
            sb.Append("SELECT col.id_colegiado , col.id_tipo_colegiado , col.id_ultima_residencia ")
            sb.Append(", col.fecha_primera_alta , col.numconsejosup , col.id_colegio_origen ")
            sb.Append(", col.codigo_origen , col.id_gestion_cobro , ")
            sb.Append("col.extranjero , eh.id_estatus_habilitado , el.id_estatus_laboral , ")
            sb.Append("ec.id_estatus_colegial , ec.id_tipo_cambio, ep.id_estatus_pagos,col.id_Colegiado_Actual, col.id_entidad  ")
            sb.Append("FROM (((arq_colegiados col ")
            sb.Append(" LEFT OUTER JOIN arq_estatus_habilitado eh ON col.id_colegiado ")
            sb.Append("= eh.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_laboral el ON col.id_colegiado ")
            sb.Append("= el.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_colegial ec ON col.id_colegiado ")
            sb.Append("= ec.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_pagos ep ON col.id_colegiado ")
            sb.Append("= ep.id_colegiado ")
            ' As above, a member whose habilitado rows are all closed is still excluded, because a
            ' present but closed eh row fails eh.fecha_final IS NULL; only having no habilitado
            ' row at all lets the member through with NULL values.
            sb.Append("WHERE ( el.fecha_final IS NULL ) AND ( ec.fecha_final IS NULL ) ")
            sb.Append("AND ( col.id_colegiado = " & iIdColegiado & "  ) AND ( eh.fecha_final IS NULL ) AND ( ep.fecha_final IS NULL ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiadoParaAltaDocumento Is Nothing Then
                dbCmdSelectColegiadoParaAltaDocumento.Dispose()
                dbCmdSelectColegiadoParaAltaDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every ARQ_Extranjero column for the member, or no row when the table holds nothing
    ''' for that id.
    ''' </summary>
    Public Function dbCmdSelectColegiadosExtranjeros(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(588)
            sb.Append("SELECT * FROM ARQ_Extranjero ")
            sb.Append("WHERE Id_Colegiado=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiadosExtranjeros Is Nothing Then
                dbCmdSelectColegiadosExtranjeros.Dispose()
                dbCmdSelectColegiadosExtranjeros = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites eight columns of the arq_colegiados row with the given id: residence,
    ''' first-registration date, observations, numconsejosup, origin college, origin code,
    ''' collection management and the extranjero flag. id_tipo_colegiado, id_entidad and
    ''' id_colegiado_actual are not touched, and the audit columns change only if sAuditUpdate sets
    ''' them.
    ''' </summary>
    Public Function dbCmdUpdateColegiados(ByVal iIdColegiado As Integer, ByVal iIdUltimaResidencia As Integer, ByVal dtFechaPrimeraAlta As Date, ByVal sObservaciones As String, ByVal sNumConsejoSuperior As String, ByVal iIdColegioOrigen As Number, ByVal sCodigoOrigen As String, ByVal iIdGestionCobro As Integer, ByVal bExtranjero As Boolean, ByVal sAuditUpdate As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(210)
            sb.Append("UPDATE arq_colegiados SET id_ultima_residencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUltimaResidencia) & " ")
            sb.Append(", fecha_primera_alta = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaPrimeraAlta) & " ")
            sb.Append(", observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sb.Append(", numconsejosup = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumConsejoSuperior) & " ")
            sb.Append(", id_colegio_origen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegioOrigen) & " ")
            sb.Append(", id_gestion_cobro = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGestionCobro) & " ")
            sb.Append(", codigo_origen = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoOrigen) & " ")
            sb.Append(", extranjero = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bExtranjero) & " ")
            ' sAuditUpdate is appended verbatim between the last SET item and WHERE, so it must be
            ' empty or begin with its own comma, for example ", ultima_modificacion_usuario =
            ' 'x'"; without the leading comma the statement does not parse.
            sb.Append(sAuditUpdate)
            ' No other condition limits the update: every row with that id_colegiado changes, and
            ' none if the id is unknown.
            sb.Append(" WHERE id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiados Is Nothing Then
                dbCmdUpdateColegiados.Dispose()
                dbCmdUpdateColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the NIF of one entity row and stamps user and time. The time is Now on the machine that
    ''' builds the command, not the database server's clock, which is true of every Now-based stamp
    ''' in this module.
    ''' </summary>
    Public Function dbCmdUpdateEntidades(ByVal iIdPersona As Integer, _
                                          ByVal sNIF As String, _
                                          ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(89)
            sb.Append("UPDATE datos_entidades_entidades SET nif = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")
            sb.Append(", ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(", ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append("WHERE id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdPersona) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateEntidades Is Nothing Then
                dbCmdUpdateEntidades.Dispose()
                dbCmdUpdateEntidades = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single count of entity rows carrying exactly this NIF; zero means no entity has it
    ''' yet, and any higher value means at least one does, so a caller can test for a duplicate
    ''' before dbCmdUpdateEntidades or an insert.
    ''' </summary>
    Public Function dbCmdSelectEntidades(ByVal sNIF As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT count ( * ) ")
            sb.Append("FROM datos_entidades_entidades ")
            sb.Append("WHERE nif = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectEntidades Is Nothing Then
                dbCmdSelectEntidades.Dispose()
                dbCmdSelectEntidades = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts one arq_colegiados row with fourteen listed columns and fourteen values in the same
    ''' order; adding or moving a column means editing the column list and the VALUES part together,
    ''' or values land in the wrong columns.
    ''' </summary>
    Public Function dbCmdInsertColegiados(ByVal iIdColegiado As Integer, _
                                             ByVal iIdEntidad As Integer, _
                                             ByVal iIdTipoColegiado As Integer, _
                                             ByVal iIdUltimaResidencia As Integer, _
                                             ByVal dtFechaPrimeraAlta As Object, _
                                             ByVal sObservaciones As String, _
                                             ByVal sNumConSup As String, _
                                             ByVal iIdColegioOrigen As Number, _
                                             ByVal sCodigoOrigen As String, _
                                             ByVal iIdGestionCobro As Integer, _
                                             ByVal bExtranjero As Boolean, _
                                             ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO arq_colegiados ( id_colegiado , id_entidad , id_colegiado_actual, id_tipo_colegiado ")
            sb.Append(", id_ultima_residencia , fecha_primera_alta , observaciones , numconsejosup , id_colegio_origen ")
            sb.Append(", codigo_origen , id_gestion_cobro , extranjero , ultima_modificacion_fecha ")
            sb.Append(", ultima_modificacion_usuario ) VALUES ( " & _
                    Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            ' The iIdColegiado literal is written twice, as id_colegiado and as
            ' id_colegiado_actual, so a new member starts as its own current record, which is the
            ' id_colegiado = id_colegiado_actual state that dbCmdSelectGestionCobroArq and the
            ' export queries require.
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoColegiado) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUltimaResidencia) & " ")
            ' dtFechaPrimeraAlta is typed Object, so the conversion to what FromDateTime accepts
            ' happens at run time; a value that cannot be converted raises an exception that the
            ' Catch logs and replaces with LogSavedException.
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaPrimeraAlta) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sNumConSup) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegioOrigen) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoOrigen) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGestionCobro) & " , " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bExtranjero) & " ")
            ' ultima_modificacion_fecha takes this machine's Now, and ultima_modificacion_usuario
            ' the sUsuario text as a string literal.
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertColegiados Is Nothing Then
                dbCmdInsertColegiados.Dispose()
                dbCmdInsertColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a person row for an entity id; the entity row itself is not created here. The nine
    ''' fixed columns are followed by whatever sAuditInsertInto adds, and the VALUES list is closed
    ''' with sAuditInsertValues, so both fragments must name the same number of items in the same
    ''' order and each must begin with a comma when not empty.
    ''' </summary>
    Public Function dbCmdInsertPersonas(ByVal iIdEntidad As Integer, _
                                      ByVal sNombre As String, _
                                        ByVal sApellido1 As String, _
                                        ByVal sApellido2 As String, _
                                         ByVal dtFechaNacimiento As Date, _
                                         ByVal sSexo As String, _
                                         ByVal bEsEmpleado As Boolean, _
                                        ByVal bEsArquitecto As Boolean, _
                                        ByVal bEsEncargante As Boolean, _
                                        ByVal sAuditInsertInto As String, _
                                        ByVal sAuditInsertValues As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(312)
            sb.Append("INSERT INTO datos_entidades_personas ( id_entidad , nombre , apellido1 ")
            sb.Append(", apellido2 , fecha_nacimiento , sexo , esempleado , esarquitecto , esencargante ")
            sb.Append(sAuditInsertInto)
            sb.Append(") VALUES ")
            sb.Append("(" & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sApellido1) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido2) & " ")
            If IsDBNull(dtFechaNacimiento) OrElse dtFechaNacimiento.GetType Is Nothing Then
                sb.Append(", null ")
            Else
                sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaNacimiento) & " ")
            End If
            ' The three Boolean flags go through FromBoolean, so their written form is whatever
            ' that helper produces for the connection's provider.
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sSexo) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsEmpleado) & " ,")
            sb.Append(" " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsArquitecto) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsEncargante) & " ")
            sb.Append(sAuditInsertValues & " ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertPersonas Is Nothing Then
                dbCmdInsertPersonas.Dispose()
                dbCmdInsertPersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Closes the member's open colegial status rows by giving them fecha_final and stamping user
    ''' and time. Rows that already have an end date are not touched, so a second run finds nothing
    ''' to update; if several rows are open, all receive the same end date. Paired with
    ''' dbCmdInsertEstatusColegial it lets the open row be closed before the next one is inserted.
    ''' </summary>
    Public Function dbCmdUpdateEstatusColegial(ByVal iIdColegiado As Integer, _
                                       ByVal dtFechaFinal As Date, _
                                       ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(126)
            sb.Append("UPDATE arq_estatus_colegial SET fecha_final = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(", ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(", ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " AND fecha_final ")
            sb.Append("IS NULL ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateEstatusColegial Is Nothing Then
                dbCmdUpdateEstatusColegial.Dispose()
                dbCmdUpdateEstatusColegial = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Laboral counterpart of dbCmdUpdateEstatusColegial: only rows with no fecha_final are closed,
    ''' all with the same date, and a repeated run updates nothing.
    ''' </summary>
    Public Function dbCmdUpdateEstatusLaboral(ByVal iIdColegiado As Integer, ByVal dtFechaFinal As Date, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(126)
            sb.Append("UPDATE arq_estatus_laboral SET fecha_final = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(", ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(", ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " AND fecha_final ")
            sb.Append("IS NULL ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateEstatusLaboral Is Nothing Then
                dbCmdUpdateEstatusLaboral.Dispose()
                dbCmdUpdateEstatusLaboral = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the id_entidad of the member row, or no row when the id is unknown.
    ''' </summary>
    Public Function dbCmdSelectEntidadFromColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(81)
            sb.Append("SELECT id_entidad ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectEntidadFromColegiado Is Nothing Then
                dbCmdSelectEntidadFromColegiado.Dispose()
                dbCmdSelectEntidadFromColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest num_ord recorded for the member in the table named by sNombreTabla. MAX
    ''' over no matching rows still yields one row holding NULL, so a member with no entries gives
    ''' NULL rather than an empty result, and a caller adding one must handle that before computing
    ''' the next number.
    ''' </summary>
    Public Function dbCmdSelectNum_Ord(ByVal sNombreTabla As String, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(88)
            sb.Append("SELECT max ( num_ord ) ")
            ' A table name cannot be passed as a literal, so it goes through NombreDeTabla:
            ' "arq_cargos" or "dbo.[arq_cargos]" pass, while a name with a space, quote or
            ' semicolon raises ArgumentException, which the Catch logs and replaces with
            ' LogSavedException like any other failure.
            sb.Append("FROM " & NombreDeTabla(sNombreTabla) & " ")
            sb.Append(" WHERE id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectNum_Ord Is Nothing Then
                dbCmdSelectNum_Ord.Dispose()
                dbCmdSelectNum_Ord = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens a new habilitado status row starting at dtFechaInicial with no end date, which is the
    ''' open row that the eh.fecha_final IS NULL tests in the select builders look for.
    ''' </summary>
    Public Function dbCmdInsertHabilitados(ByVal iIdColegiado As Integer, ByVal dtFechaInicial As Date, ByVal bHabilitado As Boolean, ByVal sUsuario As String) As IDbCommand
        Dim sb As System.Text.StringBuilder
        Try
            Dim iIdEstatus As Integer
            ' The Boolean is stored as a status id: True writes 2 and False writes 1.
            If bHabilitado Then
                iIdEstatus = 2
            Else
                iIdEstatus = 1
            End If
            sb = New System.Text.StringBuilder(230)
            sb.Append("INSERT INTO arq_estatus_habilitado ( id_colegiado , fecha_inicial , fecha_final ")
            sb.Append(", id_estatus_habilitado , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            ' fecha_final is written as the literal NULL, so the new row counts as open
            ' immediately; any earlier open habilitado row for the member is not closed by this
            ' builder.
            sb.Append(", NULL , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertHabilitados Is Nothing Then
                dbCmdInsertHabilitados.Dispose()
                dbCmdInsertHabilitados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts the organisation details of an existing entity id with user and time stamps; only
    ''' datos_entidades_organismos is written, the matching entity row is not created here.
    ''' </summary>
    Public Function dbCmdInsertOrganismos(ByVal iIdEntidad As Integer, _
                                                            ByVal sNombre As String, _
                                                            ByVal iIdTipoOrganismo As Integer, _
                                                            ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(212)
            sb.Append("INSERT INTO datos_entidades_organismos ( id_entidad , nombre , id_tipo_organismo ")
            sb.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ) VALUES ")
            sb.Append("( " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoOrganismo) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertOrganismos Is Nothing Then
                dbCmdInsertOrganismos.Dispose()
                dbCmdInsertOrganismos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts the company record keyed by the company's member id. Six columns and six values: id,
    ''' constitution date, start date, a NULL end date so the company starts open, this machine's
    ''' Now and the user.
    ''' </summary>
    Public Function dbCmdInsertSociedades(ByVal iIdColegiadoSociedad As Integer, _
                                                   ByVal dtFechaConstitucion As Date, _
                                                   ByVal dtFechaInicial As Date, _
                                                   ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(243)
            sb.Append("INSERT INTO arq_sociedades ( id_colegiado_sociedad , fecha_constitucion ")
            sb.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaConstitucion) & " ")

            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , null  ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSociedades Is Nothing Then
                dbCmdInsertSociedades.Dispose()
                dbCmdInsertSociedades = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the person fields of one entity; an entity with no datos_entidades_personas row gives
    ''' no row.
    ''' </summary>
    Public Function dbCmdSelectPersonas(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(170)
            sb.Append("SELECT nombre , apellido1 , apellido2 , fecha_nacimiento , sexo , esarquitecto ")
            sb.Append(", esencargante , esempleado ")
            sb.Append("FROM datos_entidades_personas ")

            sb.Append("WHERE id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectPersonas Is Nothing Then
                dbCmdSelectPersonas.Dispose()
                dbCmdSelectPersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds Id_Colegiado_Actual from arq_colegiados to the person fields through an inner join on
    ''' id_entidad, so an entity linked to several member rows yields one row per member row and an
    ''' entity with none yields nothing.
    ''' </summary>
    Public Function dbCmdSelectDatosBasicosColegiado(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(170)
            sb.Append("SELECT Id_Colegiado_Actual, nombre , apellido1 , apellido2 , fecha_nacimiento , sexo ")
            sb.Append("FROM datos_entidades_personas ")
            sb.Append("INNER JOIN ARQ_Colegiados ON ARQ_Colegiados.Id_Entidad = datos_entidades_personas.Id_Entidad ")
            sb.Append("WHERE datos_entidades_personas.id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosBasicosColegiado Is Nothing Then
                dbCmdSelectDatosBasicosColegiado.Dispose()
                dbCmdSelectDatosBasicosColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the organisation name and type of one entity, or no row if it has no organisation
    ''' record.
    ''' </summary>
    Public Function dbCmdSelectOrganismos(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(111)
            sb.Append("SELECT nombre , id_tipo_organismo ")
            sb.Append("FROM datos_entidades_organismos ")
            sb.Append("WHERE id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectOrganismos Is Nothing Then
                dbCmdSelectOrganismos.Dispose()
                dbCmdSelectOrganismos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the person row of one entity. Unlike dbCmdInsertPersonas, birth date and sex are
    ''' typed Object so a caller can pass DBNull.Value to clear them to SQL null; names and the
    ''' three flags are written on every call.
    ''' </summary>
    Public Function dbCmdUpdatePersonas(ByVal iIdEntidad As Integer, ByVal sNombre As String, _
                                   ByVal sApellido1 As String, _
                                   ByVal sApellido2 As String, ByVal dtFechaNacimiento As Object, _
                                  ByVal sSexo As Object, ByVal bEsEmpleado As Boolean, _
                                   ByVal bEsArquitecto As Boolean, _
                                   ByVal bEsEncargante As Boolean, _
                                   ByVal sAuditUpdate As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(313)
            sb.Append("UPDATE datos_entidades_personas SET nombre = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            sb.Append(", apellido1 = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sApellido1) & " , apellido2 = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sApellido2) & " ")
            ' A DBNull birth date becomes fecha_nacimiento = null; any other value goes to
            ' FromDateTime after a run-time conversion from Object.
            If IsDBNull(dtFechaNacimiento) OrElse dtFechaNacimiento.GetType Is Nothing Then
                sb.Append(", fecha_nacimiento = null ")
            Else
                sb.Append(", fecha_nacimiento = " & _
                Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaNacimiento) & " ")
            End If
            ' Only DBNull counts as missing for sexo; an empty string is not turned into null but
            ' passed to FromString like any other text.
            If IsDBNull(sSexo) Then
                sb.Append(", sexo = null ")
            Else
                sb.Append(", sexo = " & _
                Database.Item("DBCentral").QueryLiteral.FromString(sSexo) & " ")
            End If

            sb.Append(" , esempleado = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsEmpleado) & " ")
            sb.Append(", esarquitecto = " & _
            Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsArquitecto) & " , esencargante ")
            sb.Append("= " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsEncargante) & " ")
            ' sAuditUpdate follows the same rule as in dbCmdUpdateColegiados: empty, or beginning
            ' with a comma, since it sits between the last SET item and WHERE.
            sb.Append(sAuditUpdate)
            sb.Append(" WHERE id_entidad = " & _
                Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdatePersonas Is Nothing Then
                dbCmdUpdatePersonas.Dispose()
                dbCmdUpdatePersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the organisation name and type of one entity; the same leading-comma rule applies
    ''' to sAuditUpdate.
    ''' </summary>
    Public Function dbCmdUpdateOrganismos(ByVal iIdEntidad As Integer, ByVal sNombre As String, _
                                   ByVal iIdTipoOrganismo As Integer, _
                                   ByVal sAuditUpdate As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(194)
            sb.Append("UPDATE datos_entidades_organismos SET nombre = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            sb.Append(", id_tipo_organismo = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoOrganismo) & " ")
            sb.Append(sAuditUpdate)
            sb.Append(" WHERE id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateOrganismos Is Nothing Then
                dbCmdUpdateOrganismos.Dispose()
                dbCmdUpdateOrganismos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Points one member row at another id as its current record and stamps user and time.
    ''' Afterwards the row satisfies id_colegiado = id_colegiado_actual only if both ids are equal,
    ''' so a repointed row drops out of dbCmdSelectGestionCobroArq and the export queries and is
    ''' listed instead by dbCmdSelectNumColegiados for the new id.
    ''' </summary>
    Public Function dbCmdUpdateIdColegiadoActual(ByVal iIdColegiado As Integer, ByVal iIdColegiadoActual As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(178)
            sb.Append("UPDATE arq_colegiados SET id_colegiado_actual = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoActual) & " ")
            sb.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateIdColegiadoActual Is Nothing Then
                dbCmdUpdateIdColegiadoActual.Dispose()
                dbCmdUpdateIdColegiadoActual = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Points every member row whose entity carries the given NIF at iIdColegiadoActual, so one
    ''' call can change several rows. Example: if the NIF belongs to entities 10 and 11 with member
    ''' rows 500 and 900, passing 900 sets both rows' id_colegiado_actual to 900, leaving 900 as its
    ''' own current record and 500 pointing at it.
    ''' </summary>
    Public Function dbCmdUpdateIdColegiadoActualByNif(ByVal iIdColegiadoActual As Integer, ByVal sNIF As String, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(237)
            sb.Append("UPDATE arq_colegiados SET id_colegiado_actual = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoActual) & " ")
            sb.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            ' The subquery returns every entity id with that NIF; if none has it, IN matches
            ' nothing and no row changes.
            sb.Append("WHERE id_entidad IN ( ")

            sb.Append("SELECT id_entidad ")
            sb.Append("FROM datos_entidades_entidades ")
            sb.Append("WHERE nif = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateIdColegiadoActualByNif Is Nothing Then
                dbCmdUpdateIdColegiadoActualByNif.Dispose()
                dbCmdUpdateIdColegiadoActualByNif = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the members linked to a company through arq_sociedadescolegiados with their entity id,
    ''' names, entity type and NIF. The person join is inner, so only members whose entity has a
    ''' person row appear, and no date filter is applied, so past and current links are both
    ''' returned.
    ''' </summary>
    Public Function dbCmdSelectColegiadosSociedad(ByVal Id_Colegiado As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT arq_colegiados.id_colegiado AS id_colegiado , datos_entidades_entidades.id_entidad ")
            sb.Append("AS id_entidad , datos_entidades_personas.nombre ")
            sb.Append("AS nombre , datos_entidades_personas.apellido1 AS apellido1 , ")
            sb.Append("datos_entidades_personas.apellido2 AS apellido2 , datos_entidades_entidades.id_tipo_entidad ")
            sb.Append("AS id_tipo_entidad , datos_entidades_entidades.nif ")
            sb.Append("AS nif ")
            sb.Append("FROM  ((datos_entidades_entidades datos_entidades_entidades ")
            sb.Append("INNER JOIN datos_entidades_personas datos_entidades_personas ")
            sb.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_personas.id_entidad) ")
            sb.Append("INNER JOIN arq_colegiados arq_colegiados ON datos_entidades_personas.id_entidad ")
            sb.Append("= arq_colegiados.id_entidad) ")
            sb.Append("INNER JOIN arq_sociedadescolegiados arq_sociedadescolegiados ")
            sb.Append("ON arq_colegiados.id_colegiado = arq_sociedadescolegiados.id_colegiado")
            sb.Append(" WHERE ARQ_SociedadesColegiados.id_colegiado_sociedad = ")
            ' The company id arrives as a String and is converted to Double with CType before
            ' FromNumber; text that is not a number, such as "12a", raises InvalidCastException,
            ' which the Catch logs and replaces.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(Id_Colegiado, Double)))
            sb.Append(" ")
            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectColegiadosSociedad Is Nothing Then
                dbCmdSelectColegiadosSociedad.Dispose()
                dbCmdSelectColegiadosSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists a company's member partners with a display name built as apellido1 + ' ' + apellido2 +
    ''' ' ,' + nombre, so surnames A and B with name C give "A B ,C", plus the share percentage and
    ''' the link dates. With + concatenation, a NULL part makes the whole Nombre NULL where the
    ''' server propagates NULL through concatenation, as SQL Server does by default.
    ''' </summary>
    Public Function dbCmdSelectNombreColegiadosSociedad(ByVal IdColegiadoSociedad As Integer, ByVal dtFecha As Date) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT ARQ_SociedadesColegiados.id_colegiado_sociedad as Id_Sociedad,arq_colegiados.id_colegiado AS id_colegiado,  ")

            sb.Append("datos_entidades_personas.apellido1 + ' ' + ")
            sb.Append("datos_entidades_personas.apellido2 +' ,'+ datos_entidades_personas.nombre as Nombre, Porcentaje_Participacion as Porcentaje,Fecha_Inicial, Fecha_Final ")
            sb.Append("FROM ((datos_entidades_entidades datos_entidades_entidades ")
            sb.Append("INNER JOIN datos_entidades_personas datos_entidades_personas ")
            sb.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_personas.id_entidad) ")
            sb.Append("INNER JOIN arq_colegiados arq_colegiados ON datos_entidades_personas.id_entidad ")
            sb.Append("= arq_colegiados.id_entidad) ")
            sb.Append("INNER JOIN arq_sociedadescolegiados arq_sociedadescolegiados ")
            sb.Append("ON arq_colegiados.id_colegiado = arq_sociedadescolegiados.id_colegiado")
            sb.Append(" WHERE ARQ_SociedadesColegiados.id_colegiado_sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(IdColegiadoSociedad))
            sb.Append(" ")
            ' dtFecha <> Nothing compares against the default Date, midnight of year 1, so an
            ' unset date takes the else branch. The dated filter applies only when a date is given
            ' and the company id is below 20000: id 150 with a date returns links valid on that
            ' date, both bounds inclusive, while id 25000 with the same date gets only links with
            ' no Fecha_Final.
            If dtFecha <> Nothing AndAlso IdColegiadoSociedad < 20000 Then
                sb.Append(" AND Fecha_inicial<=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
                sb.Append(" AND (Fecha_Final is null or Fecha_Final>=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ")")
            Else
                sb.Append(" AND (Fecha_Final is null) ")
            End If

            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectNombreColegiadosSociedad Is Nothing Then
                dbCmdSelectNombreColegiadosSociedad.Dispose()
                dbCmdSelectNombreColegiadosSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes Nothing for the date, which becomes the default Date, so this overload always returns
    ''' only links without a Fecha_Final.
    ''' </summary>
    Public Function dbCmdSelectNombreColegiadosSociedad(ByVal IdColegiadoSociedad As Integer) As IDbCommand
        Try
            Return dbCmdSelectNombreColegiadosSociedad(IdColegiadoSociedad, Nothing)

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Chooses the SQL form by the connection's provider: SQL Server gets the comma-join version,
    ''' any other provider the parenthesised LEFT JOIN version. The two results differ by one
    ''' column, as the OleDB form also returns arq_sociedadescolegiados.id_colegiado.
    ''' </summary>
    Public Function dbCmdSelectsociedadesColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                Return dbCmdSelectsociedadesColegiadoSqlServer(iIdColegiado)
            Else
                Return dbCmdSelectsociedadesColegiadoOleDB(iIdColegiado)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Finds the companies a member belongs to: asco links the member (asco.id_colegiado) to the
    ''' company's own member row ac (asco.id_colegiado_sociedad), whose entity must be of type 2 and
    ''' have an organisation row supplying the company name. With the join conditions in WHERE these
    ''' comma joins behave as inner joins.
    ''' </summary>
    Public Function dbCmdSelectsociedadesColegiadoSqlServer(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(454)
            sb.Append("SELECT ac.id_colegiado , dee.id_entidad , deo.nombre , dee.id_tipo_entidad ")
            sb.Append(", dee.nif ")
            sb.Append("FROM arq_colegiados AS ac , datos_entidades_entidades AS dee , datos_entidades_organismos ")
            sb.Append("AS deo , arq_sociedadescolegiados AS asco ")
            sb.Append("WHERE ac.id_colegiado = asco.id_colegiado_sociedad AND asco.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ")
            sb.Append("AND ac.id_entidad = dee.id_entidad AND dee.id_entidad = deo.id_entidad ")
            sb.Append("AND dee.id_tipo_entidad = " & 2 & "")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmdSelectsociedadesColegiadoSqlServer Is Nothing Then
                dbCmdSelectsociedadesColegiadoSqlServer.Dispose()
                dbCmdSelectsociedadesColegiadoSqlServer = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same question written with LEFT JOINs nested in parentheses, one pair per added join. The
    ''' WHERE tests on id_tipo_entidad and on the link's id_colegiado reject the NULL rows the first
    ''' two LEFT JOINs would add, so the result matches the SQL Server form except that a company
    ''' with no organisation row still appears here, with nombre NULL.
    ''' </summary>
    Public Function dbCmdSelectsociedadesColegiadoOleDB(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(768)
            sb.Append("SELECT arq_colegiados.id_colegiado , datos_entidades_entidades.id_entidad ")
            sb.Append(", datos_entidades_organismos.nombre , datos_entidades_entidades.id_tipo_entidad ")
            sb.Append(", datos_entidades_entidades.nif , arq_sociedadescolegiados.id_colegiado ")
            sb.Append("FROM ( ( arq_colegiados ")
            sb.Append("LEFT JOIN datos_entidades_entidades ON arq_colegiados.id_entidad = datos_entidades_entidades.id_entidad ")
            sb.Append(") ")
            sb.Append("LEFT JOIN arq_sociedadescolegiados ON arq_colegiados.id_colegiado = ")
            sb.Append("ARQ_SOCIEDADESCOLEGIADOS.ID_COLEGIADO_SOCIEDAD ) ")
            sb.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sb.Append("= datos_entidades_organismos.id_entidad ")
            sb.Append("WHERE ( ( ( datos_entidades_entidades.id_tipo_entidad ) = 2 ) AND ")
            sb.Append("( ( arq_sociedadescolegiados.id_colegiado ) = ")
            sb.Append(iIdColegiado)
            sb.Append(" ) ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectsociedadesColegiadoOleDB Is Nothing Then
                dbCmdSelectsociedadesColegiadoOleDB.Dispose()
                dbCmdSelectsociedadesColegiadoOleDB = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts the member's notices still in force: those with no fecha_baja or with a fecha_baja
    ''' later than the database's own clock. Unlike the Now-based audit stamps, this comparison is
    ''' evaluated on the server.
    ''' </summary>
    Public Function dbCmdSelectCountAvisosColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(454)
            sb.Append("Select Count(*) ")
            sb.Append("from arq_avisos  ")
            sb.Append("WHERE id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ")
            sb.Append("AND ( fecha_baja is null or ")
            ' getdate() is the SQL Server function and now() the one sent to any other provider;
            ' each branch also carries the parenthesis that closes the OR group, so both must keep
            ' it.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                sb.Append("Fecha_baja > getdate() ) ")
            Else
                sb.Append("Fecha_baja > now() ) ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectCountAvisosColegiado Is Nothing Then
                dbCmdSelectCountAvisosColegiado.Dispose()
                dbCmdSelectCountAvisosColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the full notice rows behind dbCmdSelectCountAvisosColegiado, with the same in-force
    ''' test on fecha_baja.
    ''' </summary>
    Public Function dbCmdSelectAvisosColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("Select * ")
            sb.Append("from arq_avisos ")
            sb.Append("WHERE id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ")
            sb.Append("AND ( fecha_baja is null or ")
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                sb.Append("Fecha_baja > getdate() ) ")
            Else
                sb.Append("Fecha_baja > now() ) ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAvisosColegiado Is Nothing Then
                dbCmdSelectAvisosColegiado.Dispose()
                dbCmdSelectAvisosColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the in-force notices of several members given as a comma-separated id list, with or
    ''' without one pair of surrounding parentheses.
    ''' </summary>
    Public Function dbCmdSelectAvisosColegiados(ByVal sIdsColegiados As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("Select * ")
            sb.Append("from arq_avisos ")
            sb.Append("WHERE id_colegiado IN ")
            ' A Nothing list fails at Trim, and that exception is logged and replaced like any
            ' other.
            Dim sListaIds As String = sIdsColegiados.Trim
            ' "(4, 7)" is trimmed and stripped to "4, 7", which ListaDeIdentificadores rebuilds as
            ' "4,7", so the clause reads id_colegiado IN (4,7). Only one outer pair is removed,
            ' and only when both ends are parentheses.
            If sListaIds.StartsWith("(") AndAlso sListaIds.EndsWith(")") Then
                sListaIds = sListaIds.Substring(1, sListaIds.Length - 2)
            End If
            ' An empty list, including "()", leaves one empty item that makes Long.Parse throw, so
            ' the builder never produces IN (); the failure reaches the caller as
            ' LogSavedException.
            sb.Append("(" & ListaDeIdentificadores(sListaIds) & ")")
            sb.Append(" ")
            sb.Append("AND ( fecha_baja is null or ")
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                sb.Append("Fecha_baja > getdate() ) ")
            Else
                sb.Append("Fecha_baja > now() ) ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAvisosColegiados Is Nothing Then
                dbCmdSelectAvisosColegiados.Dispose()
                dbCmdSelectAvisosColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the id of the member's open habilitado status; more than one open row gives more
    ''' than one id, and none gives an empty result.
    ''' </summary>
    Public Function dbCmdSelectTipoHabilitado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT Id_Estatus_Habilitado ")
            sb.Append("FROM arq_estatus_habilitado ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND fecha_final is null")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTipoHabilitado Is Nothing Then
                dbCmdSelectTipoHabilitado.Dispose()
                dbCmdSelectTipoHabilitado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists the member ids whose current record is the given id, excluding the row that is its own
    ''' current record; if no other row points at the id, the result is empty.
    ''' </summary>
    Public Function dbCmdSelectNumColegiados(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT id_colegiado ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado_actual = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND id_colegiado<>id_colegiado_actual")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectNumColegiados Is Nothing Then
                dbCmdSelectNumColegiados.Dispose()
                dbCmdSelectNumColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the default values of the attributes of the given scopes. The first scope opens the
    ''' WHERE clause and each further one adds an OR, so (3, 5) gives WHERE id_ambito = 3 OR
    ''' id_ambito = 5 in literal form; with no arguments the loop never runs, no WHERE is written
    ''' and every row of tipos_arq_atributos is returned.
    ''' </summary>
    Public Function dbCmdSelectAtributosArq(ByVal ParamArray iAmbitos() As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            Dim i As Integer
            sb = New StringBuilder(84)
            sb.Append("SELECT id_ambito,id_atributo,valor_Defecto ")
            sb.Append("FROM tipos_arq_atributos ")
            For i = 0 To iAmbitos.Length - 1
                If i = 0 Then
                    sb.Append("WHERE id_ambito = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAmbitos(i)) & " ")
                Else
                    sb.Append(" OR id_ambito = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAmbitos(i)) & " ")
                End If
            Next

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAtributosArq Is Nothing Then
                dbCmdSelectAtributosArq.Dispose()
                dbCmdSelectAtributosArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns only the member's incompatibility rows with no fecha_final.
    ''' </summary>
    Public Function dbCmdSelectIncompatibilidadesArq(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(184)
            sb.Append("SELECT  ")
            sb.Append(" a.* ")
            sb.Append(" FROM arq_incompatibilidades a ")
            sb.Append(" WHERE ( a.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ) AND ( a.fecha_final ")
            sb.Append(" IS NULL ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectIncompatibilidadesArq Is Nothing Then
                dbCmdSelectIncompatibilidadesArq.Dispose()
                dbCmdSelectIncompatibilidadesArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies no date filter, so every arq_obrashabilitados row of the member is returned, open or
    ''' closed.
    ''' </summary>
    Public Function dbCmdSelectObrasHabilitadasArq(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(184)
            sb.Append("SELECT  ")
            sb.Append(" a.* ")
            sb.Append(" FROM arq_obrashabilitados a ")
            sb.Append(" WHERE ( a.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectObrasHabilitadasArq Is Nothing Then
                dbCmdSelectObrasHabilitadasArq.Dispose()
                dbCmdSelectObrasHabilitadasArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Joins the member to its personal discounts and keeps rows whose fecha_final, left
    ''' unqualified, is NULL; the database resolves which joined table that column belongs to.
    ''' </summary>
    Public Function dbCmdSelectDescuentosPersonalesArq(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(184)
            sb.Append(" SELECT c.Id_Entidad, p.Identificador_Descuento, c.Id_Tipo_Colegiado, p.Porcentaje_Descuento ")
            sb.Append(" FROM ARQ_Colegiados c INNER JOIN ")
            sb.Append(" ARQ_Descuentos_Personales p ON c.Id_Colegiado = p.Id_Colegiado ")
            sb.Append(" WHERE ( c.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ) ")
            sb.Append(" and ( fecha_final is null ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDescuentosPersonalesArq Is Nothing Then
                dbCmdSelectDescuentosPersonalesArq.Dispose()
                dbCmdSelectDescuentosPersonalesArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns sanctions in force on dtFecha: started on or before it and either not ended or
    ''' ending on or after it, so both ends are inclusive. For a day D, a sanction ending on D
    ''' matches and one starting on D + 1 does not.
    ''' </summary>
    Public Function dbCmdSelectSancionesArq(ByVal iIdColegiado As Integer, ByVal dtFecha As Date) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(184)
            sb.Append("SELECT  ")
            sb.Append(" a.* ")
            sb.Append(" FROM arq_sanciones a ")
            sb.Append(" WHERE  a.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" AND a.fecha_inicial <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sb.Append(" AND (a.fecha_final>=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sb.Append(" or a.fecha_final is NULL) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectSancionesArq Is Nothing Then
                dbCmdSelectSancionesArq.Dispose()
                dbCmdSelectSancionesArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one attribute value for a member and scope; sValor is always written as a string
    ''' literal, whatever the attribute holds.
    ''' </summary>
    Public Function dbCmdInsertNuevoAtributoColegiado(ByVal iIdColegiado As Integer, _
                                                ByVal iIdAmbito As Integer, _
                                                ByVal iIdAtributo As Integer, _
                                                ByVal sValor As String, _
                                                ByVal sAuditInsertInto As String, _
                                                ByVal sAuditInsertValues As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(250)
            ' sAuditInsertInto is spliced inside the column list just before the closing
            ' parenthesis, so when not empty it must begin with a comma and name as many columns
            ' as sAuditInsertValues later supplies values.
            sb.Append("INSERT INTO Arq_Atributos ( id_colegiado , id_ambito , id_atributo , valor " & sAuditInsertInto & ")")
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , " & _
                                 Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAmbito) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo) & " , " & _
                        Database.Item("DBCentral").QueryLiteral.FromString(sValor) & " ")

            sb.Append(sAuditInsertValues & " ) ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertNuevoAtributoColegiado Is Nothing Then
                dbCmdInsertNuevoAtributoColegiado.Dispose()
                dbCmdInsertNuevoAtributoColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a colegial status row with explicit start and end dates, residence, change type and
    ''' status.
    ''' </summary>
    Public Function dbCmdInsertEstatusColegial(ByVal iIdColegiado As Integer, _
                                                ByVal dtFechaInicial As Date, _
                                                ByVal dtFechaFinal As Date, _
                                                   ByVal iIdResidencia As Integer, _
                                                   ByVal iIdTipoCambio As Number, _
                                                   ByVal iIdEstatusColegial As Integer, _
                                                ByVal sAuditInsertInto As String, _
                                                ByVal sAuditInsertValues As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(250)
            sb.Append("INSERT INTO Arq_Estatus_Colegial ( id_colegiado , fecha_inicial , fecha_final , id_residencia , id_tipo_cambio , id_estatus_colegial " & sAuditInsertInto & ")")
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , ")
            ' fecha_final comes from dtFechaFinal rather than a literal NULL as in
            ' dbCmdInsertHabilitados; whether a given Date is written as NULL is left to
            ' FromDateTime, and the row counts as open for the select builders only if it is.
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResidencia) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCambio) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusColegial) & " ")
            sb.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertEstatusColegial Is Nothing Then
                dbCmdInsertEstatusColegial.Dispose()
                dbCmdInsertEstatusColegial = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a laboral status row with the same layout and audit-fragment rules as
    ''' dbCmdInsertEstatusColegial, without residence or change type.
    ''' </summary>
    Public Function dbCmdInsertEstatusLaboral(ByVal iIdColegiado As Integer, _
                                              ByVal dtFechaInicial As Date, _
                                              ByVal dtFechaFinal As Date, _
                                                   ByVal iIdEstatusLaboral As Integer, _
                                              ByVal sAuditInsertInto As String, _
                                                ByVal sAuditInsertValues As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(250)
            sb.Append("INSERT INTO Arq_Estatus_Laboral ( id_colegiado , fecha_inicial , fecha_final , id_estatus_laboral " & sAuditInsertInto & ")")
            sb.Append(" Values ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusLaboral) & " ")
            sb.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertEstatusLaboral Is Nothing Then
                dbCmdInsertEstatusLaboral.Dispose()
                dbCmdInsertEstatusLaboral = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a pagos status row with the same layout and audit-fragment rules as the laboral
    ''' insert.
    ''' </summary>
    Public Function dbCmdInsertEstatusPagos(ByVal iIdColegiado As Integer, _
                                          ByVal dtFechaInicial As Date, _
                                          ByVal dtFechaFinal As Date, _
                                                   ByVal iIdEstatusPagos As Integer, _
                                          ByVal sAuditInsertInto As String, _
                                                ByVal sAuditInsertValues As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(250)
            sb.Append("INSERT INTO Arq_Estatus_Pagos ( id_colegiado , fecha_inicial , fecha_final , id_estatus_pagos " & sAuditInsertInto & ")")
            sb.Append(" Values ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " , ")
            sb.Append("" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusPagos) & " ")
            sb.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertEstatusPagos Is Nothing Then
                dbCmdInsertEstatusPagos.Dispose()
                dbCmdInsertEstatusPagos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns only the status id of the member's open pagos rows, the same rows
    ''' dbCmdSelectArqEstatusPagos returns in full.
    ''' </summary>
    Public Function dbCmdSelectEstatusEconomicoColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(724)
            sb.Append("SELECT  ")
            sb.Append(" a.id_estatus_pagos ")
            sb.Append("FROM arq_estatus_pagos a ")
            sb.Append("WHERE ( a.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ) AND ( a.fecha_final ")
            sb.Append("IS NULL ) ")


            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectEstatusEconomicoColegiado Is Nothing Then
                dbCmdSelectEstatusEconomicoColegiado.Dispose()
                dbCmdSelectEstatusEconomicoColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The two conditions together return a row only when iIdColegiado is its own current record.
    ''' For member 500 whose row has id_colegiado_actual 500 the collection id comes back; if row
    ''' 500 has been pointed at 900, neither row 500 nor row 900 matches and the result is empty.
    ''' </summary>
    Public Function dbCmdSelectGestionCobroArq(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(208)
            sb.Append("SELECT id_gestion_cobro ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado_actual = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND id_colegiado = id_colegiado_actual ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectGestionCobroArq Is Nothing Then
                dbCmdSelectGestionCobroArq.Dispose()
                dbCmdSelectGestionCobroArq = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the member type of the row with that id, or no row.
    ''' </summary>
    Public Function dbCmdSelectTipoColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(208)
            sb.Append("SELECT id_tipo_colegiado ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTipoColegiado Is Nothing Then
                dbCmdSelectTipoColegiado.Dispose()
                dbCmdSelectTipoColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the member's open colegial rows newest first by fecha_inicial, so a caller reading
    ''' the first row gets the latest one when several are open.
    ''' </summary>
    Public Function dbCmdSelectArqEstatusColegial(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(208)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_estatus_colegial ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND fecha_final is null ")
            sb.Append("order by fecha_inicial desc ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectArqEstatusColegial Is Nothing Then
                dbCmdSelectArqEstatusColegial.Dispose()
                dbCmdSelectArqEstatusColegial = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Open laboral rows of the member, newest fecha_inicial first.
    ''' </summary>
    Public Function dbCmdSelectArqEstatusLaboral(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(208)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_estatus_laboral ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND fecha_final is null ")
            sb.Append("order by fecha_inicial desc ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectArqEstatusLaboral Is Nothing Then
                dbCmdSelectArqEstatusLaboral.Dispose()
                dbCmdSelectArqEstatusLaboral = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Open pagos rows of the member, newest fecha_inicial first.
    ''' </summary>
    Public Function dbCmdSelectArqEstatusPagos(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(208)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_estatus_pagos ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append("AND fecha_final is null ")
            sb.Append("order by fecha_inicial desc ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectArqEstatusPagos Is Nothing Then
                dbCmdSelectArqEstatusPagos.Dispose()
                dbCmdSelectArqEstatusPagos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every member row of the entity, possibly more than one and possibly none.
    ''' </summary>
    Public Function dbCmdSelectColegiadoIdentidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_entidad = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiadoIdentidad Is Nothing Then
                dbCmdSelectColegiadoIdentidad.Dispose()
                dbCmdSelectColegiadoIdentidad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the full member row for that id, or no row.
    ''' </summary>
    Public Function dbCmdSelectColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado= " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiado Is Nothing Then
                dbCmdSelectColegiado.Dispose()
                dbCmdSelectColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Stamps user and this machine's Now on one member row without changing any data column.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoAuditoria(ByVal iIdColegiado As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados SET  ")
            sb.Append(" ultima_modificacion_usuario = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(" ,ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoAuditoria Is Nothing Then
                dbCmdUpdateColegiadoAuditoria.Dispose()
                dbCmdUpdateColegiadoAuditoria = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Keyed on id_colegiado_Actual, so it stamps the time on every member row pointing at that
    ''' current id, including rows repointed to it; no user is recorded.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoFechaAuditoria(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados SET  ")
            sb.Append(" ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

            sb.Append("WHERE id_colegiado_Actual = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoFechaAuditoria Is Nothing Then
                dbCmdUpdateColegiadoFechaAuditoria.Dispose()
                dbCmdUpdateColegiadoFechaAuditoria = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored residence id of the member row.
    ''' </summary>
    Public Function dbCmdSelectUltimaResidenciaColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT id_ultima_residencia ")
            sb.Append("FROM arq_colegiados ")
            sb.Append("WHERE id_colegiado= " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectUltimaResidenciaColegiado Is Nothing Then
                dbCmdSelectUltimaResidenciaColegiado.Dispose()
                dbCmdSelectUltimaResidenciaColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest num_cargo of the member in arq_cargos; with no cargos MAX still returns
    ''' one row holding NULL.
    ''' </summary>
    Public Function dbCmdSelectIdUltimoCargoDeColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT MAX(num_cargo) ")
            sb.Append("FROM arq_cargos ")
            sb.Append("WHERE id_colegiado= " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectIdUltimoCargoDeColegiado Is Nothing Then
                dbCmdSelectIdUltimoCargoDeColegiado.Dispose()
                dbCmdSelectIdUltimoCargoDeColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates the change-tracking row that the export queries read by date range. If no tracking
    ''' row exists for the id yet, the UPDATE affects nothing;
    ''' dbCmdInsertColegiadoUltimaModificacionFecha is the builder that creates one.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoUltimaModificacionFecha(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados_Ultima_Modificacion SET  ")
            sb.Append(" ultima_modificacion_fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoUltimaModificacionFecha Is Nothing Then
                dbCmdUpdateColegiadoUltimaModificacionFecha.Dispose()
                dbCmdUpdateColegiadoUltimaModificacionFecha = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates the tracking row with the member id and this machine's Now, written as INSERT
    ''' without INTO, which SQL Server accepts.
    ''' </summary>
    Public Function dbCmdInsertColegiadoUltimaModificacionFecha(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("INSERT arq_colegiados_Ultima_Modificacion ( Id_Colegiado,  ultima_modificacion_fecha )  ")
            sb.Append(" Values ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertColegiadoUltimaModificacionFecha Is Nothing Then
                dbCmdInsertColegiadoUltimaModificacionFecha.Dispose()
                dbCmdInsertColegiadoUltimaModificacionFecha = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Starting from one member id, finds every member row whose entity has the same NIF, the
    ''' starting row included, and returns each as SociedadeAnterior with the shared NIF, ordered by
    ''' that id. The nested INNER JOIN ... ON ... ON form first joins arq_colegiados to its entity
    ''' and then matches that NIF against the aliased entity table.
    ''' </summary>
    Public Function dbCmdSelectSociedadesAntSociedad(ByVal Id_Sociedad As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT ARQ_Colegiados.Id_Colegiado as id_colegiado, ARQ_Colegiados_1.Id_Colegiado AS SociedadeAnterior, DATOS_ENTIDADES_Entidades_1.NIF ")
            sb.Append("FROM DATOS_ENTIDADES_Entidades DATOS_ENTIDADES_Entidades_1 ")
            ' The dbo. schema prefix on the NIF column ties this text to SQL Server.
            sb.Append("INNER JOIN  ARQ_Colegiados ARQ_Colegiados_1 ON DATOS_ENTIDADES_Entidades_1.Id_Entidad = ARQ_Colegiados_1.Id_Entidad INNER JOIN ARQ_Colegiados INNER JOIN DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ON DATOS_ENTIDADES_Entidades_1.NIF = dbo.DATOS_ENTIDADES_Entidades.NIF ")
            sb.Append(" WHERE ARQ_Colegiados.Id_Colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(Id_Sociedad, Double)))
            sb.Append(" ORDER BY SociedadeAnterior")

            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectSociedadesAntSociedad Is Nothing Then
                dbCmdSelectSociedadesAntSociedad.Dispose()
                dbCmdSelectSociedadesAntSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the full arq_sociedades row of the company; the String id is converted with CType to
    ''' Double, and text that is not a number fails there.
    ''' </summary>
    Public Function dbCmdSelectDatosSociedad(ByVal iIdSociedad As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT * ")
            sb.Append("FROM arq_sociedades ")
            sb.Append(" WHERE Id_Colegiado_sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdSociedad, Double)))

            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectDatosSociedad Is Nothing Then
                dbCmdSelectDatosSociedad.Dispose()
                dbCmdSelectDatosSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' With bVigente True only characteristics rows without Fecha_baja are returned; with False
    ''' every row, current and withdrawn, comes back, ordered by Fecha_Alta in both cases.
    ''' </summary>
    Public Function dbCmdSelectSociedadCaracteristicas(ByVal iIdSociedad As String, ByVal bVigente As Boolean) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT Id_Colegiado_Sociedad,Fecha_Alta,Fecha_Baja,Fecha_Inicial,Fecha_Final,Actividad,Patrimonio,Historico ")
            sb.Append(" FROM arq_sociedades_caracteristicas ")
            sb.Append(" WHERE Id_Colegiado_sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdSociedad, Double)))
            If bVigente Then
                sb.Append(" And Fecha_baja is null ")
            End If
            sb.Append(" ORDER BY Fecha_Alta ")
            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectSociedadCaracteristicas Is Nothing Then
                dbCmdSelectSociedadCaracteristicas.Dispose()
                dbCmdSelectSociedadCaracteristicas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Puts two groups of company participants in one result: members through
    ''' ARQ_SociedadesColegiados and non-member professionals through Arq_SociedadesProfesionales.
    ''' Members get Es_Profesional and Es_Arquitecto fixed at 1 and their member id both as
    ''' Arquitecto and, converted to varchar, as Id_Colegiado; professionals get -1 as Arquitecto
    ''' and Num_Colegiado as Id_Colegiado, so each column has a compatible type in both branches.
    ''' </summary>
    Public Function dbCmdSelectSociedadesColegiadosProfesionales(ByVal Id_Sociedad As String, ByVal bVigente As Boolean) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append(" SELECT     ARQ_SociedadesColegiados.Id_Colegiado as Arquitecto, ARQ_SociedadesColegiados.Id_Colegiado_Sociedad, arq_colegiados.id_entidad, convert(varchar,ARQ_SociedadesColegiados.Id_Colegiado) as Id_Colegiado, 1 as Es_Profesional, 1 as Es_Arquitecto,'Arquitecto' AS Profesion, 'TORTAFEN' as Colegio, '' as Num_Colegiado,")
            sb.Append(" DATOS_ENTIDADES_Entidades.NIF,  DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 AS Nombre,  ")
            sb.Append(" Fecha_Inicial, Fecha_Final,   ")
            sb.Append(" Porcentaje_Participacion as Porcentaje, Administrador,    Fecha_Inicial_Representacion_Adm, Fecha_final_Representacion_Adm, Id_Tipo_Actuacion_Adm,Historico ")
            sb.Append(" FROM         DATOS_ENTIDADES_Personas INNER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Entidades ON DATOS_ENTIDADES_Personas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN ")
            sb.Append(" ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad INNER JOIN ")
            sb.Append(" ARQ_SociedadesColegiados ON ARQ_Colegiados.Id_Colegiado = ARQ_SociedadesColegiados.Id_Colegiado ")
            sb.Append(" WHERE  id_colegiado_sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(Id_Sociedad, Double)))
            ' bVigente picks one side only: True keeps links without Fecha_final and False keeps
            ' only ended links, so one call never returns both. The same choice is repeated for
            ' the second branch.
            If bVigente Then
                sb.Append(" And Fecha_final is null ")
            Else
                sb.Append(" And Fecha_final is not null ")
            End If
            ' UNION, not UNION ALL, removes identical rows across the two branches, and the ORDER
            ' BY after the second branch sorts the combined set by historico descending and then
            ' fecha_inicial.
            sb.Append(" UNION ")
            sb.Append(" SELECT  -1 as Arquitecto,Id_Colegiado_Sociedad,  Arq_SociedadesProfesionales.id_entidad, Num_Colegiado as Id_Colegiado,Profesional as Es_Profesional , Arquitecto as Es_Arquitecto, Profesion, Colegio, Num_Colegiado,")
            sb.Append(" DATOS_ENTIDADES_Entidades.NIF,  DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 AS Nombre,  ")
            sb.Append(" fecha_inicial, fecha_final, porcentaje_participacion as Porcentaje, Administrador,   Fecha_Inicial_Representacion_Adm, Fecha_final_Representacion_Adm, Id_Tipo_Actuacion_Adm, Historico ")
            sb.Append(" FROM         DATOS_ENTIDADES_Personas INNER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Entidades ON DATOS_ENTIDADES_Personas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN ")
            sb.Append(" Arq_SociedadesProfesionales ON DATOS_ENTIDADES_Entidades.Id_Entidad = Arq_SociedadesProfesionales.Id_Entidad ")
            sb.Append(" WHERE  id_colegiado_sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(Id_Sociedad, Double)))
            If bVigente Then
                sb.Append(" And Fecha_final is null ")
            Else
                sb.Append(" And Fecha_final is not null ")
            End If
            sb.Append(" ORDER by historico desc, fecha_inicial ")
            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectSociedadesColegiadosProfesionales Is Nothing Then
                dbCmdSelectSociedadesColegiadosProfesionales.Dispose()
                dbCmdSelectSociedadesColegiadosProfesionales = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a member's link to a company: eleven columns and eleven values in the same order.
    ''' Fecha_Final is not in the list, so it is left to the column's default. Fecha_Alta and
    ''' ultima_modificacion_fecha come from two separate calls to Now and may differ slightly.
    ''' </summary>
    Public Function dbCmdInsertSociedadesProfesionalesColegiados(ByVal iIdColegiadoSociedad As Integer, ByVal iIdColegiado As Integer, ByVal dtFechaInicial As Date, ByVal dPorcentaje As Double, ByVal iAdministrador As Byte, ByVal dtFechaInicioRepresentacionAdm As Date, ByVal dtFechaFinRepresentacionAdm As Date, ByVal iIdTipoActuacionAdm As Byte, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO ARQ_SociedadesColegiados(id_colegiado_Sociedad ,Id_colegiado  ")
            sb.Append(", Fecha_Inicial , Fecha_Alta ,  porcentaje_participacion ")
            sb.Append(", administrador ,  Fecha_Inicial_Representacion_Adm, Fecha_final_Representacion_Adm, Id_Tipo_Actuacion_Adm,ultima_modificacion_fecha,  ultima_modificacion_usuario ) ")
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPorcentaje) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAdministrador) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioRepresentacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinRepresentacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoActuacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSociedadesProfesionalesColegiados Is Nothing Then
                dbCmdInsertSociedadesProfesionalesColegiados.Dispose()
                dbCmdInsertSociedadesProfesionalesColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a professional's link to a company keyed by entity id rather than member id, so
    ''' people who are not members can be recorded. Sixteen columns and sixteen values in the same
    ''' order; the Byte flags go through FromNumber and Fecha_Final is not written.
    ''' </summary>
    Public Function dbCmdInsertSociedadesProfesionalesPersonas(ByVal iIdColegiadoSociedad As Integer, ByVal iIdEntidad As Integer, ByVal dtFechaInicial As Date, ByVal sProfesion As String, ByVal dPorcentaje As Double, ByVal iAdministrador As Byte, ByVal iProfesional As Byte, ByVal iArquitecto As Byte, ByVal sColegio As String, ByVal sNumColegio As String, ByVal dtFechaInicioRepresentacionAdm As Date, ByVal dtFechaFinRepresentacionAdm As Date, ByVal iIdTipoActuacionAdm As Byte, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO ARQ_SociedadesProfesionales(id_colegiado_Sociedad ,Id_entidad  ")
            sb.Append(" ,Fecha_Inicial , Fecha_Alta ,  profesion, porcentaje_participacion, administrador, profesional, arquitecto ")
            sb.Append(" , Colegio, Num_Colegiado, Fecha_Inicial_Representacion_Adm, Fecha_final_Representacion_Adm, Id_Tipo_Actuacion_Adm, ultima_modificacion_fecha,  ultima_modificacion_usuario ) ")
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sProfesion) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPorcentaje) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAdministrador) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iProfesional) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iArquitecto) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sColegio) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumColegio) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioRepresentacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinRepresentacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoActuacionAdm) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSociedadesProfesionalesPersonas Is Nothing Then
                dbCmdInsertSociedadesProfesionalesPersonas.Dispose()
                dbCmdInsertSociedadesProfesionalesPersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Ends a member link identified by company, member and Fecha_Inicial: sets Fecha_Final to the
    ''' given date, Fecha_baja to this machine's Now and historico to iIdHistorico. The
    ''' Fecha_Inicial test is an equality on a literal, so a date carrying a different time of day
    ''' than the stored one matches no row.
    ''' </summary>
    Public Function dbCmdUpdateSociedadesProfesionalesColegiados(ByVal iIdColegiadoSociedad As Integer, ByVal iIdColegiado As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdHistorico As Byte, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append(" UPDATE ARQ_SociedadesColegiados SET ")
            sb.Append(" Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(" ,Fecha_baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,historico = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdHistorico) & " ")
            sb.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(" WHERE Id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(" AND Id_Colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append(" AND Fecha_Inicial = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateSociedadesProfesionalesColegiados Is Nothing Then
                dbCmdUpdateSociedadesProfesionalesColegiados.Dispose()
                dbCmdUpdateSociedadesProfesionalesColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Professional counterpart of the previous builder, identifying the link by company, entity
    ''' and exact Fecha_Inicial.
    ''' </summary>
    Public Function dbCmdUpdateSociedadesProfesionalesPersonas(ByVal iIdColegiadoSociedad As Integer, ByVal iIdentidad As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdHistorico As Byte, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("UPDATE ARQ_SociedadesProfesionales SET ")
            sb.Append(" Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(" ,Fecha_baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,historico = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdHistorico) & " ")
            sb.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(" WHERE Id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(" AND Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad) & " ")
            sb.Append(" AND Fecha_Inicial = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateSociedadesProfesionalesPersonas Is Nothing Then
                dbCmdUpdateSociedadesProfesionalesPersonas.Dispose()
                dbCmdUpdateSociedadesProfesionalesPersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites dates, patrimonio and actividad of the company row; Fecha_Inicial is rewritten as
    ''' well, since the row is matched on Id_Colegiado_Sociedad alone.
    ''' </summary>
    Public Function dbCmdUpdateSociedades(ByVal iIdColegiadoSociedad As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal dPatrimonio As Double, ByVal sActividad As String, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("UPDATE ARQ_Sociedades SET ")
            sb.Append(" Fecha_Inicial = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(" ,Fecha_final= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(" ,patrimonio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPatrimonio) & " ")
            sb.Append(" ,actividad = " & Database.Item("DBCentral").QueryLiteral.FromString(sActividad) & " ")
            sb.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(" WHERE Id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateSociedades Is Nothing Then
                dbCmdUpdateSociedades.Dispose()
                dbCmdUpdateSociedades = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fecha_Final is not touched here: the characteristics row picked by company and exact
    ''' Fecha_Alta gets Fecha_baja set to Now and historico updated. Once Fecha_baja is set,
    ''' dbCmdSelectSociedadCaracteristicas with bVigente True no longer returns the row.
    ''' </summary>
    Public Function dbCmdUpdateSociedadesCaracteristicasFechaFinal(ByVal iIdColegiadoSociedad As Integer, ByVal dtFechaAlta As Date, ByVal iIdHistorico As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("UPDATE ARQ_Sociedades_Caracteristicas SET ")
            sb.Append(" Fecha_baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,historico = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdHistorico) & " ")
            sb.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(" WHERE Id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(" AND Fecha_Alta = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaAlta) & " ")


            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateSociedadesCaracteristicasFechaFinal Is Nothing Then
                dbCmdUpdateSociedadesCaracteristicasFechaFinal.Dispose()
                dbCmdUpdateSociedadesCaracteristicasFechaFinal = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fecha_Alta is this machine's Now at build time, and it is the key
    ''' dbCmdUpdateSociedadesCaracteristicasFechaFinal later matches on, so the value must be read
    ''' back from the table rather than recomputed by the caller.
    ''' </summary>
    Public Function dbCmdInsertSociedadesCaracteristicas(ByVal iIdColegiadoSociedad As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sActividad As String, ByVal dPatrimonio As Number, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO ARQ_Sociedades_Caracteristicas(id_colegiado_Sociedad   ")
            sb.Append(" ,Fecha_Inicial ,Fecha_Final,  Fecha_Alta ,  actividad, patrimonio ")
            sb.Append("  ,ultima_modificacion_fecha,  ultima_modificacion_usuario ) ")
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiadoSociedad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sActividad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPatrimonio) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSociedadesCaracteristicas Is Nothing Then
                dbCmdInsertSociedadesCaracteristicas.Dispose()
                dbCmdInsertSociedadesCaracteristicas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts an insurance entry linking a company to an entity, ten columns and ten values in the
    ''' same order. Fecha_Baja and Id_Tipo_Motivo_Baja start NULL and are filled later by
    ''' dbCmdUpdateFechaBajaSeguro.
    ''' </summary>
    Public Function dbCmdInsertSeguro(ByVal iIdSociedad As Integer, ByVal iIdEntidad As Integer, ByVal Suma As Double, ByVal Fecha_Inicial As Date, ByVal Fecha_Final As Date, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO ARQ_Sociedades_Seguros ( id_colegiado_Sociedad ,Id_Entidad ")
            sb.Append(", Suma , Fecha_Inicial , Fecha_Final , Fecha_Alta , Fecha_Baja ")
            sb.Append(", Id_Tipo_Motivo_Baja , ultima_modificacion_fecha ")
            sb.Append(", ultima_modificacion_usuario ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSociedad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(Suma) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha_Inicial) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha_Final) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", null ")
            sb.Append(", NULL ")

            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSeguro Is Nothing Then
                dbCmdInsertSeguro.Dispose()
                dbCmdInsertSeguro = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a DATOS_ENTIDADES_Seguros row holding only the entity id and the audit stamps;
    ''' ExisteEntradaSeguro lets a caller check first whether one already exists.
    ''' </summary>
    Public Function dbCmdInsertSeguroEntidad(ByVal iIdEntidad As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("INSERT INTO DATOS_ENTIDADES_Seguros ( Id_Entidad ")
            sb.Append(", ultima_modificacion_fecha ")
            sb.Append(", ultima_modificacion_usuario ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertSeguroEntidad Is Nothing Then
                dbCmdInsertSeguroEntidad.Dispose()
                dbCmdInsertSeguroEntidad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single count of DATOS_ENTIDADES_Seguros rows for the entity; zero means none has
    ''' been inserted for it.
    ''' </summary>
    Public Function ExisteEntradaSeguro(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("SELECT COUNT(*) ")
            sb.Append("FROM DATOS_ENTIDADES_Seguros ")
            sb.Append(" WHERE Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not ExisteEntradaSeguro Is Nothing Then
                ExisteEntradaSeguro.Dispose()
                ExisteEntradaSeguro = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts the insurance rows for one entity and company pair, so a caller can tell whether the
    ''' pair already has an entry before inserting with dbCmdInsertSeguro.
    ''' </summary>
    Public Function ExisteEntradaSeguroSociedad(ByVal iIdEntidad As Integer, ByVal iIdSociedad As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("SELECT COUNT(*) ")
            sb.Append("FROM ARQ_Sociedades_Seguros ")
            sb.Append(" WHERE Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sb.Append(" AND Id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSociedad))
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not ExisteEntradaSeguroSociedad Is Nothing Then
                ExisteEntradaSeguroSociedad.Dispose()
                ExisteEntradaSeguroSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Joins each insurance row to its entity for the NIF and to the organisation for the name
    ''' shown as Compañia; both joins are inner, so an entity without an organisation row drops out.
    ''' Sorting Id_Tipo_Motivo_Baja descending puts rows with a reason first and, where NULL sorts
    ''' lowest as in SQL Server, the still-active rows last.
    ''' </summary>
    Public Function dbCmdSelectSegurosSociedad(ByVal iIdSociedad As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT ass.Id_Colegiado_Sociedad,ass.Id_Entidad,deo.Nombre as Compañia,dee.NIF,ass.Suma, ")
            sb.Append("ass.Fecha_Inicial,ass.Fecha_Final,ass.Fecha_Alta,ass.Fecha_Baja, ass.Id_Tipo_Motivo_Baja as Razon, ")
            sb.Append("ass.Ultima_Modificacion_Fecha,ass.Ultima_Modificacion_Usuario ")
            sb.Append("FROM ARQ_Sociedades_Seguros ass ")
            sb.Append("INNER JOIN DATOS_ENTIDADES_Entidades dee ON dee.Id_Entidad=ass.Id_Entidad ")
            sb.Append("INNER JOIN DATOS_ENTIDADES_Organismos deo ON deo.Id_Entidad=dee.Id_Entidad ")
            sb.Append(" WHERE ass.Id_Colegiado_Sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdSociedad, Double)))
            sb.Append(" ORDER BY ass.Id_Tipo_Motivo_Baja DESC,ass.Fecha_Baja DESC,ass.Fecha_Final DESC")

            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectSegurosSociedad Is Nothing Then
                dbCmdSelectSegurosSociedad.Dispose()
                dbCmdSelectSegurosSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns the command as Object. Marks one insurance row
    ''' withdrawn, matched by entity, company and exact Fecha_Inicial, writing the reason code, Now
    ''' as Fecha_Baja and the audit stamps.
    ''' </summary>
    Public Function dbCmdUpdateFechaBajaSeguro(ByVal iIdEntidad As Integer, ByVal iIdSociedad As Integer, ByVal dtFechaInicial As Date, ByVal iTipoBorrado As Integer, ByVal sUsuario As String)
        Dim cmd As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("UPDATE ARQ_Sociedades_Seguros SET ")
            sb.Append(" Id_Tipo_Motivo_Baja = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoBorrado) & " ")
            sb.Append(", Fecha_Baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append("WHERE id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sb.Append("AND id_Colegiado_Sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSociedad) & " ")
            sb.Append("AND Fecha_Inicial = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            cmd = Database.Item("DBCentral").NewCommand(sb.ToString)
            Return cmd
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a company registry record with a caller-supplied Id_Registro, the last parameter but
    ''' the second column. Twelve columns and twelve values; Fecha_Baja and Id_Tipo_Motivo_Baja
    ''' start NULL.
    ''' </summary>
    Public Function dbCmdInsertRegistroSociedad(ByVal iIdSociedad As Integer, ByVal sNotario As String, ByVal sLugar As String, ByVal Fecha_Inscripcion As Date, ByVal Fecha_Escrituras As Date, ByVal sNumeroProtocolo As String, ByVal sUsuario As String, ByVal iIdRegistro As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(346)
            sb.Append("INSERT INTO ARQ_Sociedades_Registro ( id_colegiado_Sociedad ,Id_Registro , Notario ")
            sb.Append(", Lugar , Fecha_Inscripcion , Fecha_Escrituras , Fecha_Alta , Fecha_Baja, Numero_Protocolo_Escritura ")
            sb.Append(", Id_Tipo_Motivo_Baja , ultima_modificacion_fecha ")
            sb.Append(", ultima_modificacion_usuario ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSociedad) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRegistro) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sNotario) & " , " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sLugar) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha_Inscripcion) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Fecha_Escrituras) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", null ")
            ' Numero_Protocolo_Escritura sits between Fecha_Baja and Id_Tipo_Motivo_Baja in the
            ' column list, so its value has to be appended between the two NULLs.
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroProtocolo) & " ")
            sb.Append(", NULL ")

            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append(") ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdInsertRegistroSociedad Is Nothing Then
                dbCmdInsertRegistroSociedad.Dispose()
                dbCmdInsertRegistroSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the company's registry records with reasons first when sorting Id_Tipo_Motivo_Baja
    ''' descending, then by Fecha_Baja descending.
    ''' </summary>
    Public Function dbCmdSelectRegistrosSociedad(ByVal iIdSociedad As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(1112)
            sb.Append("SELECT Id_Registro,Id_Colegiado_Sociedad,Notario,Lugar,Numero_Protocolo_Escritura as Protocolo,Fecha_Inscripcion,Fecha_Escrituras,Fecha_Alta,Fecha_Baja,Id_Tipo_Motivo_Baja as Razon,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario ")
            sb.Append("FROM ARQ_Sociedades_registro ")
            sb.Append(" WHERE Id_Colegiado_Sociedad = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdSociedad, Double)))
            sb.Append(" ORDER BY Id_Tipo_Motivo_Baja DESC, Fecha_Baja DESC")

            Return (Database.Item("DBCentral").NewCommand(sb.ToString))
        Catch ex As Exception
            If Not dbCmdSelectRegistrosSociedad Is Nothing Then
                dbCmdSelectRegistrosSociedad.Dispose()
                dbCmdSelectRegistrosSociedad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Also returns Object. Unlike the insurance version, a single registry row is identified by
    ''' Id_Registro alone.
    ''' </summary>
    Public Function dbCmdUpdateFechaBajaRegistroSociedad(ByVal iIdRegistro As Integer, ByVal iTipoBorrado As Integer, ByVal sUsuario As String)
        Dim cmd As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder
            sb.Append("UPDATE ARQ_Sociedades_Registro SET ")
            sb.Append(" Id_Tipo_Motivo_Baja = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoBorrado) & " ")
            sb.Append(", Fecha_Baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sb.Append("WHERE id_Registro = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRegistro) & " ")
            cmd = Database.Item("DBCentral").NewCommand(sb.ToString)
            Return cmd
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a single count of arq_autorizados rows for the member.
    ''' </summary>
    Public Function dbCmdSelectCountARQAutorizados(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(84)
            sb.Append("SELECT count(*) ")
            sb.Append("FROM arq_autorizados ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectCountARQAutorizados Is Nothing Then
                dbCmdSelectCountARQAutorizados.Dispose()
                dbCmdSelectCountARQAutorizados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Updates the owner flag and both sync dates of the member's arq_autorizados rows. Audit
    ''' columns are added only when Audit.IsAuditColumnsPresent reports them; otherwise sAuditUpdate
    ''' stays empty and the SET list ends at the second sync date.
    ''' </summary>
    Public Function dbCmdUpdateArqAutorizados(ByVal iIdColegiado As Integer, ByVal iEspropietario As Byte, ByVal sdtUltimaFechaSincro As String, ByVal sdtUltimaFechaSincroServidor As String, ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(295)
            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sb.Append("UPDATE arq_autorizados SET ")
            sb.Append(" espropietario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iEspropietario) & "")
            ' Each sync date arrives as text. A non-empty value is converted with CType to Date
            ' under VB's culture-sensitive rules, and text it cannot read throws; an empty string
            ' instead passes Nothing, the default Date, to FromDateTime, which decides how that is
            ' written.
            If sdtUltimaFechaSincro <> "" Then
                sb.Append(" ,fecha_ultima_sincronizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(sdtUltimaFechaSincro, Date)) & "")
            Else
                sb.Append(" ,fecha_ultima_sincronizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Nothing) & "")
            End If
            If sdtUltimaFechaSincroServidor <> "" Then
                sb.Append(" ,fecha_ultima_sincronizacion_servidor = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(sdtUltimaFechaSincroServidor, Date)) & "")
            Else
                sb.Append(" ,fecha_ultima_sincronizacion_servidor = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Nothing) & "")
            End If
            sb.Append(sAuditUpdate)
            sb.Append(" WHERE id_colegiado = ")
            sb.Append(iIdColegiado)

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateArqAutorizados Is Nothing Then
                dbCmdUpdateArqAutorizados.Dispose()
                dbCmdUpdateArqAutorizados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every row and column of Arq_Autorizados with no filter.
    ''' </summary>
    Public Function dbCmdSelectArqAutorizados() As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(295)

            sb.Append("SELECT * ")
            sb.Append(" FROM Arq_Autorizados ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectArqAutorizados Is Nothing Then
                dbCmdSelectArqAutorizados.Dispose()
                dbCmdSelectArqAutorizados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists sync-log entries between two dates, both inclusive, joined to the member through
    ''' id_entidad, with a cleaned description, a size taken from the text and the user, newest
    ''' first. DISTINCT removes repeats when an entity has several member rows with identical
    ''' output.
    ''' </summary>
    Public Function dbCmdLogSincronizacion(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sIdColegiado As String, ByVal sFiltro As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(154)

            ' The nested REPLACE calls strip two fixed class/method labels and a path prefix from
            ' the description for display; the LIKE filter further down tests the unmodified
            ' descripcion column, since a SELECT alias is not visible in WHERE.
            sb.Append(" SELECT  DISTINCT a.id_colegiado,l.id_Entidad,replace(REPLACE(REPLACE(l.descripcion,'Clase: EnviarRecibirServidor; Método:',''),'Clase: RemoteFileServer; Método:',''),'L:\SolteVan - Servidor de Aplicaciones','') as Descripcion, ")
            ' Size is read from the text five characters after the start of the word Size, that is
            ' past the word and one separator, up to 500 characters, and converted to float: "...
            ' Size=2048" gives 2048. A description without Size gives NULL; text after Size that
            ' is not a number makes the conversion fail and the whole query error.
            sb.Append("  case charindex('Size',descripcion) when 0 then null else convert(float,substring(descripcion,charindex('Size',descripcion)+5,500)) end as Size, ")
            sb.Append(" l.Ultima_modificacion_fecha as Fecha,l.Ultima_modificacion_usuario as Id_Usuario")
            sb.Append(" FROM         LogSincronizacion l, arq_colegiados a ")
            sb.Append(" WHERE(l.id_entidad = a.id_entidad) ")
            sb.Append(" AND l.ultima_modificacion_fecha>=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(" AND l.ultima_modificacion_fecha<=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            ' A blank sIdColegiado skips the member filter; otherwise the id is compared as text
            ' after convert(varchar, ...), so "0123" does not match member 123.
            If sIdColegiado.Trim <> "" Then
                sb.Append(" and convert(varchar,id_colegiado) = " & Database.Item("DBCentral").QueryLiteral.FromString(sIdColegiado))
            End If
            ' The filter is wrapped in % on both sides for a substring match; an empty sFiltro
            ' yields "%%", which matches every non-NULL descripcion.
            sb.Append(" and descripcion like " & Database.Item("DBCentral").QueryLiteral.FromString("%" & sFiltro & "%"))

            sb.Append(" ORDER BY l.ultima_modificacion_fecha DESC ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdLogSincronizacion Is Nothing Then
                dbCmdLogSincronizacion.Dispose()
                dbCmdLogSincronizacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The list is matched against id_entidad. It must be bare comma-separated numbers such as
    ''' "10,11": no surrounding parentheses are removed here, unlike in dbCmdSelectAvisosColegiados,
    ''' so "(10,11)" fails in Long.Parse.
    ''' </summary>
    Public Function dbCmdSelectColegiadosIn(ByVal sWhereInColegiados As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(307)
            sb.Append("SELECT id_colegiado_actual, id_entidad ")
            sb.Append("FROM  arq_colegiados ")
            sb.Append(" WHERE id_entidad in (" & ListaDeIdentificadores(sWhereInColegiados) & ")  ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectColegiadosIn Is Nothing Then
                dbCmdSelectColegiadosIn.Dispose()
                dbCmdSelectColegiadosIn = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects members changed within a window on the tracking table: Ultima_Modificacion_Fecha at
    ''' or after the start date and strictly before dtFechaTope, so two windows sharing a boundary
    ''' neither skip nor repeat a change. iIdColegiado = -1 returns only the distinct current member
    ''' ids in the window; any other value returns the full status columns for that one current
    ''' member.
    ''' </summary>
    Public Function dbCmdSelectXmlArqColegiados(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer, ByVal bExcluirMigrados As Boolean) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(415)
            If iIdColegiado <> -1 Then
                sb.Append("SELECT col.Id_Colegiado , col.Id_Colegiado_Actual, col.Id_Entidad, col.Id_Tipo_Colegiado , col.Id_Ultima_Residencia ")
                sb.Append(", col.Fecha_Primera_Alta , col.Numconsejosup , col.Id_Colegio_Origen ")
                sb.Append(", col.Codigo_Origen , col.Id_Gestion_Cobro , ")
                sb.Append("col.Extranjero , eh.Id_Estatus_Habilitado , el.Id_Estatus_Laboral , ")
                sb.Append("ec.Id_Estatus_Colegial ,  ep.Id_Estatus_Pagos  ")
            Else
                sb.Append(" SELECT distinct col.Id_Colegiado_Actual as Id_Colegiado_Actual ")
            End If
            sb.Append("FROM ((((ARQ_Colegiados_Ultima_Modificacion ")
            sb.Append("INNER JOIN ARQ_Colegiados col ON ARQ_Colegiados_Ultima_Modificacion.id_colegiado ")
            sb.Append("= col.id_colegiado) ")
            ' As in dbCmdSelectColegiados, the habilitado join is inner and the other status
            ' filters sit in WHERE, so a member without an open habilitado row, or with only
            ' closed rows in another status table, is left out of the export.
            sb.Append("INNER JOIN arq_estatus_habilitado eh ON col.id_colegiado ")
            sb.Append("= eh.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_laboral el ON col.id_colegiado ")
            sb.Append("= el.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_colegial ec ON col.id_colegiado ")
            sb.Append("= ec.id_colegiado ")
            sb.Append(")LEFT OUTER JOIN arq_estatus_pagos ep ON col.id_colegiado ")
            sb.Append("= ep.id_colegiado ")
            sb.Append("WHERE ( el.fecha_final IS NULL ) AND ( ec.fecha_final IS NULL ) ")
            sb.Append(" AND ( eh.fecha_final IS NULL ) AND ( ep.fecha_final IS NULL ) ")
            ' The tracking join is inner, so a member with no arq_colegiados_Ultima_Modificacion
            ' row never appears, however recently it changed.
            sb.Append(" AND ARQ_Colegiados_Ultima_Modificacion.Ultima_Modificacion_Fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" AND ARQ_Colegiados_Ultima_Modificacion.Ultima_Modificacion_Fecha <  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            ' Only rows that are their own current record qualify, so members repointed by
            ' dbCmdUpdateIdColegiadoActual drop out of every export.
            sb.Append(" AND col.Id_Colegiado_Actual=col.id_colegiado ")
            If iIdColegiado <> -1 Then
                sb.Append("And col.Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If
            ' With bExcluirMigrados, members whose first-sync date is already set are skipped;
            ' that date is set once by the first-sync update builder near the end of this module.
            If bExcluirMigrados Then
                sb.Append(" AND Sincro_Navision_Primera_Fecha is null ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXmlArqColegiados Is Nothing Then
                dbCmdSelectXmlArqColegiados.Dispose()
                dbCmdSelectXmlArqColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same window and current-member filter, returning the entity name: coalesce takes the
    ''' person's nombre, apellido1 and apellido2 joined by spaces, so A, B and C give "A B C", and
    ''' falls back to the organisation name when no person row exists or any of the three parts is
    ''' NULL.
    ''' </summary>
    Public Function dbCmdSelectXmlArqColegiadosPersonasOrganismos(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer, ByVal bExcluirMigrados As Boolean) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(315)
            If iIdColegiado <> -1 Then
                sb.Append(" SELECT distinct ARQ_Colegiados.Id_Colegiado,Id_Colegiado_Actual,coalesce(DATOS_ENTIDADES_Personas.id_entidad,DATOS_ENTIDADES_Organismos.id_entidad) as Id_Entidad,DATOS_ENTIDADES_Entidades.Id_Tipo_Entidad,NIF,coalesce(DATOS_ENTIDADES_personas.nombre+ ' '+ apellido1 + ' ' + apellido2 , DATOS_ENTIDADES_Organismos.nombre) as Nombre ")
            Else
                sb.Append(" SELECT distinct Id_Colegiado_Actual as Id_Colegiado_Actual ")
            End If
            sb.Append(" FROM         ARQ_Colegiados INNER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN ")
            sb.Append(" ARQ_Colegiados_Ultima_Modificacion ON ARQ_Colegiados.Id_Colegiado = ARQ_Colegiados_Ultima_Modificacion.Id_Colegiado LEFT OUTER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            sb.Append("WHERE ARQ_Colegiados_Ultima_Modificacion.Ultima_Modificacion_Fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" AND ARQ_Colegiados_Ultima_Modificacion.Ultima_Modificacion_Fecha <  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND ARQ_Colegiados.Id_Colegiado_Actual=ARQ_Colegiados.id_colegiado ")
            If iIdColegiado <> -1 Then
                sb.Append("And Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If
            If bExcluirMigrados Then
                sb.Append(" AND Sincro_Navision_Primera_Fecha is null ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXmlArqColegiadosPersonasOrganismos Is Nothing Then
                dbCmdSelectXmlArqColegiadosPersonasOrganismos.Dispose()
                dbCmdSelectXmlArqColegiadosPersonasOrganismos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A phone is picked up when either the phone row or its entity link changed at or after the
    ''' window start, but both must predate dtFechaTope. An old phone whose link was edited inside
    ''' the window is exported, while a change to either row after the window end holds the phone
    ''' back until a later window.
    ''' </summary>
    Public Function dbCmdSelectXmlArqColegiadosTelefonos(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(315)

            If iIdColegiado <> -1 Then
                ' isnull replaces a missing Fecha_Final with '', so that column is never NULL in
                ' the result.
                sb.Append(" SELECT distinct ARQ_Colegiados.Id_Colegiado,ARQ_Colegiados.Id_Colegiado_Actual,ARQ_Colegiados.Id_Entidad, DATOS_ENTIDADES_Entidades_Telefonos.Id_Tipo_Telefono, DATOS_ENTIDADES_Telefonos.Telefono, isnull(DATOS_ENTIDADES_Entidades_Telefonos.Fecha_Final,'') as Fecha_Final ")
            Else
                sb.Append(" SELECT distinct Id_colegiado_actual as Id_Colegiado_Actual ")
            End If
            sb.Append(" FROM DATOS_ENTIDADES_Telefonos ")
            sb.Append(" INNER JOIN  DATOS_ENTIDADES_Entidades_Telefonos  ")
            sb.Append(" ON DATOS_ENTIDADES_Telefonos.Id_Telefono = DATOS_ENTIDADES_Entidades_Telefonos.Id_Telefono ")
            sb.Append(" INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades_Telefonos.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
            sb.Append(" WHERE ")
            sb.Append(" (DATOS_ENTIDADES_Telefonos.ultima_modificacion_fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" or DATOS_ENTIDADES_Entidades_Telefonos.ultima_modificacion_fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & ") ")
            sb.Append(" AND DATOS_ENTIDADES_Telefonos.ultima_modificacion_fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND DATOS_ENTIDADES_Entidades_Telefonos.ultima_modificacion_fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND ARQ_Colegiados.Id_Colegiado_Actual=ARQ_Colegiados.id_colegiado ")
            If iIdColegiado <> -1 Then
                sb.Append("And Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXmlArqColegiadosTelefonos Is Nothing Then
                dbCmdSelectXmlArqColegiadosTelefonos.Dispose()
                dbCmdSelectXmlArqColegiadosTelefonos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Exports address changes: the language-specific name tables for municipality, locality and
    ''' address type are limited to id_idioma 2, address types to 2 and 4, and objects to those with
    ''' mandarfactura = 1. The locality, person and organisation joins only filter or multiply rows,
    ''' as no column is read from them, and DISTINCT removes the repeats.
    ''' </summary>
    Public Function dbCmdSelectXMLArqColegiadosDirecciones(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(415)
            If iIdColegiado <> -1 Then
                sb.Append("SELECT distinct ARQ_Colegiados.Id_Colegiado,ARQ_Colegiados.Id_Colegiado_Actual, ARQ_Colegiados.Id_Entidad  ")
                sb.Append("  , tdi.id_tipo_domicilio AS Id_Tipo_Domicilio , ")
                ' Calle is built as trimmed street, then ", " plus the number only when the number
                ' is present and not blank, then a space and the floor. Street Mayor, number 5 and
                ' floor 2A give "Mayor, 5 2A"; a NULL number and floor give "Mayor". A blank
                ' number is also dropped, because SQL Server ignores trailing spaces when
                ' comparing with =.
                sb.Append("rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,'')) AS Calle ")
                sb.Append(", tagi_mun.nombre AS Municipio ,  ded.Codigo_Postal AS Cp, Isnull(Deed.Fecha_Final,'') as Fecha_Final  ")
            Else
                sb.Append(" SELECT distinct Id_colegiado_actual as Id_Colegiado_Actual ")
            End If
            sb.Append(" FROM DATOS_Domicilios ded INNER JOIN ")
            sb.Append(" DATOS_Objetos_Domicilios deed ON ded.Id_Domicilio = deed.Id_Domicilio INNER JOIN ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas tagi_mun ON ded.Id_Municipio = tagi_mun.Id_Area INNER JOIN ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas tagi_loc ON ded.Id_Localidad = tagi_loc.Id_Area INNER JOIN ")
            sb.Append(" TIPOS_Domicilios_Idiomas tdi ON deed.Id_Tipo_Domicilio = tdi.Id_Tipo_Domicilio INNER JOIN ")
            sb.Append(" ARQ_Colegiados ON deed.id_Objeto_Con_Domicilio = ARQ_Colegiados.Id_Entidad LEFT OUTER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Personas personas ON deed.id_Objeto_Con_Domicilio = personas.Id_Entidad LEFT OUTER JOIN ")
            sb.Append(" DATOS_ENTIDADES_Organismos organismos ON organismos.Id_Entidad = deed.id_Objeto_Con_Domicilio ")
            sb.Append("WHERE  ( tagi_mun.id_idioma =2 ) ")
            sb.Append(" AND ( tagi_loc.id_idioma = 2) ")
            sb.Append(" AND ( tdi.id_idioma = 2) ")

            sb.Append(" And  deed.Id_Tipo_Domicilio in ( " & 2 & "," & 4 & ")")
            ' Same window rule as the phone export: either the address or its link changed at or
            ' after the start, and both before dtFechaTope.
            sb.Append(" AND ( ded.ultima_modificacion_Fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" OR deed.ultima_modificacion_Fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & ") ")
            sb.Append(" AND ded.ultima_modificacion_Fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND deed.ultima_modificacion_Fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append("And mandarfactura  = 1 ")
            sb.Append(" AND ARQ_Colegiados.Id_Colegiado_Actual=ARQ_Colegiados.id_colegiado ")
            If iIdColegiado <> -1 Then
                sb.Append("And Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXMLArqColegiadosDirecciones Is Nothing Then
                dbCmdSelectXMLArqColegiadosDirecciones.Dispose()
                dbCmdSelectXMLArqColegiadosDirecciones = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mail export with the same either-row-changed window test as the phone query, limited to mail
    ''' types 1 and 3 and to members that are their own current record.
    ''' </summary>
    Public Function dbCmdSelectXmlArqColegiadosMails(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(415)
            If iIdColegiado <> -1 Then
                sb.Append(" SELECT distinct ARQ_Colegiados.Id_Colegiado,ARQ_Colegiados.Id_Colegiado_Actual,ARQ_Colegiados.Id_Entidad, DATOS_ENTIDADES_Mail.Mail,DATOS_ENTIDADES_Entidades_Mail.Id_Tipo_Mail,DATOS_ENTIDADES_Entidades_Mail.Id_Mail, isnull(DATOS_ENTIDADES_Entidades_Mail.Fecha_Final,'') as Fecha_Final ")
            Else
                sb.Append(" SELECT distinct Id_colegiado_actual as Id_Colegiado_Actual ")
            End If
            sb.Append(" FROM DATOS_ENTIDADES_Mail ")
            sb.Append(" INNER JOIN  DATOS_ENTIDADES_Entidades_Mail  ")
            sb.Append(" ON DATOS_ENTIDADES_Mail.Id_Mail = DATOS_ENTIDADES_Entidades_Mail.Id_Mail ")
            sb.Append(" INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades_Mail.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
            sb.Append(" WHERE  ")
            sb.Append(" (DATOS_ENTIDADES_Mail.ultima_modificacion_fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" OR DATOS_ENTIDADES_Entidades_Mail.ultima_modificacion_fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & ") ")
            sb.Append(" AND DATOS_ENTIDADES_Mail.ultima_modificacion_fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND DATOS_ENTIDADES_Entidades_Mail.ultima_modificacion_fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND DATOS_ENTIDADES_Entidades_Mail.Id_Tipo_Mail in ( " & 1 & "," & 3 & ")")
            sb.Append(" AND ARQ_Colegiados.Id_Colegiado_Actual=ARQ_Colegiados.id_colegiado ")
            If iIdColegiado <> -1 Then
                sb.Append("And Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXmlArqColegiadosMails Is Nothing Then
                dbCmdSelectXmlArqColegiadosMails.Dispose()
                dbCmdSelectXmlArqColegiadosMails = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other exports, only Arq_Especialista's own change date is tested, specialities
    ''' are limited to 0, 2 and 3, and the single-member form is sorted by alta and baja dates while
    ''' the id-list form is unsorted.
    ''' </summary>
    Public Function dbCmdSelectXmlArqColegiadosPeritosForenses(ByVal dtFechaUltimaSincroNav As Date, ByVal dtFechaTope As Date, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(415)
            If iIdColegiado <> -1 Then
                sb.Append(" SELECT distinct ARQ_Colegiados.Id_Colegiado,ARQ_Colegiados.Id_Colegiado_Actual,ARQ_Colegiados.Id_Entidad, Arq_Especialista.Id_Especialidad,Arq_Especialista.Id_Estatus_Especialista,Arq_Especialista.Fecha_Alta, Arq_Especialista.Fecha_Baja ")
            Else
                sb.Append(" SELECT distinct Id_colegiado_actual as Id_Colegiado_Actual ")
            End If
            sb.Append(" FROM Arq_Especialista ")
            sb.Append(" INNER JOIN ARQ_Colegiados ON Arq_Especialista.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            sb.Append(" WHERE   ")
            sb.Append(" ARQ_Colegiados.Id_Colegiado_Actual=ARQ_Colegiados.id_colegiado ")
            sb.Append(" AND Arq_Especialista.ultima_modificacion_fecha > = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincroNav) & " ")
            sb.Append(" AND Arq_Especialista.ultima_modificacion_fecha < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaTope) & " ")
            sb.Append(" AND Arq_Especialista.Id_especialidad in ( 0,2,3) ")

            If iIdColegiado <> -1 Then
                sb.Append("And Id_Colegiado_Actual  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            End If
            If iIdColegiado <> -1 Then
                sb.Append(" Order by  Arq_Especialista.Fecha_Alta, Arq_Especialista.Fecha_Baja,ARQ_Colegiados.Id_Colegiado,ARQ_Colegiados.Id_Colegiado_Actual,ARQ_Colegiados.Id_Entidad, Arq_Especialista.Id_Especialidad,Arq_Especialista.Id_Estatus_Especialista ")
            End If
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdSelectXmlArqColegiadosPeritosForenses Is Nothing Then
                dbCmdSelectXmlArqColegiadosPeritosForenses.Dispose()
                dbCmdSelectXmlArqColegiadosPeritosForenses = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records this machine's Now and the exported XML text on the member's tracking row; nothing
    ''' changes if that row does not exist.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoUltimaModificacionSincroNavision(ByVal iIdColegiado As Integer, ByVal sXml As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados_Ultima_Modificacion SET  ")
            sb.Append(" Sincro_Navision_Ultima_Fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,Sincro_Navision_Ultimo_Xml = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sXml) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoUltimaModificacionSincroNavision Is Nothing Then
                dbCmdUpdateColegiadoUltimaModificacionSincroNavision.Dispose()
                dbCmdUpdateColegiadoUltimaModificacionSincroNavision = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the first-sync date only while it is still NULL, so repeated calls keep the earliest
    ''' time; once set, the member is excluded from the export queries whenever bExcluirMigrados is
    ''' True.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavision(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados_Ultima_Modificacion SET  ")
            sb.Append(" Sincro_Navision_Primera_Fecha = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append(" AND Sincro_Navision_Primera_Fecha is null ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavision Is Nothing Then
                dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavision.Dispose()
                dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavision = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expert-export counterpart of the last-sync update: stores this machine's Now and the XML
    ''' text in the separate expert columns of the tracking row.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoUltimaModificacionSincroNavisionPeritos(ByVal iIdColegiado As Integer, ByVal sXml As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados_Ultima_Modificacion SET  ")
            sb.Append(" Sincro_Navision_Ultima_Fecha_Peritos = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append(" ,Sincro_Navision_Ultimo_Xml_Peritos = " & _
            Database.Item("DBCentral").QueryLiteral.FromString(sXml) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoUltimaModificacionSincroNavisionPeritos Is Nothing Then
                dbCmdUpdateColegiadoUltimaModificacionSincroNavisionPeritos.Dispose()
                dbCmdUpdateColegiadoUltimaModificacionSincroNavisionPeritos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same once-only rule for the expert first-sync column. The exports that honour
    ''' bExcluirMigrados test only the general first-sync column, so this date excludes no one from
    ''' them.
    ''' </summary>
    Public Function dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavisionPeritos(ByVal iIdColegiado As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(187)
            sb.Append("UPDATE arq_colegiados_Ultima_Modificacion SET  ")
            sb.Append(" Sincro_Navision_Primera_Fecha_Peritos = " & _
            Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sb.Append("WHERE id_colegiado = " & _
            Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sb.Append(" AND Sincro_Navision_Primera_Fecha_peritos is null ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavisionPeritos Is Nothing Then
                dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavisionPeritos.Dispose()
                dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavisionPeritos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a comma-separated id list by parsing each item as a Long with the invariant culture
    ''' and writing it back, so " 3, -7 ,+12" becomes "3,-7,12". Items are trimmed first because
    ''' AllowLeadingSign alone rejects surrounding spaces; an empty item, a decimal point, a
    ''' thousands separator or a letter raises FormatException, and a value beyond the Long range
    ''' raises OverflowException, both reaching the calling builder's Catch.
    ''' </summary>
    Private Function ListaDeIdentificadores(ByVal sLista As String) As String
        Dim partes() As String = sLista.Split(","c)
        Dim sbLista As New StringBuilder(sLista.Length)
        Dim i As Integer
        For i = 0 To partes.Length - 1
            If i > 0 Then sbLista.Append(",")
            sbLista.Append(Long.Parse(partes(i).Trim, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
        Next
        Return sbLista.ToString
    End Function
    ''' <summary>
    ''' Checks a table name character by character and returns the trimmed name: "  arq_cargos "
    ''' gives "arq_cargos". Nothing or a blank name raises ArgumentException, as does any character
    ''' other than a letter, a digit, '_', '.', '[' or ']', so "arq cargos" or "arq_cargos;x" are
    ''' refused. Char.IsLetterOrDigit also accepts non-ASCII letters such as ñ.
    ''' </summary>
    Private Function NombreDeTabla(ByVal sNombre As String) As String
        Dim i As Integer
        Dim c As Char
        If sNombre Is Nothing OrElse sNombre.Trim.Length = 0 Then
            Throw New ArgumentException("Nombre de tabla no válido", "sNombre")
        End If
        sNombre = sNombre.Trim
        For i = 0 To sNombre.Length - 1
            c = sNombre.Chars(i)
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = "["c OrElse c = "]"c) Then
                Throw New ArgumentException("Nombre de tabla no válido", "sNombre")
            End If
        Next
        Return sNombre
    End Function
End Module
