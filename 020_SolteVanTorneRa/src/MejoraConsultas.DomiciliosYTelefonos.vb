' Builds, but does not run, IDbCommand objects against the "DBCentral" database that read organism
' entities, encargantes, profesionales, addresses, address geo-references and phones. Lookup
' builders take id lists and turn them into a chain of OR'ed equality tests, falling back to "1 =
' 0" when there is nothing to look up. The other builders take no input and select link rows with
' a negative id whose expediente, reached through Actualizaciones_Expedientes, has
' Esperando_Importacion = 0. All builders share one error path: dispose any command, log the
' exception and raise LogSavedException; a returned command belongs to the caller, who executes
' and disposes it.
Imports SolteVan.Comun
Imports SolteVan.Entidades
Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server.LogServer
Imports Generic.Log

Partial Friend Module MejoraConsultas
    ''' <summary>
    ''' The parameter has no declared type, so Count and the indexer are resolved late at run time
    ''' and any object exposing them is accepted. For ids {5, 9} the filter reads
    ''' "(datos_entidades_organismos.id_entidad = 5) OR (datos_entidades_organismos.id_entidad =
    ''' 9)".
    ''' </summary>
    Public Function m_dbCmdSelectDatosEntidadesOrganismos(ByVal oArrayIds) As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        ' The capacity is only a starting size; long id lists make the builder grow as needed.
        Dim oSb As New System.Text.StringBuilder(347)
        Try
            oSb.Append("SELECT datos_entidades_organismos.id_entidad ")
            oSb.Append(", datos_entidades_organismos.nombre ")
            oSb.Append(", datos_entidades_organismos.id_tipo_organismo ")
            oSb.Append(", datos_entidades_organismos.ultima_modificacion_fecha ")
            oSb.Append(", datos_entidades_organismos.ultima_modificacion_usuario ")
            oSb.Append("FROM datos_entidades_organismos ")
            oSb.Append("WHERE ")
            ' An empty list still has to finish the dangling WHERE, so "1 = 0" is used: the
            ' statement stays valid and returns no rows instead of the whole table.
            If oArrayIds.Count > 0 Then
                Dim intFin As Integer = oArrayIds.Count - 1
                For indx = 0 To intFin
                    ' The separator goes before every term except the first, so the chain never
                    ' starts or ends with OR.
                    If indx > 0 Then oSb.Append(" OR ")
                    ' Each id is rendered through QueryLiteral.FromNumber, which formats it as a
                    ' numeric literal for the target database rather than concatenating the raw
                    ' object.
                    oSb.Append("(datos_entidades_organismos.id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIds(indx)) & ") ")
                Next
            Else
                oSb.Append(" 1 = 0 ")
            End If
            ' The command is only created here; execution and disposal are up to the caller.
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            ' Any command already created is disposed before the exception is written to the log
            ' file; LogSavedException is then raised in its place, carrying no reference to the
            ' original exception.
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clearing the reference in Finally drops the builder whether or not the build failed.
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Both lists are matched against the same column, Encargantes.id_encargante, persons first and
    ''' organisms after. For personas {3} and organismos {7, 8} the filter reads "(… = 3) OR (… = 7)
    ''' OR (… = 8)".
    ''' </summary>
    Public Function m_dbCmdSelectDatosEncargantes(ByVal oArrayIdsPersonas As ArrayList, ByVal oArrayIdsOrganismos As ArrayList) As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        Dim oSb As New System.Text.StringBuilder(552)
        Try
            ' Selecting every column means the result set follows whatever columns the encargantes
            ' table has.
            oSb.Append("SELECT encargantes.* ")
            oSb.Append("FROM encargantes ")
            oSb.Append("WHERE ")
            ' Only when both lists are empty does the query fall back to "1 = 0". If just one is
            ' empty, its loop below runs zero times because intFin becomes -1.
            If oArrayIdsPersonas.Count > 0 OrElse oArrayIdsOrganismos.Count > 0 Then
                Dim intFin As Integer = oArrayIdsPersonas.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(Encargantes.id_encargante = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIdsPersonas(indx)) & ") ")
                Next
                ' The joining OR is needed only when both groups produced terms; with one group
                ' empty it would leave a stray operator. The non-short-circuit And is harmless
                ' here because both operands are plain counts.
                If oArrayIdsPersonas.Count > 0 And oArrayIdsOrganismos.Count > 0 Then oSb.Append(" OR ")
                intFin = oArrayIdsOrganismos.Count - 1
                For indx = 0 To intFin
                    ' indx restarts at 0, so the first organism term gets no leading OR of its
                    ' own; the separator above supplies it.
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(Encargantes.id_encargante = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIdsOrganismos(indx)) & ") ")
                Next
            Else
                oSb.Append(" 1 = 0 ")
            End If
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Same shape as the encargantes builder, but both id lists are tested against
    ''' profesionales.id_profesional. For personas {} and organismos {4} the filter is just
    ''' "(profesionales.id_profesional = 4)".
    ''' </summary>
    Public Function m_dbCmdSelectDatosProfesionales(ByVal oArrayIdsPersonas As ArrayList, ByVal oArrayIdsOrganismos As ArrayList) As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        Dim oSb As New System.Text.StringBuilder(552)
        Try
            oSb.Append("SELECT profesionales.* ")
            oSb.Append("FROM profesionales ")
            oSb.Append("WHERE ")
            If oArrayIdsPersonas.Count > 0 OrElse oArrayIdsOrganismos.Count > 0 Then
                Dim intFin As Integer = oArrayIdsPersonas.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(profesionales.id_profesional = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIdsPersonas(indx)) & ") ")
                Next
                ' Adds the bridging OR between the person terms and the organism terms only when
                ' both are present.
                If oArrayIdsPersonas.Count > 0 And oArrayIdsOrganismos.Count > 0 Then oSb.Append(" OR ")
                intFin = oArrayIdsOrganismos.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(profesionales.id_profesional = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIdsOrganismos(indx)) & ") ")
                Next
            Else
                oSb.Append(" 1 = 0 ")
            End If
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Returns address links whose owning object is an expediente, whose id_domicilio is negative
    ''' and whose expediente has Esperando_Importacion = 0 in Actualizaciones_Expedientes.
    ''' </summary>
    Public Function m_dbCmdSelectDomiciliosExpedienteNuevosEnviar() As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim oSb As New System.Text.StringBuilder(607)
        Try
            ' DISTINCT collapses copies of the same link row that the join to
            ' Actualizaciones_Expedientes would produce when an expediente has several rows there.
            oSb.Append("SELECT distinct expedientes.id_expediente ")
            oSb.Append(", datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_tipo_domicilio ")
            oSb.Append(", datos_objetos_domicilios.mandarfactura ")
            oSb.Append(", datos_objetos_domicilios.fecha_inicial ")
            oSb.Append(", datos_objetos_domicilios.fecha_final ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_fecha ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_usuario ")
            ' The parentheses make the first join explicit before the second is applied to its
            ' result.
            oSb.Append("FROM (datos_objetos_domicilios ")
            oSb.Append("INNER JOIN expedientes ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append("= expedientes.id_expediente) INNER JOIN Actualizaciones_Expedientes ON " & _
                            "Expedientes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' The leading space keeps this clause separate from the preceding join text.
            oSb.Append(" WHERE (datos_objetos_domicilios.id_domicilio < 0) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' The owning object here is an encargante found in documentos_encargantes, and the expediente
    ''' filter uses documentos_encargantes.id_expediente. An encargante tied to several documents or
    ''' expedientes would repeat the same link row; DISTINCT keeps one. The first column equals
    ''' id_objeto_con_domicilio because of the join condition.
    ''' </summary>
    Public Function m_dbCmdSelectDomiciliosEncarganteNuevosEnviar() As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim oSb As New System.Text.StringBuilder(607)
        Try
            oSb.Append("SELECT distinct documentos_encargantes.id_encargante ")
            oSb.Append(", datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_tipo_domicilio ")
            oSb.Append(", datos_objetos_domicilios.mandarfactura ")
            oSb.Append(", datos_objetos_domicilios.fecha_inicial ")
            oSb.Append(", datos_objetos_domicilios.fecha_final ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_fecha ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_usuario ")
            oSb.Append("FROM (datos_objetos_domicilios ")
            oSb.Append("INNER JOIN documentos_encargantes ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' Same filter as the expediente variant: negative address id and Esperando_Importacion
            ' = 0 on the linked expediente.
            oSb.Append("WHERE ((datos_objetos_domicilios.id_domicilio)<0) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Mirrors the encargante variant, but owners come from documentos_profesionales and the
    ''' expediente is reached through documentos_profesionales.id_expediente. DISTINCT removes
    ''' repeats when a profesional appears in several documents.
    ''' </summary>
    Public Function m_dbCmdSelectDomiciliosProfesionalesNuevosEnviar() As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim oSb As New System.Text.StringBuilder(607)
        Try
            oSb.Append("SELECT distinct documentos_profesionales.id_profesional ")
            oSb.Append(", datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_domicilio ")
            oSb.Append(", datos_objetos_domicilios.id_tipo_domicilio ")
            oSb.Append(", datos_objetos_domicilios.mandarfactura ")
            oSb.Append(", datos_objetos_domicilios.fecha_inicial ")
            oSb.Append(", datos_objetos_domicilios.fecha_final ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_fecha ")
            oSb.Append(", datos_objetos_domicilios.ultima_modificacion_usuario ")
            oSb.Append("FROM (datos_objetos_domicilios ")
            oSb.Append("INNER JOIN documentos_profesionales ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSb.Append("= documentos_profesionales.id_profesional)  INNER JOIN Actualizaciones_Expedientes ON documentos_profesionales.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSb.Append("WHERE ((datos_objetos_domicilios.id_domicilio)<0) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Fetches address details for the given address ids; an empty list gives "1 = 0" and no rows.
    ''' For ids {-2, 15} the filter reads "(datos_domicilios.id_domicilio = -2) OR
    ''' (datos_domicilios.id_domicilio = 15)".
    ''' </summary>
    Public Function m_dbCmdSelectDatosDomicilios(ByVal oArrayIds As ArrayList) As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        Dim oSb As New System.Text.StringBuilder(335)
        Try
            oSb.Append("SELECT datos_domicilios.id_domicilio ")
            oSb.Append(", datos_domicilios.calle ")
            oSb.Append(", datos_domicilios.numero ")
            oSb.Append(", datos_domicilios.piso ")
            oSb.Append(", datos_domicilios.id_municipio ")
            oSb.Append(", datos_domicilios.id_localidad ")
            oSb.Append(", datos_domicilios.codigo_postal ")
            oSb.Append(", datos_domicilios.ultima_modificacion_fecha ")
            oSb.Append(", datos_domicilios.ultima_modificacion_usuario ")
            oSb.Append("FROM datos_domicilios ")
            oSb.Append("WHERE ")
            If oArrayIds.Count > 0 Then
                Dim intFin As Integer = oArrayIds.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(datos_domicilios.id_domicilio = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIds(indx)) & ") ")
                Next
            Else
                oSb.Append(" 1 = 0 ")
            End If
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

    ''' <summary>
    ''' Reads every geo-reference column for the given address ids, following the same OR-chain and
    ''' "1 = 0" rules as the other lookups.
    ''' </summary>
    Public Function m_dbCmdSelectDatosDomiciliosGeoReferencias(ByVal oArrayIds As ArrayList) As IDbCommand
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        Dim oSb As New System.Text.StringBuilder(335)
        Try
            oSb.Append(" SELECT datos_domicilios_georeferencias.* ")
            oSb.Append(" FROM datos_domicilios_georeferencias ")
            oSb.Append("WHERE ")
            If oArrayIds.Count > 0 Then
                Dim intFin As Integer = oArrayIds.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    ' The column is left unqualified; with a single table in FROM there is nothing
                    ' for it to clash with.
                    oSb.Append("(id_domicilio = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIds(indx)) & ") ")
                Next
            Else
                oSb.Append(" 1 = 0 ")
            End If
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function
    'ClickOnce - ModificadoEstructuraObjetosDominio INI
    Public Function m_dbCmdSelectTelefonosNuevosEnviar() As IDbCommand
        ' Selects phone links with a negative id_telefono that are valid at the current moment and
        ' belong to entities appearing as encargantes in documentos_encargantes, limited to
        ' expedientes with Esperando_Importacion = 0. Profesionales' phones are not reached by
        ' this join.
        Dim oDbCmd As IDbCommand
        ' The time is captured once, so both date bounds compare against the same instant even if
        ' building the text takes a moment.
        Dim dtmAhora As Date = Now
        Dim oSb As New System.Text.StringBuilder(809)
        Try
            oSb.Append("SELECT distinct datos_entidades_entidades_telefonos.id_entidad ")
            oSb.Append(", datos_entidades_entidades_telefonos.id_telefono ")
            oSb.Append(", datos_entidades_entidades_telefonos.id_tipo_telefono ")
            oSb.Append(", datos_entidades_entidades_telefonos.fecha_inicial ")
            oSb.Append(", datos_entidades_entidades_telefonos.fecha_final ")
            oSb.Append(", datos_entidades_entidades_telefonos.mandar_aviso ")
            oSb.Append(", datos_entidades_entidades_telefonos.ultima_modificacion_fecha ")
            oSb.Append(", datos_entidades_entidades_telefonos.ultima_modificacion_usuario ")
            oSb.Append("FROM (datos_entidades_entidades_telefonos ")
            ' Joining through documentos_encargantes can repeat a phone link once per document or
            ' expediente; DISTINCT above keeps one copy.
            oSb.Append("INNER JOIN documentos_encargantes ON datos_entidades_entidades_telefonos.id_entidad ")
            oSb.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON " & _
                                "documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' This parenthesis opens a group that is closed at the start of the
            ' Esperando_Importacion condition, keeping the id and date tests together.
            oSb.Append("WHERE ( ( ( datos_entidades_entidades_telefonos.id_telefono ) < 0 ) ")
            ' A missing fecha_inicial counts as "already started"; otherwise it must be strictly
            ' earlier than now.
            oSb.Append("AND ( ( datos_entidades_entidades_telefonos.fecha_inicial ) IS NULL ")
            ' QueryLiteral.FromDateTime renders the captured instant as a date literal in the
            ' database's own syntax.
            oSb.Append("OR ( datos_entidades_entidades_telefonos.fecha_inicial ) < " & _
                Database("DBCentral").QueryLiteral.FromDateTime(dtmAhora) & " ) ")
            ' A missing fecha_final counts as "open-ended"; otherwise it must be strictly later
            ' than now. A row with fecha_final exactly equal to the captured time is excluded,
            ' since the test is ">" rather than ">=".
            oSb.Append("AND ( ( datos_entidades_entidades_telefonos.fecha_final ) IS NULL ")
            oSb.Append("OR ( datos_entidades_entidades_telefonos.fecha_final ) > " & _
                    Database("DBCentral").QueryLiteral.FromDateTime(dtmAhora) & " ) ")
            oSb.Append(") AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function
    'ClickOnce - ModificadoEstructuraObjetosDominio FIN
    Public Function m_dbCmdSelectDatosTelefonos(ByVal oArrayIds As ArrayList) As IDbCommand
        ' Fetches phone numbers for the given phone ids. For ids {-7} the filter is
        ' "(datos_entidades_telefonos.id_telefono = -7)"; an empty list yields "1 = 0" and no
        ' rows.
        Dim oDbCmd As IDbCommand
        Dim indx As Integer
        Dim oSb As New System.Text.StringBuilder(343)
        Try
            oSb.Append("SELECT datos_entidades_telefonos.id_telefono ")
            oSb.Append(", datos_entidades_telefonos.telefono ")
            oSb.Append(", datos_entidades_telefonos.ultima_modificacion_fecha ")
            oSb.Append(", datos_entidades_telefonos.ultima_modificacion_usuario ")
            oSb.Append("FROM datos_entidades_telefonos ")
            oSb.Append("WHERE ")
            If oArrayIds.Count > 0 Then
                Dim intFin As Integer = oArrayIds.Count - 1
                For indx = 0 To intFin
                    If indx > 0 Then oSb.Append(" OR ")
                    oSb.Append("(datos_entidades_telefonos.id_telefono = " & Database("DBCentral").QueryLiteral.FromNumber(oArrayIds(indx)) & ") ")
                Next
            Else
                ' Keeps the WHERE clause complete when there are no ids, so the command is still
                ' valid and returns nothing.
                oSb.Append(" 1 = 0 ")
            End If
            oDbCmd = Database("DBCentral").NewCommand(oSb.ToString)
        Catch ex As Exception
            If Not oDbCmd Is Nothing Then oDbCmd.Dispose() : oDbCmd = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return oDbCmd
    End Function

End Module
