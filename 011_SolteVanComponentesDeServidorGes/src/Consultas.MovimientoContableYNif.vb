' Builds, without executing, the SQL commands against the "DBCentral" database that the
' economic-management server code uses. These cover inserting accounting movements and pending
' accounts, reading and re-flagging movements by state, and looking up contacts, NIFs, names,
' entries and file addresses. Every function follows one pattern: it assembles the SQL text in a
' StringBuilder, turns each value into SQL text through the QueryLiteral helpers, and hands the
' text to NewCommand. On any failure it writes the error to the server log and throws
' LogSavedException. The movement functions take the table name from the caller, so the insert,
' the two state-filtered selects and the state update can work on the same movement table through
' its shared id_delegacion, estado and documento columns. The returned IDbCommand belongs to the
' caller, who runs it and disposes it.
#Region "Imports"

Imports System.Text
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServicio.GestionEconomica

#End Region
Partial Public Module Consultas

    ''' <summary>
    ''' Builds an INSERT into the fixed table eco_cuentaspendientescrearlogic. It has five columns
    ''' and five values, matched by position, so adding a column means adding its value at the same
    ''' place in the VALUES list. The delegation id goes in as plain integer text. Both strings and
    ''' the timestamp go through the DBCentral QueryLiteral helpers, which produce the literal text
    ''' that database expects.
    ''' </summary>
    Public Function dbCmdInsertInsercionCuentaPendienteLogic( _
        ByVal iIddelegacion As Integer, _
        ByVal sCodigoCuenta As String, ByVal sTituloCuenta As String, _
        ByVal dtUltimaModificacionFecha As DateTime, ByVal sUltimaModificacionUsuario As String) As IDbCommand

        Dim dbCmdmd As IDbCommand
        Dim sb As System.Text.StringBuilder

        Try

            ' The number given to the StringBuilder is only its starting capacity. Longer titles
            ' make the buffer grow, so it puts no limit on the length of the SQL.
            sb = New System.Text.StringBuilder(560)

            sb.Append("INSERT INTO eco_cuentaspendientescrearlogic ( id_delegacion ")
            sb.Append(", codigocuenta , titulocuenta , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sb.Append(") VALUES ( ")
            ' Integers are appended as their decimal digits with no quoting, so a delegation id of
            ' 12 appears in the SQL as 12.
            sb.Append(iIddelegacion)
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCodigoCuenta))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTituloCuenta))
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaModificacionFecha))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUltimaModificacionUsuario))
            sb.Append(" ) ")

            ' The command is returned without being executed. The Finally block still runs after
            ' this Return, and it only releases the builder.
            Return Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmdmd Is Nothing Then
                dbCmdmd.Dispose()
                dbCmdmd = Nothing
            End If
            ' Any failure while building the text is written to the server log and replaced by a
            ' new LogSavedException. The original exception is not passed to it in this call, so
            ' callers only learn that a logged error happened.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Inserts one accounting movement into the table named by sTabla. That table must have all 21
    ''' listed columns. Values are matched to columns purely by position: id_delegacion,
    ''' contadormov, periodo and asiento first, then fecha, and so on up to
    ''' ultima_modificacion_usuario. Reordering either list without the other silently puts data in
    ''' the wrong columns.
    ''' </summary>
    Public Function dbCmdInsertInsercionMovimientoContable( _
        ByVal sTabla As String, ByVal iIdDelegacion As Integer, _
        ByVal iContadorMov As Integer, ByVal iPeriodo As Number, _
        ByVal iAsiento As Integer, ByVal dtFecha As DateTime, _
        ByVal sCargoAbono As String, ByVal sCuentaCargo As String, _
        ByVal dImporte As Double, ByVal sComentario As String, _
        ByVal sIndicIvaRepSop As String, ByVal sNifClienteProv As String, _
        ByVal sNombreClienteProv As String, ByVal dL1_IVA As Double, _
        ByVal dL1BaseIVA As Double, ByVal dL1CuotaIVA As Double, _
        ByVal sSerie As String, ByVal sFacturaRegistro As String, _
        ByVal sEstado As String, ByVal sDocumento As String, _
        ByVal dtUltimaModificacionFecha As DateTime, _
        ByVal sUltimaModificacionUsuario As String) As IDbCommand

        Dim dbCmdmd As IDbCommand
        Dim sb As System.Text.StringBuilder

        Try

            sb = New System.Text.StringBuilder(1482)

            sb.Append("INSERT INTO ")
            ' The table name is appended exactly as given, with no QueryLiteral conversion. The
            ' caller must pass a bare table identifier, not a quoted value.
            sb.Append(sTabla)
            sb.Append(" ( id_delegacion, contadormov , periodo ")
            sb.Append(", asiento , fecha , cargoabono , cuentacargo , importe , comentario ")
            sb.Append(", indicivarepsop , nifclienteprov , nombreclienteprov , l1_iva , ")
            sb.Append("l1baseiva , l1cuotaiva , serie , facturaregistro, " & _
                " estado , documento , ultima_modificacion_fecha, ultima_modificacion_usuario ")
            sb.Append(" ) VALUES ( ")
            ' The four numeric keys are written directly into the text. Only the dates, strings
            ' and Double amounts below go through the QueryLiteral helpers.
            sb.Append(iIdDelegacion)
            sb.Append(" , ")
            sb.Append(iContadorMov)
            sb.Append(" , ")
            sb.Append(iPeriodo)
            sb.Append(" , ")
            sb.Append(iAsiento)
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCargoAbono))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCuentaCargo))
            sb.Append(" , ")
            ' The amount and the three VAT figures further down go through FromNumber instead of a
            ' raw Append. This keeps their literal format under the database helper's control
            ' rather than the default text conversion.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sComentario))
            sb.Append(" ")
            sb.Append(", ")
            ' The VAT indicator, the counterparty NIF and the counterparty name are stored exactly
            ' as passed. Empty strings become empty literals, so nothing here fills in defaults.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIndicIvaRepSop))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNifClienteProv))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreClienteProv))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dL1_IVA))
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dL1BaseIVA))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dL1CuotaIVA))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sSerie))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sFacturaRegistro))
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstado))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDocumento))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaModificacionFecha))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUltimaModificacionUsuario))
            sb.Append(" ) ")


            Return Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception
            If Not dbCmdmd Is Nothing Then
                dbCmdmd.Dispose()
                dbCmdmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sb = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Reads every column of the movements in sTabla for one delegation that are in the given
    ''' state, as a SELECT *. The result therefore follows that table's own column order.
    ''' </summary>
    Public Function dbCmdSelectModeloMovimientosPendientesExportar(ByVal sTabla As String, ByVal sEstado As String, ByVal iIdDelegacion As Integer) As IDbCommand
        ' The implicit return variable starts as Nothing. That way the Is Nothing test in the
        ' Catch block sees Nothing when the failure happens before NewCommand has produced a
        ' command.
        dbCmdSelectModeloMovimientosPendientesExportar = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(162)
            sb.Append("SELECT * ")
            sb.Append("FROM  ")
            sb.Append(sTabla)
            sb.Append(" WHERE ( id_delegacion = ")
            sb.Append(iIdDelegacion)
            sb.Append(" ) ")
            sb.Append(" AND ")
            ' The state is quoted through FromString. The delegation id above is appended as a
            ' bare integer, so a delegation with no rows in that state simply returns an empty
            ' result.
            sb.Append("(estado = " & Database.Item("DBCentral").QueryLiteral.FromString(sEstado) & ") ")

            dbCmdSelectModeloMovimientosPendientesExportar = Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception

            If Not dbCmdSelectModeloMovimientosPendientesExportar Is Nothing Then
                dbCmdSelectModeloMovimientosPendientesExportar.Dispose()
                dbCmdSelectModeloMovimientosPendientesExportar = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Uses the same delegation and state filter as the select above but returns only the Documento
    ''' column. It gives a short list of the documents currently in one state for one delegation.
    ''' </summary>
    Public Function dbCmdSelectMovimientosAVerificarImportacion(ByVal sTabla As String, ByVal sEstado As String, ByVal iIdDelegacion As Integer) As IDbCommand
        dbCmdSelectMovimientosAVerificarImportacion = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(162)
            sb.Append("SELECT Documento ")
            sb.Append("FROM  ")
            sb.Append(sTabla)
            sb.Append(" WHERE ( id_delegacion = ")
            sb.Append(iIdDelegacion)
            sb.Append(" ) ")
            sb.Append(" AND ")
            sb.Append("(estado = " & Database.Item("DBCentral").QueryLiteral.FromString(sEstado) & ") ")


            dbCmdSelectMovimientosAVerificarImportacion = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmdSelectMovimientosAVerificarImportacion Is Nothing Then
                dbCmdSelectMovimientosAVerificarImportacion.Dispose()
                dbCmdSelectMovimientosAVerificarImportacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets estado on rows of sTabla for one delegation. Two optional filters narrow which rows
    ''' change. When both sDocumento and sEstadoAnterior are empty, every row of that delegation in
    ''' the table gets the new state.
    ''' </summary>
    Public Function dbCmdUpdateEstadoDocumentos(ByVal sTabla As String, ByVal sEstado As String, ByVal sEstadoAnterior As String, ByVal iIdDelegacion As Integer, ByVal sDocumento As String) As IDbCommand
        dbCmdUpdateEstadoDocumentos = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(350)
            sb.Append("UPDATE ")
            sb.Append(sTabla)

            sb.Append(" SET estado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstado))
            sb.Append(" ")

            sb.Append("WHERE ( id_delegacion = ")
            sb.Append(iIdDelegacion)
            sb.Append(" )")

            ' sDocumento is appended without conversion right after IN. The caller must pass a
            ' complete parenthesised list of literals it has already formatted. For example,
            ' ('D1','D2') produces "AND ( documento IN ('D1','D2')  )". An empty string leaves out
            ' the document filter entirely.
            If sDocumento <> "" Then
                sb.Append(" AND ( documento IN ")
                sb.Append(sDocumento)
                sb.Append("  ) ")
            End If

            ' When a previous state is given, only rows still in that state change. For example,
            ' with sEstado "Y" and sEstadoAnterior "X", rows already moved to another state stay
            ' as they are. An empty string turns this guard off.
            If sEstadoAnterior <> "" Then
                sb.Append(" AND ( estado= ")
                sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstadoAnterior))
                sb.Append("  ) ")
            End If

            dbCmdUpdateEstadoDocumentos = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmdUpdateEstadoDocumentos IsNot Nothing Then
                dbCmdUpdateEstadoDocumentos.Dispose()
                dbCmdUpdateEstadoDocumentos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns each current mail of an entity with its id and mail type, by joining the link table,
    ''' the mail table and the mail types. Only links whose fecha_final IS NULL count as current. An
    ''' entity with no open link gives an empty result, and an entity with several open links gives
    ''' one row per link.
    ''' </summary>
    Public Function dbCmdSelectMails(ByVal iIdEntidad As Integer) As IDbCommand
        dbCmdSelectMails = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(285)
            sb.Append("SELECT dem.id_mail, dem.mail AS Mail, tm.id_tipo_mail ")
            sb.Append("FROM datos_entidades_entidades_mail AS deem , datos_entidades_mail AS ")
            sb.Append("DEM , tipos_mail AS tm ")
            sb.Append("WHERE deem.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND deem.id_mail ")
            sb.Append("= dem.id_mail AND deem.id_tipo_mail = tm.id_tipo_mail AND deem.fecha_final ")
            sb.Append("IS NULL ")

            dbCmdSelectMails = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception

            If Not dbCmdSelectMails Is Nothing Then
                dbCmdSelectMails.Dispose()
                dbCmdSelectMails = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the mail query for telephones. It joins the link table, the telephone table and the
    ''' telephone types, and keeps only open links where fecha_final IS NULL. The result has one row
    ''' per current number.
    ''' </summary>
    Public Function dbCmdSelectTelefonos(ByVal iIdEntidad As Integer) As IDbCommand
        dbCmdSelectTelefonos = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(322)
            sb.Append("SELECT det.id_telefono, det.telefono AS Telefono, tt.id_tipo_telefono ")
            sb.Append("FROM datos_entidades_entidades_telefonos AS deet , datos_entidades_telefonos ")
            sb.Append("AS det , tipos_telefonos AS tt ")
            sb.Append("WHERE deet.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND deet.id_telefono ")
            sb.Append("= det.id_telefono AND deet.id_tipo_telefono = tt.id_tipo_telefono AND ")
            sb.Append("DEET.FECHA_FINAL IS NULL ")

            dbCmdSelectTelefonos = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectTelefonos Is Nothing Then
                dbCmdSelectTelefonos.Dispose()
                dbCmdSelectTelefonos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the documentos row tied to one workflow object id. It returns the file, document and
    ''' handling-delegation ids together with the notifiable object, the format and the entry date.
    ''' Without a match the command returns no rows.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeIdWorkflow(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        dbCmdSelectDocumentoDeIdWorkflow = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(172)
            sb.Append("SELECT id_expediente , id_documento, id_delegacion_tramite,id_objeto_unico_avisable,id_tratamiento_Formato,fecha_entrada ")
            sb.Append("FROM documentos ")
            sb.Append("WHERE id_objeto_unico_workflow = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow) & " ")

            dbCmdSelectDocumentoDeIdWorkflow = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectDocumentoDeIdWorkflow Is Nothing Then
                dbCmdSelectDocumentoDeIdWorkflow.Dispose()
                dbCmdSelectDocumentoDeIdWorkflow = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up the codigo_delegacion stored for a delegation entity id. It reads a single column,
    ''' and an unknown id gives an empty result.
    ''' </summary>
    Public Function dbCmdSelectCodigoDelegacion(ByVal iIdDelegacion As Integer) As IDbCommand
        dbCmdSelectCodigoDelegacion = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(122)
            sb.Append("SELECT codigo_delegacion ")
            sb.Append("FROM datos_entidades_colegios_delegaciones ")
            sb.Append("WHERE id_entidad_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")

            dbCmdSelectCodigoDelegacion = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectCodigoDelegacion Is Nothing Then
                dbCmdSelectCodigoDelegacion.Dispose()
                dbCmdSelectCodigoDelegacion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a member's id, display name and pay-status id. Both joins to the entity and to
    ''' arq_estatus_pagos are inner joins, and only status rows with fecha_final IS NULL are kept. A
    ''' member without an entity row or without an open pay status therefore produces no row, and
    ''' one with several open statuses produces several rows.
    ''' </summary>
    Public Function dbCmdSelectColegiadoNombreyEstatusEconomico(ByVal iIdColegiado As Integer) As IDbCommand
        dbCmdSelectColegiadoNombreyEstatusEconomico = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(724)
            ' The name is built as surnames then name, for example apellido1 "A", apellido2 "B"
            ' and nombre "C" give "A B , C". When the person row is missing, the concatenation is
            ' NULL under SQL Server's usual null handling, so COALESCE falls back to the organism
            ' name.
            sb.Append("SELECT a.id_colegiado, coalesce ( p1.apellido1 + ' ' + p1.apellido2 + ' , ' + p1.nombre ")
            sb.Append(", o1.nombre ) AS Nombre , arq_estatus_pagos.id_estatus_pagos ")
            sb.Append("FROM arq_colegiados a ")
            sb.Append("INNER JOIN datos_entidades_entidades de1 ON a.id_entidad ")
            sb.Append("= de1.id_entidad ")
            sb.Append("INNER JOIN arq_estatus_pagos ON a.id_colegiado ")
            sb.Append("= arq_estatus_pagos.id_colegiado ")
            sb.Append("LEFT OUTER JOIN datos_entidades_personas p1 ON de1.id_entidad ")
            sb.Append("= p1.id_entidad ")
            sb.Append("LEFT OUTER JOIN datos_entidades_organismos o1 ON ")
            sb.Append("DE1.ID_ENTIDAD = o1.id_entidad ")
            sb.Append("WHERE ( a.id_colegiado = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sb.Append(" ) AND ( arq_estatus_pagos.fecha_final ")
            sb.Append("IS NULL ) ")


            dbCmdSelectColegiadoNombreyEstatusEconomico = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectColegiadoNombreyEstatusEconomico Is Nothing Then
                dbCmdSelectColegiadoNombreyEstatusEconomico.Dispose()
                dbCmdSelectColegiadoNombreyEstatusEconomico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the display name for a NIF. The *= conditions are SQL Server's older left outer join
    ''' syntax: every entity row is kept whether or not it has a matching person or organism row.
    ''' This version separates name and surnames with ", " with no space before the comma, so "A B,
    ''' C" rather than the "A B , C" built above.
    ''' </summary>
    Public Function dbCmdSelectNifNombre(ByVal sNif As String) As IDbCommand
        dbCmdSelectNifNombre = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(482)
            sb.Append(" SELECT ")
            sb.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Nombre ")
            sb.Append(" FROM ")
            sb.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1 ")
            sb.Append(" WHERE ")
            sb.Append(" de1.id_entidad*=p1.id_entidad ")
            sb.Append(" AND de1.id_entidad*=o1.id_entidad ")
            ' Nif is not prefixed with a table alias, so the database resolves it from whichever
            ' of the three joined tables has that column. If several entities share a NIF, the
            ' command returns one name per entity.
            sb.Append(" AND Nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNif) & " ")

            dbCmdSelectNifNombre = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectNifNombre Is Nothing Then
                dbCmdSelectNifNombre.Dispose()
                dbCmdSelectNifNombre = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same joins as the NIF-name lookup, keyed by entity id instead. It returns the NIF, the
    ''' combined display name and the two surnames separately. For an organism the surname columns
    ''' come back NULL and the name comes from the organism.
    ''' </summary>
    Public Function dbCmdSelectNifEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        dbCmdSelectNifEntidad = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(482)
            sb.Append(" SELECT Nif,")
            sb.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as nombre,apellido1, apellido2 ")
            sb.Append(" FROM ")
            sb.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1 ")
            sb.Append(" WHERE ")
            sb.Append(" de1.id_entidad*=p1.id_entidad ")
            sb.Append(" AND de1.id_entidad*=o1.id_entidad ")
            sb.Append(" AND de1.Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            dbCmdSelectNifEntidad = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectNifEntidad Is Nothing Then
                dbCmdSelectNifEntidad.Dispose()
                dbCmdSelectNifEntidad = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists member, NIF and name for an entity within one summary. DISTINCT collapses repeated
    ''' rows from several concepts of the same summary. The outer join from summary concepts to
    ''' invoices lets concepts without an invoice still appear. COALESCE prefers the NIF recorded on
    ''' the invoice and falls back to the entity's own NIF when the invoice has none or is missing.
    ''' </summary>
    Public Function dbCmdSelectNifEntidadColegiadoEnResumen(ByVal iIdEntidad As Integer, ByVal iidResumen As Integer) As IDbCommand
        dbCmdSelectNifEntidadColegiadoEnResumen = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(482)
            ' The NIF choice order matters: f.Nif_entidad is checked first, so a NIF stored on the
            ' invoice overrides the entity record in the result.
            sb.Append(" SELECT distinct id_colegiado,coalesce(f.Nif_entidad,nif) as Nif,")
            sb.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as nombre ")
            sb.Append(" FROM ")
            sb.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1, resumenes_conceptos_economicos rc, facturas f, arq_colegiados a ")
            sb.Append(" WHERE ")
            sb.Append(" de1.id_entidad*=p1.id_entidad ")
            sb.Append(" AND de1.id_entidad*=o1.id_entidad ")
            sb.Append(" AND rc.id_factura*=f.id_factura ")
            sb.Append(" AND a.id_entidad=de1.id_entidad ")
            sb.Append(" AND de1.Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sb.Append(" AND rc.Id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iidResumen))

            dbCmdSelectNifEntidadColegiadoEnResumen = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectNifEntidadColegiadoEnResumen Is Nothing Then
                dbCmdSelectNifEntidadColegiadoEnResumen.Dispose()
                dbCmdSelectNifEntidadColegiadoEnResumen = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same NIF and name logic as the summary version, starting from one invoice. The invoice is
    ''' joined to its entity with a plain equality and the entity to arq_colegiados, so invoices of
    ''' entities that are not members return no row.
    ''' </summary>
    Public Function dbCmdSelectNifEntidadColegiadoEnFactura(ByVal iidFactura As Integer) As IDbCommand
        dbCmdSelectNifEntidadColegiadoEnFactura = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(482)
            sb.Append(" SELECT distinct id_colegiado,coalesce(f.Nif_entidad,nif) as Nif,")
            sb.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as nombre ")
            sb.Append(" FROM ")
            sb.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1,  facturas f, arq_colegiados a")
            sb.Append(" WHERE ")
            sb.Append(" de1.id_entidad*=p1.id_entidad ")
            sb.Append(" AND de1.id_entidad*=o1.id_entidad ")
            sb.Append(" AND de1.id_entidad=f.id_entidad ")
            sb.Append(" AND a.id_entidad=de1.id_entidad ")
            sb.Append(" AND f.Id_factura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iidFactura))

            dbCmdSelectNifEntidadColegiadoEnFactura = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectNifEntidadColegiadoEnFactura Is Nothing Then
                dbCmdSelectNifEntidadColegiadoEnFactura.Dispose()
                dbCmdSelectNifEntidadColegiadoEnFactura = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The movement table name is built by joining the text "mov000", empresa and ano with no
    ''' separator. For example, empresa "E1" and ano "Y2" give mov000E1Y2. The function has no
    ''' declared return type, so callers receive the command as Object.
    ''' </summary>
    Public Function dbCmdSelectAsiento(ByVal iAsiento As Integer, ByVal ano As String, ByVal empresa As String)
        dbCmdSelectAsiento = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            Dim stabla As String = "mov000"

            stabla = stabla + empresa + ano
            sb = New System.Text.StringBuilder(222)
            sb.Append("SELECT  Asiento,CargoAbono as Tipo, Cuentacargo as Cuenta,Importe,Comentario,Estado,Id_delegacion as CD,Fecha ")
            sb.Append(" FROM " + stabla + "")
            ' Only the entry number is a filter. Every movement of that entry in the chosen table
            ' is returned, across all delegations, each with its type, account, amount, comment,
            ' state, delegation as CD, and date.
            sb.Append(" WHERE asiento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAsiento) & " ")

            dbCmdSelectAsiento = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectAsiento Is Nothing Then
                dbCmdSelectAsiento.Dispose()
                dbCmdSelectAsiento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the movements of the entries linked to a summary. The link goes through
    ''' Resumenes_Cobros_Asientos on the entry number, is limited to one Tipo_Asiento, and keeps
    ''' only movements whose delegation matches the summary's delegation in resumenes_economicos.
    ''' Here the caller passes the table name directly, unlike dbCmdSelectAsiento, which builds it.
    ''' </summary>
    Public Function dbCmdSelectResumenAsiento(ByVal iIdResumen As Integer, ByVal sTipoAsiento As String, ByVal stabla As String)
        dbCmdSelectResumenAsiento = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(222)
            sb.Append("SELECT  Asiento,CargoAbono as Tipo, Cuentacargo as Cuenta,m.Importe,Comentario,Estado,m.Id_delegacion as CD,m.Fecha ")
            sb.Append(" FROM " + stabla + " m, Resumenes_Cobros_Asientos r, resumenes_economicos e")
            sb.Append(" WHERE r.id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            sb.Append(" AND r.id_asiento=m.asiento ")
            sb.Append(" AND Tipo_Asiento = " & Database.Item("DBCentral").QueryLiteral.FromString(sTipoAsiento) & " ")
            sb.Append(" AND e.id_delegacion=m.id_delegacion and r.id_resumen=e.id_resumen ")
            ' Ordering by CONTADORMOV returns each entry's movements in the order of their
            ' counter, which is the value the movement insert writes into contadormov.
            sb.Append(" ORDER BY CONTADORMOV ")

            dbCmdSelectResumenAsiento = Database.Item("DBCentral").NewCommand(sb.ToString)


        Catch ex As Exception

            If Not dbCmdSelectResumenAsiento Is Nothing Then
                dbCmdSelectResumenAsiento.Dispose()
                dbCmdSelectResumenAsiento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the current addresses, meaning links with fecha_final IS NULL, of every file that
    ''' has a visado concept in the given summary. The file code and title are added to each
    ''' address. Municipality, locality and address type each come from a language table filtered by
    ''' the same language id, so an address missing a translation in that language drops out of the
    ''' result.
    ''' </summary>
    Public Function dbCmdSelectDomiciliosExpedientesResumen(ByVal iIdResumen As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        dbCmdSelectDomiciliosExpedientesResumen = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(928)
            ' Each address part is trimmed and NULL becomes an empty string before joining. So
            ' calle "Mayor", a NULL numero and piso "2B" give "Mayor,  2B" instead of a NULL
            ' Calle.
            sb.Append("SELECT tdi.nombre AS TD , Isnull(rtrim(ded.calle),'') + ', ' + Isnull(rtrim(ded.numero),'') + ' ' + Isnull(rtrim(ded.piso),'') AS Calle ")
            sb.Append(", tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad  ")
            sb.Append(", Isnull(ded.codigo_postal,'') AS Cp,expediente_Codigo,titulo ")
            sb.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")
            sb.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")
            sb.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi, expedientes e ")
            sb.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")
            sb.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            sb.Append(" AND tagi_mun.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" AND TAGI_LOC.ID_IDIOMA = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            sb.Append(" AND e.id_Expediente=deed.id_objeto_con_domicilio ")
            ' The subquery picks the file ids reachable from the summary through its concepts and
            ' their visado rows. Only addresses whose owning object is one of those files are
            ' kept.
            sb.Append(" AND deed.id_objeto_con_domicilio in ")
            sb.Append(" ( ")
            sb.Append(" select distinct v.id_Expediente ")
            sb.Append(" from conceptos_Economicos c, conceptos_Economicos_visado v, resumenes_Conceptos_Economicos r,expedientes e ")
            sb.Append(" where ")
            sb.Append(" c.id_concepto = v.id_concepto ")
            sb.Append(" and r.id_concepto=c.id_concepto ")
            sb.Append(" and v.id_Expediente=e.id_Expediente  ")
            sb.Append(" and r.id_resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            sb.Append(" )")

            dbCmdSelectDomiciliosExpedientesResumen = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDomiciliosExpedientesResumen Is Nothing Then
                dbCmdSelectDomiciliosExpedientesResumen.Dispose()
                dbCmdSelectDomiciliosExpedientesResumen = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

End Module
