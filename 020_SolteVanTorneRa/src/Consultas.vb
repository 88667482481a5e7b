' Each public function appends SQL text to a StringBuilder, writes any values through the
' QueryLiteral helper of the DBCentral entry or concatenates integers and caller fragments
' directly, and passes the text to NewCommand on that same entry. Nothing is run or cached, and
' the functions share no state; each one looks up DBCentral afresh. Several commands only work in
' sequence: pair temporary and final certificates, move signature references, then delete the
' negative rows; select changed rows before stamping last-sync dates; renumber a file in archivos
' and in its structure links together. Option Strict is not on, which the late-bound calls on an
' Object parameter need.
Option Explicit On
Option Infer Off

Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports System.Data
Imports System.Text
Imports Generic.Databases.QueryLiteral
Imports Generic.ServiceComponents

''' <summary>
''' Builds the sync commands against the DBCentral connection but never runs them. Each function
''' returns a new IDbCommand that the caller executes and disposes. Negative ids mark rows created
''' locally that the central registry has not numbered yet, so most selects here pick rows with an
''' id below 0. Most also skip expedientes whose Esperando_Importacion is not 0 and documents whose
''' EnvioCompleto is not 1.
''' </summary>
Public Module Consultas

#Region "Consultas Fase 3 Replica"

    ''' <summary>
    ''' sTableName and sColumna go into the statement exactly as passed, unquoted, so they have to
    ''' be real table and column names on DBCentral. Building the command changes no data; only
    ''' running it does. For example, sTableName datos_domicilios and sColumna id_domicilio give an
    ''' update that negates id_domicilio on the rows it reaches, turning 345 into -345.
    ''' </summary>
    Public Function dbCmdProblemaSecuencias(ByVal sTableName As String, _
                                            ByVal sColumna As String, _
                                            ByVal sAuditUpdate As String) As System.Data.IDbCommand
        'Hay un problema con algunos registros que, como no es posible reconstruir todos los datos,
        'nunca se van a poder sincronizar con DB_USU (del servidor central). Si esto sucede se pone el valor
        'negativo del que nos ha llegado desde DB_USU, para que el servidor central lo interprete como un registro
        'que él ha eliminado, y lo borre de su BBDD.
        Dim oSBQuery As System.Text.StringBuilder

        Try

            ' The builder starts at a fixed capacity and grows past it when the table name, column
            ' and audit text are longer, so the number only affects allocation and never limits
            ' the statement.
            oSBQuery = New System.Text.StringBuilder(380)

            'sColumna contendra el id de la tabla que estamos tratando actualmente
            oSBQuery.Append("Update " & sTableName & " set ")
            ' Multiplying by -1 flips the sign of every value it reaches. For example, 345 becomes
            ' -345 and a temporary -12 becomes 12, so running the same command twice on the same
            ' rows gives back the original ids.
            oSBQuery.Append(sColumna & " = " & sColumna & " * -1 ")
            ' sAuditUpdate is appended straight after the sign flip with no separator, and no
            ' WHERE is added here. The text therefore needs its own leading comma or space, and
            ' every row of sTableName is flipped unless this fragment brings a condition.
            oSBQuery.Append(sAuditUpdate)

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)
        Catch ex As Exception
            If Not dbCmdProblemaSecuencias Is Nothing Then
                dbCmdProblemaSecuencias.Dispose()
                dbCmdProblemaSecuencias = Nothing
            End If
            ' Every function here logs the error and throws LogSavedException. Callers never see
            ' the original exception, and the error is already in the log file.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The builder reference is cleared on both the return path and the throw path. The
            ' returned command no longer depends on the builder once ToString has produced the
            ' text.
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of a table tied to the encargantes listed in sWhere. sWhere is a
    ''' comma-separated id list placed inside IN, for example "-7, -9".
    ''' </summary>
    Public Function dbCmdSelectDatosEncargantesNuevos(ByVal sTableName As String, _
                                                      ByVal sTableNameJoin As String, _
                                                      ByVal sColumnJoin As String, _
                                                      ByVal sWhere As String) As IDbCommand
        Dim iStringBuilder As System.Text.StringBuilder
        ' Holds the table whose columns are returned. It is sTableName when one is given and the
        ' join table otherwise, and it is the only name used in the SELECT list.
        Dim sNombreTabla As String

        Try
            iStringBuilder = New System.Text.StringBuilder(380)
            ' An empty sTableName means the join table itself is the one returned, and the second
            ' join below is skipped.
            If sTableName = "" Then
                sNombreTabla = sTableNameJoin
            Else
                sNombreTabla = sTableName
            End If

            ' DISTINCT is needed because an encargante linked to several documents appears in
            ' several Documentos_Encargantes rows, and each of those rows repeats the same data
            ' row. For example, encargante -7 on three documents yields one row, not three.
            iStringBuilder.Append("SELECT DISTINCT " & sNombreTabla & ".* ")
            ' The bracket opened here closes right after the key column chosen below. The second
            ' join, when present, then applies to the result of this first one, in the nested join
            ' form used throughout this module.
            iStringBuilder.Append(" FROM (Documentos_Encargantes INNER JOIN " & _
                                  sTableNameJoin & " ON Documentos_Encargantes.id_Encargante = ")
            ' The comparison is case-insensitive. Only DATOS_OBJETOS_DOMICILIOS links encargantes
            ' through Id_Objeto_Con_domicilio; every other join table must have an Id_Entidad
            ' column holding the encargante id.
            If sTableNameJoin.ToUpper = "DATOS_OBJETOS_DOMICILIOS" Then
                ' Addresses are linked to their owner through Id_Objeto_Con_domicilio, so for this
                ' table the owner column, not Id_Entidad, has to equal the encargante id.
                iStringBuilder.Append(sTableNameJoin & ".Id_Objeto_Con_domicilio) ")
            Else
                iStringBuilder.Append(sTableNameJoin & ".Id_Entidad) ")
            End If
            ' sColumnJoin must name a column present in both sTableName and sTableNameJoin.
            If sTableName <> "" Then
                ' Worked example: sTableName datos_domicilios, sTableNameJoin
                ' DATOS_OBJETOS_DOMICILIOS and sColumnJoin id_domicilio give INNER JOIN
                ' datos_domicilios ON datos_domicilios.id_domicilio =
                ' DATOS_OBJETOS_DOMICILIOS.id_domicilio. The result is the address rows of the
                ' listed encargantes.
                iStringBuilder.Append(" INNER JOIN " & sTableName & " ON " & _
                                      sTableName & "." & sColumnJoin & " = " & _
                                      sTableNameJoin & "." & sColumnJoin & " ")
            End If
            ' An empty list gives WHERE 1 = 0, so no rows are returned. Nothing as sWhere fails on
            ' Length and ends in LogSavedException.
            If sWhere.Length > 0 Then
                ' The filter is on Documentos_Encargantes, so the ids in sWhere are encargante ids
                ' whatever table is returned. sWhere goes in unquoted; with "-7, -9" the clause
                ' reads IN ( -7, -9).
                iStringBuilder.Append(" WHERE Documentos_encargantes.id_encargante IN ( " & sWhere & ") ")
            Else
                iStringBuilder.Append(" WHERE 1 = 0")
            End If
            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch oEx As Exception
            If Not dbCmdSelectDatosEncargantesNuevos Is Nothing Then
                dbCmdSelectDatosEncargantesNuevos.Dispose()
                dbCmdSelectDatosEncargantesNuevos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a certificate row on DBCentral with the id and entity as given. Temporary ids pass
    ''' through unchanged.
    ''' </summary>
    Public Function dbCmdInsertCertificados(ByVal iIdCertificado As Integer, _
                                            ByVal iIdEntidad As Integer, _
                                            ByVal sNombreContenedor As String, _
                                            ByVal sNumeroSerie As String, _
                                            ByVal dtFechaInicio As DateTime, _
                                            ByVal dtFechaFin As DateTime, _
                                            ByVal iIdCA As Number, _
                                            ByVal sAuditInsertInto As String, _
                                            ByVal sAuditInsertValues As String) As IDbCommand
        Dim oSBQuery As System.Text.StringBuilder
        Try
            oSBQuery = New StringBuilder(380)

            ' The column list is split over two appends. Its eight named columns, plus whatever
            ' sAuditInsertInto adds, have to match in number and order the eight values and
            ' sAuditInsertValues appended below.
            oSBQuery.Append("INSERT INTO certificados ( Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, ")
            oSBQuery.Append(" Id_Autoridad_Certificacion, Fecha_Inicio_Validez, Fecha_Fin_Validez, Id_Tipo_Uso_Certificado " _
                          & sAuditInsertInto & " ) VALUES ( ")
            ' Integer ids go through FromNumber, so a temporary id such as -3 is written as a
            ' negative number and stored as it is. Nothing here maps it to a central id.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " , ")
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , ")
            ' The container name and serial number go through FromString, which builds the string
            ' literal for DBCentral instead of using raw concatenation. The serial number stored
            ' here is what dbCmdSelectIdCertificadosActualizarInstanciasFirmas later uses to pair
            ' a temporary certificate with its final one.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor) & " , ")
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " , ")
            ' A Nothing reference and a Number whose IsNothing is True both write SQL NULL for the
            ' certification authority. AndAlso keeps IsNothing from being called on a null
            ' reference.
            If Not iIdCA Is Nothing AndAlso iIdCA.IsNothing = False Then
                oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCA) & " , ")
            Else
                oSBQuery.Append("NULL" & " , ")
            End If
            ' Both validity bounds are written as date-time literals through FromDateTime.
            ' dbCmdCheckNumerosColegiado later compares these two columns with the current time,
            ' so the values stored here decide when the certificate counts as valid.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicio) & " , ")
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFin) & " , ")
            ' The usage type column always receives 7, whatever certificate is inserted. The
            ' VALUES order must stay aligned with the column list above, where the usage type
            ' comes last.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(7) & " " & sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertCertificados Is Nothing Then
                dbCmdInsertCertificados.Dispose()
                dbCmdInsertCertificados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The integer ids are concatenated as plain numbers, so a negative temporary id is written as,
    ''' for example, -5.
    ''' </summary>
    Public Function dbCmdInsertArqAutorizado(ByVal iIdEntidad As Integer, _
                                             ByVal iIdColegiado As Integer, _
                                             ByVal bEsPropietario As Boolean, _
                                             ByVal dtFechaUltimaSincro As DateTime, _
                                             ByVal sUsuario As String, _
                                             ByVal sAuditInsertInto As String, _
                                             ByVal sAuditInsertValues As String) As System.Data.IDbCommand

        Dim oSBQuery As System.Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(257)

            ' There are four named columns plus the audit columns. The values below follow the
            ' same order: entity, colegiado, owner flag, then last-sync date.
            oSBQuery.Append("INSERT INTO arq_autorizados ( id_entidad,id_colegiado , espropietario , fecha_ultima_sincronizacion " _
                            & sAuditInsertInto & ") VALUES ( ")
            oSBQuery.Append(iIdEntidad & " , ")
            oSBQuery.Append(iIdColegiado & " , ")
            ' FromBoolean writes the owner flag in the literal form DBCentral uses for booleans.
            ' dbCmdSelectSelectCountArqPropietario reads the same flag back through
            ' FromBoolean(True), while dbCmdSelectNumColArqAutorizado and
            ' dbCmdSelectEntidadArqAutorizado compare it with a literal 1.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromBoolean(bEsPropietario) & " , ")
            ' This date is the value dbCmdSelectArqAutorizados later returns as
            ' fecha_ultima_sincronizacion. dbCmdUpdateFechaUltimaModificacionAutorizado overwrites
            ' it on every row.
            oSBQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaSincro))
            ' No comma is written between the date literal and sAuditInsertValues, so a non-empty
            ' audit fragment must start with its own comma. The same holds for sAuditInsertInto in
            ' the column list, and for every insert in this module that takes these two fragments.
            oSBQuery.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertArqAutorizado Is Nothing Then
                dbCmdInsertArqAutorizado.Dispose()
                dbCmdInsertArqAutorizado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts one arq_colegiados row from five integer ids concatenated as plain numbers, in the
    ''' same order as the column list. No value passes through QueryLiteral, so a negative temporary
    ''' id such as -8 appears in the SQL as -8. The parameter order matches the column order, which
    ''' keeps the VALUES list aligned with the columns.
    ''' </summary>
    Public Function dbCmdInsertArqColegiado(ByVal iIdColegiado As Integer, _
                                            ByVal iIdEntidad As Integer, _
                                            ByVal iIdColegiadoActual As Integer, _
                                            ByVal iIdTipoColegiado As Integer, _
                                            ByVal iIdUltimaResidencia As Integer, _
                                            ByVal sAuditInsertInto As String, _
                                            ByVal sAuditInsertValues As String) As System.Data.IDbCommand

        Dim oSbQuery As System.Text.StringBuilder
        Try

            oSbQuery = New StringBuilder(257)
            oSbQuery.Append("INSERT INTO arq_colegiados (id_colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado, Id_Ultima_Residencia " & sAuditInsertInto & ") VALUES ( ")
            oSbQuery.Append(iIdColegiado & ", ")
            oSbQuery.Append(iIdEntidad & ", ")
            oSbQuery.Append(iIdColegiadoActual & ", ")
            oSbQuery.Append(iIdTipoColegiado & ", ")
            ' The last id is appended without a trailing comma. The audit values fragment that
            ' follows therefore decides whether more columns are filled.
            oSbQuery.Append(iIdUltimaResidencia)
            ' As in dbCmdInsertArqAutorizado, both audit fragments must start with their own comma
            ' when not empty.
            oSbQuery.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdInsertArqColegiado Is Nothing Then
                dbCmdInsertArqColegiado.Dispose()
                dbCmdInsertArqColegiado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves signature instances from a temporary certificate id to its final one, for example from
    ''' -3 to 812. Run it for each pair found by dbCmdSelectIdCertificadosActualizarInstanciasFirmas
    ''' before the negative certificates are deleted, or the signatures are left pointing at ids
    ''' that no longer exist.
    ''' </summary>
    Public Function dbCmdUpdateIdCertificadoInstanciasFirmas(ByVal iAntiguoIdCertificado As Integer, _
                                                             ByVal iNuevoIdCertificado As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder

        Try

            oStringBuilder = New Text.StringBuilder(273)
            ' Worked example: iAntiguoIdCertificado -3 and iNuevoIdCertificado 812 give UPDATE
            ' instancias_firmas SET id_certificado = 812 where id_certificado = -3. That repoints
            ' every signature instance of the temporary certificate in one statement.
            oStringBuilder.Append("UPDATE instancias_firmas SET id_certificado = " & iNuevoIdCertificado)
            oStringBuilder.Append(" where id_certificado = " & iAntiguoIdCertificado)

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateIdCertificadoInstanciasFirmas Is Nothing Then
                dbCmdUpdateIdCertificadoInstanciasFirmas.Dispose()
                dbCmdUpdateIdCertificadoInstanciasFirmas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both the negative and the positive certificate rows must still exist when this runs. Once
    ''' dbCmdDeleteCertificadosNegativos has removed the negative rows, no pairs are found.
    ''' </summary>
    Public Function dbCmdSelectIdCertificadosActualizarInstanciasFirmas() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder

        Try

            oStringBuilder = New Text.StringBuilder(273)
            ' ant and nuevo are two aliases of the same certificados table. The result columns
            ' antiguoCertificado and nuevoCertificado are the old and new ids to pass, in that
            ' order, to dbCmdUpdateIdCertificadoInstanciasFirmas.
            oStringBuilder.Append("SELECT ant.id_certificado as antiguoCertificado," _
                                & "nuevo.id_certificado as nuevoCertificado ")
            ' Temporary and final certificates are paired by serial number. If several positive
            ' certificates share a serial, one negative row yields one pair per match.
            oStringBuilder.Append("FROM certificados ant " _
                                & "INNER JOIN certificados nuevo ON ant.numero_serie = nuevo.numero_serie ")
            ' Requiring one side below zero and the other above zero stops a certificate pairing
            ' with itself, and stops two temporary or two final certificates with the same serial
            ' pairing with each other. For example, rows (-3, S1) and (812, S1) give the pair -3
            ' and 812, while (-3, S1) and (-4, S1) give nothing.
            oStringBuilder.Append("" _
                                & " where(ant.id_certificado < 0 And nuevo.id_certificado > 0) ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdCertificadosActualizarInstanciasFirmas Is Nothing Then
                dbCmdSelectIdCertificadosActualizarInstanciasFirmas.Dispose()
                dbCmdSelectIdCertificadosActualizarInstanciasFirmas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a single count. A result of 0 means the entity has no authorised architect row.
    ''' </summary>
    Public Function dbCmdSelectAutorizadoEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oSBCheckQuery As System.Text.StringBuilder
        Try

            oSBCheckQuery = New StringBuilder(273)
            ' COUNT over a column skips rows where that column is null, so an arq_autorizados row
            ' without an id_colegiado does not add to the total.
            oSBCheckQuery.Append("SELECT count ( arq_autorizados.id_colegiado ) ")
            oSBCheckQuery.Append("FROM arq_autorizados ")
            ' The entity id is concatenated as a plain integer. An id of -5, for example, gives (
            ' arq_autorizados.id_entidad ) = -5 inside the brackets.
            oSBCheckQuery.Append("WHERE ( ( ( arq_autorizados.id_entidad ) = " & iIdEntidad & " ) ) ")

            Return Database.Item("DBCentral").NewCommand(oSBCheckQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectAutorizadoEntidad Is Nothing Then
                dbCmdSelectAutorizadoEntidad.Dispose()
                dbCmdSelectAutorizadoEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBCheckQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the espropietario value of each arq_autorizados row of the entity. There are no rows
    ''' when the entity has none, and one value per row when it has several.
    ''' </summary>
    Public Function dbCmdSelectPropietarioEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oSBQuery As Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(273)
            oSBQuery.Append("SELECT espropietario ")
            oSBQuery.Append("FROM arq_autorizados ")
            oSBQuery.Append("WHERE arq_autorizados.id_entidad  = " & iIdEntidad)

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectPropietarioEntidad Is Nothing Then
                dbCmdSelectPropietarioEntidad.Dispose()
                dbCmdSelectPropietarioEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the id_Colegiado of every ARQ_COLEGIADOS row whose ID_Entidad equals iIdEntidad. An
    ''' entity with no colegiado row gives an empty result. The id is written as a plain integer.
    ''' </summary>
    Public Function dbCmdSelectIdColegiadodeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
        Dim oSCBQuerySelectId As Text.StringBuilder

        Try

            oSCBQuerySelectId = New Text.StringBuilder(153)
            oSCBQuerySelectId.Append("SELECT id_Colegiado ")
            oSCBQuerySelectId.Append(" FROM ARQ_COLEGIADOS ")
            oSCBQuerySelectId.Append(" WHERE ID_Entidad = " & iIdEntidad)

            Return Database.Item("DBCentral").NewCommand(oSCBQuerySelectId.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdColegiadodeEntidad Is Nothing Then
                dbCmdSelectIdColegiadodeEntidad.Dispose()
                dbCmdSelectIdColegiadodeEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSCBQuerySelectId = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts the arq_autorizados rows whose id_colegiado is not null. No filter is applied, so the
    ''' result covers the whole table.
    ''' </summary>
    Public Function dbCmdSelectSelectCountArqAutorizados() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder

        Try

            oSbQuery = New Text.StringBuilder(68)
            oSbQuery.Append("SELECT count ( id_colegiado ) ")
            oSbQuery.Append("FROM arq_autorizados ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectSelectCountArqAutorizados Is Nothing Then
                dbCmdSelectSelectCountArqAutorizados.Dispose()
                dbCmdSelectSelectCountArqAutorizados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This is the same count as dbCmdSelectSelectCountArqAutorizados, limited to rows whose
    ''' esPropietario equals the true literal built by FromBoolean(True).
    ''' </summary>
    Public Function dbCmdSelectSelectCountArqPropietario() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder

        Try

            oSbQuery = New Text.StringBuilder(68)
            oSbQuery.Append("SELECT count ( id_colegiado ) ")
            oSbQuery.Append(" FROM arq_autorizados ")
            oSbQuery.Append(" WHERE esPropietario = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(True))

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectSelectCountArqPropietario Is Nothing Then
                dbCmdSelectSelectCountArqPropietario.Dispose()
                dbCmdSelectSelectCountArqPropietario = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Access-style SQL: each join pair is wrapped in brackets. New joins have to keep that
    ''' nesting.
    ''' </summary>
    Public Function dbCmdSelectNombreContenedorAutorizados() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder

        Try
            oSbQuery = New Text.StringBuilder(390)
            ' Each row pairs a certificate's container name with its entity. No DISTINCT is used,
            ' so a certificate is returned once per arq_colegiados and arq_autorizados combination
            ' linked to its entity. An entity with two authorised colegiado rows gives each of its
            ' certificates twice.
            oSbQuery.Append("SELECT certificados.nombrecontenedor , certificados.id_entidad ")
            oSbQuery.Append("FROM ( certificados ")
            oSbQuery.Append("INNER JOIN datos_entidades_entidades ON certificados.id_entidad = datos_entidades_entidades.id_entidad ")
            oSbQuery.Append(") ")
            ' Only certificates whose entity has a colegiado row that also appears in
            ' arq_autorizados survive these inner joins. Certificates of any other entity are left
            ' out.
            oSbQuery.Append("INNER JOIN ( arq_colegiados ")
            oSbQuery.Append("INNER JOIN arq_autorizados ON arq_colegiados.id_colegiado = arq_autorizados.id_colegiado ")
            oSbQuery.Append(") ON datos_entidades_entidades.id_entidad = arq_colegiados.id_entidad ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectNombreContenedorAutorizados Is Nothing Then
                dbCmdSelectNombreContenedorAutorizados.Dispose()
                dbCmdSelectNombreContenedorAutorizados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the rows of sTableName for every expediente that has documents linked to colegiados.
    ''' The join is on id_expediente only, so all rows of that expediente come back, not just those
    ''' of one document.
    ''' </summary>
    Public Function dbCmdSelectDatosExpedientes(ByVal sTableName As String, _
                                                ByVal sWhere As String) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New System.Text.StringBuilder

            oStringBuilder.Append("SELECT ")
            ' The join to documentos_colegiados repeats rows once per linked colegiado, and
            ' DISTINCT folds them. INCIDENCIAS_DOCUMENTOS is read without DISTINCT, so duplicates
            ' from that join are returned as they are.
            If sTableName.ToUpper <> "INCIDENCIAS_DOCUMENTOS" Then
                oStringBuilder.Append(" DISTINCT ")
            End If
            ' All columns of sTableName are returned. The join tables only filter the rows and are
            ' not part of the result.
            oStringBuilder.Append(sTableName & ".* ")
            oStringBuilder.Append("FROM ( ")
            ' When sTableName is DOCUMENTOS, that table is itself joined below, so only
            ' documentos_colegiados is needed here. Any other table brings documentos in so the
            ' filters on documentos further down can resolve.
            If sTableName.ToUpper = "DOCUMENTOS" Then
                ' dc is the alias for documentos_colegiados. Every later reference to that table,
                ' in the join key and in any sWhere condition that names it, has to use the alias.
                oStringBuilder.Append(" documentos_colegiados dc ")
            Else
                oStringBuilder.Append(" (documentos ")
                ' Pairing on both id_expediente and id_documento limits documentos to documents
                ' that have at least one colegiado linked.
                oStringBuilder.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            End If
            ' sTableName must have an id_expediente column. For example, with EXPEDIENTES, an
            ' expediente whose documents are linked to two colegiados matches twice here before
            ' DISTINCT folds the rows.
            oStringBuilder.Append(" INNER JOIN " & sTableName & " ON dc.id_expediente ")
            oStringBuilder.Append("= " & sTableName & ".id_expediente ")
            ' documentos here is the table joined above, or sTableName itself when that is
            ' DOCUMENTOS. Because this is an inner join, an expediente with no
            ' Actualizaciones_Expedientes row returns nothing, whatever its dates.
            oStringBuilder.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente")

            ' sWhere is raw SQL placed inside brackets. An empty string gives WHERE 1 = 0, so
            ' nothing is returned. Nothing as sWhere fails on Length, and that error is logged and
            ' rethrown as LogSavedException.
            If sWhere.Length > 0 Then
                ' Worked example: sWhere "dc.id_colegiado = 5 OR dc.id_colegiado = 9" becomes
                ' WHERE (dc.id_colegiado = 5 OR dc.id_colegiado = 9) AND ..., so rows for both
                ' colegiados still go through the completeness and import filters.
                oStringBuilder.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oStringBuilder.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' A row is sent when it changed after the expediente's last sync, or when that
                ' expediente has never been synced (null date).
                oStringBuilder.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null )")
            Else
                oStringBuilder.Append(" WHERE 1 = 0")
            End If

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDatosExpedientes Is Nothing Then
                dbCmdSelectDatosExpedientes.Dispose()
                dbCmdSelectDatosExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Like dbCmdSelectDatosExpedientes, but joined on both id_expediente and id_documento, and
    ''' changes are measured against each document's own last sync in Actualizaciones_Documentos.
    ''' </summary>
    Public Function dbCmdSelectDocumentosExpedientes(ByVal sTableName As String, _
                                                     ByVal sWhere As String) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New System.Text.StringBuilder
            oStringBuilder.Append("SELECT ")
            If sTableName.ToUpper <> "INCIDENCIAS_DOCUMENTOS" Then
                oStringBuilder.Append(" DISTINCT ")
            End If
            ' For DOCUMENTOS and EXPEDIENTES only the listed columns are sent. A column added to
            ' either table is not sent until it is added to these lists. Any other table is sent
            ' with all its columns.
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oStringBuilder.Append(" documentos.Id_Expediente, documentos.Id_Documento, documentos.Id_Carpeta, documentos.Id_Tratamiento_Formato, documentos.Id_Tipo_Documento_Titulo, documentos.Id_Tipo_Trabajo, documentos.EnvioCompleto, documentos.Id_Visado_Tramite, documentos.Fecha_Entrada, documentos.Fecha_Visado, documentos.Titulo, documentos.Titulo_Complementario, documentos.Numero_Viviendas_Afectadas, documentos.Id_Visador, documentos.Id_Delegacion_Tramite, documentos.Id_Delegacion_Economica, documentos.Id_Objeto_Unico_WorkFlow, documentos.Id_Objeto_Unico_Avisable, documentos.Id_Elemento_Firmado, documentos.Ultima_Modificacion_Fecha, documentos.Ultima_Modificacion_Usuario ")
            ElseIf sTableName.ToUpper = "EXPEDIENTES" Then
                oStringBuilder.Append(" expedientes.Id_Expediente, expedientes.Expediente_Codigo, expedientes.Expediente_Codigo_Estudio, expedientes.Id_Clase_Encargo, expedientes.Id_Trabajo, expedientes.Id_Estatus, expedientes.Fecha_Entrada, expedientes.Fecha_Cierre, expedientes.CondConvenidas, expedientes.Titulo, expedientes.Id_Tipo_Encargante, expedientes.Id_Objeto_Unico_Avisable, expedientes.Id_Delegacion_Almacen, expedientes.Antecedente, expedientes.Ultima_Modificacion_Fecha, expedientes.Ultima_Modificacion_Usuario ")
            Else
                oStringBuilder.Append(sTableName & ".* ")
            End If
            ' Two brackets open here. The first closes before the Actualizaciones_Expedientes join
            ' and the second before the Actualizaciones_Documentos join, which gives the nested
            ' join chain used in this module.
            oStringBuilder.Append("FROM  (( ")
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oStringBuilder.Append(" documentos_colegiados dc ")
            Else
                oStringBuilder.Append(" (documentos ")
                oStringBuilder.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            End If
            ' Unlike dbCmdSelectDatosExpedientes, sTableName must have both id_expediente and
            ' id_documento, and only rows of the matching document come back. For example,
            ' document 3 of expediente -12 does not pull in rows of document 4.
            oStringBuilder.Append(" INNER JOIN " & sTableName & " ON dc.id_expediente ")
            oStringBuilder.Append("= " & sTableName & ".id_expediente ")
            oStringBuilder.Append(" AND dc.id_documento ")
            oStringBuilder.Append("= " & sTableName & ".id_documento ")
            oStringBuilder.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' Because this is an inner join, a document with no Actualizaciones_Documentos row is
            ' dropped. The null-date rule below applies only to documents that already have a row
            ' with an empty date.
            oStringBuilder.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oStringBuilder.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")

            If sWhere.Length > 0 Then
                oStringBuilder.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oStringBuilder.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' The date compared is the per-document one from Actualizaciones_Documentos, not
                ' the expediente date used in dbCmdSelectDatosExpedientes.
                oStringBuilder.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null )")
            Else
                oStringBuilder.Append(" WHERE 1 = 0")
            End If

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDocumentosExpedientes Is Nothing Then
                dbCmdSelectDocumentosExpedientes.Dispose()
                dbCmdSelectDocumentosExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' sWhereDocumentosActualizar is raw SQL placed after WHERE without brackets, for example
    ''' id_expediente = -12 AND id_documento = 3. It decides which document rows get the new
    ''' last-sync date.
    ''' </summary>
    Public Function dbCmdUpdateFechaUltimaModificacionDocumentos(ByVal dtUlimaFechamodificacion As DateTime, _
                                                                 ByVal sWhereDocumentosActualizar As String) As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New Text.StringBuilder(166)

            oStringBuilder.Append("UPDATE actualizaciones_documentos SET ")
            ' The new date goes through FromDateTime. Once this runs,
            ' dbCmdSelectDocumentosExpedientes and dbCmdSelectArchivosDocumentoFechaModificacion
            ' only pick rows modified after this date for the stamped documents.
            oStringBuilder.Append(" actualizaciones_documentos.fecha_Ultima_actualizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))

            ' Trim makes a blank or whitespace-only condition count as empty, and then every row
            ' of actualizaciones_documentos is stamped. Nothing as the condition fails on Trim and
            ' ends in LogSavedException.
            If sWhereDocumentosActualizar.Trim <> "" Then
                oStringBuilder.Append(" WHERE " & sWhereDocumentosActualizar)
            End If

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateFechaUltimaModificacionDocumentos Is Nothing Then
                dbCmdUpdateFechaUltimaModificacionDocumentos.Dispose()
                dbCmdUpdateFechaUltimaModificacionDocumentos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Stamps the last-sync date of every expediente not waiting for import.
    ''' dbCmdSelectDatosExpedientes and dbCmdSelectExpedientesASincronizar compare modification
    ''' dates against this value with a strict greater-than. Rows modified at or before it are
    ''' therefore not selected again.
    ''' </summary>
    Public Function dbCmdUpdateFechaUltimaModificacionExpedientes(ByVal dtUlimaFechamodificacion As DateTime) As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New Text.StringBuilder(166)
            oStringBuilder.Append("UPDATE actualizaciones_expedientes SET ")
            oStringBuilder.Append(" actualizaciones_expedientes.fecha_Ultima_actualizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))
            ' Only expedientes not waiting for import are stamped. This matches the filter on
            ' every select here, so an expediente skipped during a send keeps its old date and is
            ' picked up again next time.
            oStringBuilder.Append(" WHERE actualizaciones_expedientes.esperando_importacion = 0 ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateFechaUltimaModificacionExpedientes Is Nothing Then
                dbCmdUpdateFechaUltimaModificacionExpedientes.Dispose()
                dbCmdUpdateFechaUltimaModificacionExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' sListaExpedientes is a comma-separated id list placed inside IN, for example "-4, 17, 230".
    ''' It must hold at least one id, because no 1 = 0 fallback is written here.
    ''' </summary>
    Public Function dbCmdUpdateFechaUltimaModificacionExpedientes(ByVal dtUlimaFechamodificacion As DateTime, ByVal sListaExpedientes As String) As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New Text.StringBuilder(166)
            oStringBuilder.Append("UPDATE actualizaciones_expedientes SET ")
            oStringBuilder.Append(" actualizaciones_expedientes.fecha_Ultima_actualizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))
            ' Worked example: sListaExpedientes "-4, 17" gives WHERE id_expediente IN ( -4, 17 ).
            ' The list goes in unquoted, so each entry must already be a valid number.
            oStringBuilder.Append(" WHERE id_expediente IN ( " & sListaExpedientes & " )")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateFechaUltimaModificacionExpedientes Is Nothing Then
                dbCmdUpdateFechaUltimaModificacionExpedientes.Dispose()
                dbCmdUpdateFechaUltimaModificacionExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdUpdateFechaUltimaModificacionAutorizado(ByVal dtUlimaFechamodificacion As DateTime) As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New Text.StringBuilder(166)
            ' Every row of arq_autorizados gets the same date, because no WHERE is added.
            oStringBuilder.Append("UPDATE arq_autorizados SET arq_autorizados.ultima_modificacion_fecha ")
            ' FromDateTime builds the DBCentral date-time literal. The same value goes into both
            ' columns of every row.
            oStringBuilder.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))
            'Para los casos en los que ya hay registro debido a Firmas. que coloca en la fecha de ultima sincronizacion la fecha de hoy, que causeria error posteriormente en la ultima modificacion al update a mediodia
            oStringBuilder.Append(" , arq_autorizados.fecha_Ultima_Sincronizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateFechaUltimaModificacionAutorizado Is Nothing Then
                dbCmdUpdateFechaUltimaModificacionAutorizado.Dispose()
                dbCmdUpdateFechaUltimaModificacionAutorizado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the last-sync date, colegiado id and owner flag of every arq_autorizados row, with
    ''' no filter and no ordering.
    ''' </summary>
    Public Function dbCmdSelectArqAutorizados() As IDbCommand
        Dim oSbQuery As Text.StringBuilder

        Try
            oSbQuery = New Text.StringBuilder(147)
            oSbQuery.Append("SELECT arq_autorizados.fecha_ultima_sincronizacion , arq_autorizados.id_colegiado ")
            oSbQuery.Append(", arq_autorizados.espropietario ")
            oSbQuery.Append("FROM arq_autorizados ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectArqAutorizados Is Nothing Then
                dbCmdSelectArqAutorizados.Dispose()
                dbCmdSelectArqAutorizados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every Actualizaciones_Expedientes column plus the study code of the matching
    ''' expediente. The inner join drops Actualizaciones_Expedientes rows whose expediente is
    ''' missing from Expedientes.
    ''' </summary>
    Public Function dbCmdSelectActualizacionesExpedientes() As IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(147)
            oSbQuery.Append("SELECT actualizaciones_expedientes.*,Expedientes.expediente_codigo_estudio ")
            oSbQuery.Append("FROM actualizaciones_expedientes INNER JOIN Expedientes ON actualizaciones_expedientes.id_Expediente = Expedientes.id_expediente")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectActualizacionesExpedientes Is Nothing Then
                dbCmdSelectActualizacionesExpedientes.Dispose()
                dbCmdSelectActualizacionesExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the colegiado id of each arq_autorizados row marked as owner. The flag is compared
    ''' with the literal 1 here, while dbCmdSelectSelectCountArqPropietario builds its literal
    ''' through FromBoolean(True).
    ''' </summary>
    Public Function dbCmdSelectNumColArqAutorizado() As IDbCommand
        Dim oSBQueryNumColUsuario As Text.StringBuilder
        Try

            oSBQueryNumColUsuario = New Text.StringBuilder(147)
            oSBQueryNumColUsuario.Append("SELECT arq_autorizados.id_colegiado ")
            oSBQueryNumColUsuario.Append("FROM arq_autorizados ")
            oSBQueryNumColUsuario.Append("WHERE arq_autorizados.espropietario=1 ")

            Return Database.Item("DBCentral").NewCommand(oSBQueryNumColUsuario.ToString)

        Catch ex As Exception
            If Not dbCmdSelectNumColArqAutorizado Is Nothing Then
                dbCmdSelectNumColArqAutorizado.Dispose()
                dbCmdSelectNumColArqAutorizado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQueryNumColUsuario = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter as dbCmdSelectNumColArqAutorizado but returns the entity id instead.
    ''' With several owner rows, several ids come back.
    ''' </summary>
    Public Function dbCmdSelectEntidadArqAutorizado() As IDbCommand
        Dim oSBQueryEntidadUsuario As Text.StringBuilder
        Try
            oSBQueryEntidadUsuario = New Text.StringBuilder(147)
            oSBQueryEntidadUsuario.Append("SELECT arq_autorizados.id_entidad ")
            oSBQueryEntidadUsuario.Append("FROM arq_autorizados ")
            oSBQueryEntidadUsuario.Append("WHERE arq_autorizados.espropietario=1 ")

            Return Database.Item("DBCentral").NewCommand(oSBQueryEntidadUsuario.ToString)
        Catch ex As Exception
            If Not dbCmdSelectEntidadArqAutorizado Is Nothing Then
                dbCmdSelectEntidadArqAutorizado.Dispose()
                dbCmdSelectEntidadArqAutorizado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQueryEntidadUsuario = Nothing
        End Try
    End Function

    ''' <summary>
    ''' MAX returns NULL when certificados is empty, so the caller gets a DBNull value instead of a
    ''' date.
    ''' </summary>
    Public Function dbCmdSelectMaximaFechaModificacionCertificados() As IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(117)
            ' The alias keeps the result column named ultima_modificacion_fecha, so callers can
            ' read the aggregate by that name.
            oSbQuery.Append("SELECT max ( ultima_modificacion_fecha ) AS ultima_modificacion_fecha ")
            oSbQuery.Append("FROM certificados ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectMaximaFechaModificacionCertificados Is Nothing Then
                dbCmdSelectMaximaFechaModificacionCertificados.Dispose()
                dbCmdSelectMaximaFechaModificacionCertificados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the id itself when datos_entidades_entidades has that entity, and no rows otherwise.
    ''' The row count therefore tells whether the entity exists.
    ''' </summary>
    Public Function dbCmdSelectIdEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(132)
            oStringBuilder.Append("SELECT id_entidad ")
            oStringBuilder.Append("FROM DATOS_ENTIDADES_Entidades ")
            oStringBuilder.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdEntidad Is Nothing Then
                dbCmdSelectIdEntidad.Dispose()
                dbCmdSelectIdEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates only the bare entity row, with a fixed entity type of 1, so that rows depending on
    ''' the id can be inserted. The remaining data comes from later updates.
    ''' </summary>
    Public Function dbCmdInsertEntidadVacia(ByVal iIdEntidad As Integer, _
                                            ByVal sAuditInsertInto As String, _
                                            ByVal sAuditInsertValues As String) As System.Data.IDbCommand
        Dim oSBQuery As System.Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(143)
            oSBQuery.Append("INSERT INTO datos_entidades_entidades ( id_entidad, id_tipo_entidad, NIF " & sAuditInsertInto & " ) VALUES ( ")
            ' The values are the id as a plain integer, the entity type 1, and for NIF the text
            ' made of two double-quote characters. That NIF text is written straight into the SQL
            ' rather than through FromString.
            oSBQuery.Append(iIdEntidad & ", 1, """" ")
            ' The closing bracket follows sAuditInsertValues directly, so the VALUES list ends
            ' with whatever the audit fragment adds.
            oSBQuery.Append(sAuditInsertValues & ") ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertEntidadVacia Is Nothing Then
                dbCmdInsertEntidadVacia.Dispose()
                dbCmdInsertEntidadVacia = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates the three name fields of one person row, keyed on Id_Entidad. When no row has that
    ''' id, the command still builds, and running it updates no rows.
    ''' </summary>
    Public Function dbCmdUpdatePersonaNombresApellidos(ByVal iIdEntidad As Integer, _
                                                       ByVal sNombre As String, _
                                                       ByVal sApellido1 As String, _
                                                       ByVal sApellido2 As String, _
                                                       ByVal sAuditUpdateValues As String) As System.Data.IDbCommand
        Dim oSBQuery As System.Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(300)

            oSBQuery.Append("UPDATE DATOS_Entidades_personas SET ")
            oSBQuery.Append("Nombre = " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")

            ' Each assignment after the first starts with its own comma. That is why
            ' sAuditUpdateValues, appended next, has to begin with a comma too.
            oSBQuery.Append(",apellido1 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido1) & " ")
            oSBQuery.Append(",apellido2 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido2) & " ")
            oSBQuery.Append(sAuditUpdateValues)
            ' iIdEntidad goes through FromNumber. The name and surname values go through
            ' FromString instead of being concatenated raw.
            oSBQuery.Append(" WHERE Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdUpdatePersonaNombresApellidos Is Nothing Then
                dbCmdUpdatePersonaNombresApellidos.Dispose()
                dbCmdUpdatePersonaNombresApellidos = Nothing
            End If
            ' The entity id is passed to the log along with the error, so the failing entity can
            ' be traced.
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the persona row for an architect with the given names. iIdPersona fills id_entidad,
    ''' so this row is keyed on the same value as the datos_entidades_entidades row with that id.
    ''' </summary>
    Public Function dbCmdInsertNombreApellidosPersonaArquitecto(ByVal iIdPersona As Integer, _
                                                                ByVal iIdTipoPersona As Integer, _
                                                                ByVal sNombre As String, _
                                                                ByVal sPApellido As String, _
                                                                ByVal sSApellido As String, _
                                                                ByVal sAuditInsertInto As String, _
                                                                ByVal sAuditInsertValues As String) As IDbCommand
        Dim oSBQuery As System.Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(272)

            ' The VALUES below follow this column order. The trailing 1,0,0 sets esarquitecto to 1
            ' and both esencargante and esempleado to 0.
            oSBQuery.Append("INSERT INTO datos_entidades_personas ( id_entidad ,  ")
            oSBQuery.Append("NOMBRE , apellido1 , apellido2 , fecha_nacimiento , sexo, esarquitecto,esencargante,esempleado " & sAuditInsertInto & " ) VALUES (" _
                            & " " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdPersona) & " ")

            ' The three name values go through FromString. The caller passes plain text, and the
            ' literal form comes from QueryLiteral.
            oSBQuery.Append(" , " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            oSBQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sPApellido))
            oSBQuery.Append(" , " & Database.Item("DBCentral").QueryLiteral.FromString(sSApellido) & " ")
            ' DateTime.MinValue is written as the birth date, since no real date is known when
            ' inserting.
            oSBQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDate(System.DateTime.MinValue))
            ' sexo receives whatever literal FromString returns for Nothing.
            oSBQuery.Append(" , " & Database.Item("DBCentral").QueryLiteral.FromString(Nothing) & " ")
            oSBQuery.Append(", 1,0,0 ")
            oSBQuery.Append(sAuditInsertValues & ") ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertNombreApellidosPersonaArquitecto Is Nothing Then
                dbCmdInsertNombreApellidosPersonaArquitecto.Dispose()
                dbCmdInsertNombreApellidosPersonaArquitecto = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' Unlike dbCmdUpdatePersonaNombresApellidos, only the exception is logged here,
            ' without the entity id.
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Renumbers one id in any table and column. For example, with iIdEntidadActual -3 and
    ''' iIdEntidad 41520, every row holding -3 in sColumanId gets 41520. Each table that stores the
    ''' id needs its own call.
    ''' </summary>
    Public Function dbCmdUpdateIdEntidad(ByVal iIdEntidad As Integer, _
                                         ByVal iIdEntidadActual As Integer, _
                                         ByVal sTableName As String, _
                                         ByVal sColumanId As String) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New Text.StringBuilder(258)
            oStringBuilder.Append("UPDATE ")
            oStringBuilder.Append(sTableName)
            ' sTableName and sColumanId are written in raw. The same column name is used in SET
            ' and WHERE, so the command cannot move an id between two different columns.
            oStringBuilder.Append(" SET " & sColumanId & " = ")
            oStringBuilder.Append(iIdEntidad)
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE " & sColumanId & " = ")
            ' Both ids are plain integer concatenation. Running the command twice with the same
            ' pair changes nothing the second time, because no row holds the old value any more.
            oStringBuilder.Append(iIdEntidadActual)

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateIdEntidad Is Nothing Then
                dbCmdUpdateIdEntidad.Dispose()
                dbCmdUpdateIdEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Invoices are new while their id is negative. Reaching the expediente takes the economic
    ''' concept and its visado link, which is what applies the waiting-for-import filter.
    ''' </summary>
    Public Function dbCmdSelectMinutasNuevas() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(84)
            oStringBuilder.Append("SELECT minutas.id_minuta ")
            ' The brackets nest the first two joins so that the third join applies to their
            ' result. A concept without a conceptos_economicos_visado row drops out, and its
            ' minutas are never returned.
            oStringBuilder.Append("FROM ((minutas INNER JOIN conceptos_economicos ON minutas.id_Concepto = conceptos_economicos.id_concepto) ")
            oStringBuilder.Append(" INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_Concepto = conceptos_economicos_visado.id_concepto)")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON Actualizaciones_Expedientes.id_expediente = conceptos_economicos_visado.id_expediente")
            ' No DISTINCT is used, so a minuta is returned once per matching
            ' conceptos_economicos_visado row. A concept with two visado rows lists its minutas
            ' twice.
            oStringBuilder.Append(" WHERE minutas.id_minuta<0 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectMinutasNuevas Is Nothing Then
                dbCmdSelectMinutasNuevas.Dispose()
                dbCmdSelectMinutasNuevas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rule as dbCmdSelectMinutasNuevas, one level up: concepts with a temporary id in
    ''' expedientes not waiting for import.
    ''' </summary>
    Public Function dbCmdSelectconceptosEconomicosNuevos() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(84)
            oStringBuilder.Append("SELECT conceptos_economicos.id_concepto ")
            ' Inner joins drop concepts that have no visado row. No DISTINCT is used, so a concept
            ' appears once per visado row that passes the filter.
            oStringBuilder.Append("FROM (conceptos_economicos INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_Concepto = conceptos_economicos_visado.id_concepto)")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON Actualizaciones_Expedientes.id_expediente = conceptos_economicos_visado.id_expediente")
            oStringBuilder.Append(" WHERE conceptos_economicos.id_concepto<0 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectconceptosEconomicosNuevos Is Nothing Then
                dbCmdSelectconceptosEconomicosNuevos.Dispose()
                dbCmdSelectconceptosEconomicosNuevos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes every certificate with a negative id in one statement. Any reference in
    ''' instancias_firmas should already have been moved to the positive id by then.
    ''' </summary>
    Public Function dbCmdDeleteCertificadosNegativos() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try
            oStringBuilder = New Text.StringBuilder(82)
            ' The certificados.* form after DELETE names the table to delete from. Only rows with
            ' id_certificado below zero are removed, and positive certificates are untouched.
            oStringBuilder.Append("DELETE certificados.* ")
            oStringBuilder.Append("FROM certificados ")
            oStringBuilder.Append("WHERE id_certificado<0 ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdDeleteCertificadosNegativos Is Nothing Then
                dbCmdDeleteCertificadosNegativos.Dispose()
                dbCmdDeleteCertificadosNegativos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the entity row with that id from datos_entidades_entidades. Rows in other tables
    ''' keyed on the same id, such as personas or certificados, are not touched by this statement.
    ''' </summary>
    Public Function dbCmdDeleteEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
        Dim oSBQuery As System.Text.StringBuilder
        Try

            oSBQuery = New StringBuilder(139)
            oSBQuery.Append("DELETE ")
            oSBQuery.Append("FROM datos_entidades_entidades ")
            oSBQuery.Append("WHERE id_entidad = " & iIdEntidad & " ")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdDeleteEntidad Is Nothing Then
                dbCmdDeleteEntidad.Dispose()
                dbCmdDeleteEntidad = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The inner query gathers new expedientes (negative id) not waiting for import. The outer
    ''' query joins back to expedientes by id to add condconvenidas and observaciones, which are
    ''' read outside the DISTINCT.
    ''' </summary>
    Public Function dbCmdSelectExpedientesNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(1016)
            oSbQuery.Append("SELECT subquery.* , expedientes.condconvenidas , expedientes.observaciones ")
            oSbQuery.Append("FROM ( ")
            ' DISTINCT applies to the whole selected row, not only to the bracketed id. Two rows
            ' for the same expediente stay separate when their tarifa or tipologia differ.
            oSbQuery.Append("SELECT DISTINCT ( expedientes.id_expediente ) AS id_expediente , expedientes.expediente_codigo,expedientes.expediente_codigo_estudio ")
            oSbQuery.Append(", expedientes.id_clase_encargo , expedientes.id_trabajo , expedientes.id_estatus ")
            oSbQuery.Append(", expedientes.fecha_entrada , expedientes.fecha_cierre , expedientes.titulo ")
            oSbQuery.Append(", expedientes.id_tipo_encargante , expedientes.id_objeto_unico_avisable, expedientes.Id_Delegacion_Almacen, expedientes.Antecedente ")
            oSbQuery.Append(", expedientes.ultima_modificacion_fecha , expedientes.ultima_modificacion_usuario ")
            oSbQuery.Append(", expedientes_tarifas.id_tarifa , expedientes_tipologias.id_tipologia, " & _
                                " expedientes.id_delegacion_almacen, expedientes.antecedente ")
            ' Bracket nesting: expedientes joins Actualizaciones_Expedientes first, then tarifas,
            ' then tipologias, and each step applies to the previous result.
            oSbQuery.Append("FROM ( ( expedientes ")
            oSbQuery.Append("INNER JOIN  Actualizaciones_Expedientes ON expedientes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSbQuery.Append(") ")
            ' LEFT JOINs keep expedientes that have no tarifa or tipologia, with NULL in those
            ' columns. An expediente with several of either comes back once per combination.
            oSbQuery.Append("LEFT JOIN expedientes_tarifas ON expedientes.id_expediente = expedientes_tarifas.id_expediente ")
            oSbQuery.Append(") ")
            oSbQuery.Append("LEFT JOIN expedientes_tipologias ON expedientes.id_expediente = expedientes_tipologias.id_expediente ")
            ' Only expedientes with a temporary id and not waiting for import pass. An expediente
            ' without an Actualizaciones_Expedientes row is dropped by the first inner join.
            oSbQuery.Append("WHERE ( ( ( expedientes.id_expediente ) <0 ) AND ( ( Actualizaciones_Expedientes.Esperando_Importacion ")
            ' The subquery is closed and aliased here, then listed beside expedientes with a
            ' comma. The WHERE below turns that into a join on id_expediente, so each subquery row
            ' is matched to the expedientes rows with the same id.
            oSbQuery.Append(") = 0 ) ) ) subquery , expedientes ")
            oSbQuery.Append("WHERE subquery.id_expediente = expedientes.id_expediente ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectExpedientesNuevosEnviar Is Nothing Then
                dbCmdSelectExpedientesNuevosEnviar.Dispose()
                dbCmdSelectExpedientesNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' First part: new entities that are encargantes of a completely sent document.
    ''' </summary>
    Public Function dbCmdSelectEncargantesNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(2164)
            ' Both parts select the same six entity columns in the same order. UNION needs that to
            ' line up the two result sets.
            oSbQuery.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , datos_entidades_entidades.id_tipo_entidad ")
            oSbQuery.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")
            oSbQuery.Append(", datos_entidades_entidades.ultima_modificacion_fecha , datos_entidades_entidades.ultima_modificacion_usuario ")
            ' Nested joins chain expedientes to documentos, documentos to documentos_encargantes
            ' on expediente and document, and that to the entity whose id is the encargante id.
            oSbQuery.Append("FROM ( expedientes ")
            oSbQuery.Append("INNER JOIN ( documentos ")
            oSbQuery.Append("INNER JOIN ( documentos_encargantes ")
            oSbQuery.Append("INNER JOIN datos_entidades_entidades ON documentos_encargantes.id_encargante ")
            oSbQuery.Append("= datos_entidades_entidades.id_entidad ) ON ( documentos.id_documento ")
            oSbQuery.Append("= documentos_encargantes.id_documento ) AND ( documentos.id_expediente ")
            oSbQuery.Append("= documentos_encargantes.id_expediente ) ) ON expedientes.id_expediente ")
            oSbQuery.Append("= documentos.id_expediente ) ")
            oSbQuery.Append("INNER JOIN actualizaciones_expedientes ON expedientes.id_expediente = ")
            oSbQuery.Append("actualizaciones_expedientes.id_expediente ")
            ' An entity passes when its id is temporary, the document is fully sent, and its
            ' expediente is not waiting for import. An encargante seen only on unfinished
            ' documents is not returned on this run.
            oSbQuery.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) <0 ) AND ( ( ")
            oSbQuery.Append("DOCUMENTOS.ENVIOCOMPLETO ) = 1 ) AND ( ( actualizaciones_expedientes.esperando_importacion ")
            oSbQuery.Append(") = 0 ) ) ")

            oSbQuery.Append("UNION ")

            ' Second part: new entities that act as representantes of such encargantes. UNION
            ' drops rows found by both parts.
            oSbQuery.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , datos_entidades_entidades.id_tipo_entidad ")
            oSbQuery.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")
            oSbQuery.Append(", datos_entidades_entidades.ultima_modificacion_fecha , datos_entidades_entidades.ultima_modificacion_usuario ")
            ' Here the chain is read from the entity outward. encargantes_representantes links
            ' each encargante of a document to its representantes, and the entity returned is the
            ' representante, matched on id_representante.
            oSbQuery.Append("FROM datos_entidades_entidades ")
            oSbQuery.Append("INNER JOIN ( ( expedientes ")
            oSbQuery.Append("INNER JOIN actualizaciones_expedientes ON expedientes.id_expediente = ")
            oSbQuery.Append("actualizaciones_expedientes.id_expediente ) ")
            oSbQuery.Append("INNER JOIN ( documentos ")
            oSbQuery.Append("INNER JOIN ( encargantes_representantes ")
            ' The representante link has to match the encargante on all three keys. A
            ' representante recorded for one document therefore does not pull in another
            ' document's encargante.
            oSbQuery.Append("INNER JOIN documentos_encargantes ON ( encargantes_representantes.id_encargante ")
            oSbQuery.Append("= documentos_encargantes.id_encargante ) AND ( encargantes_representantes.id_documento ")
            oSbQuery.Append("= documentos_encargantes.id_documento ) AND ( encargantes_representantes.id_expediente ")
            oSbQuery.Append("= documentos_encargantes.id_expediente ) ) ON ( documentos.id_documento ")
            oSbQuery.Append("= documentos_encargantes.id_documento ) AND ( documentos.id_expediente ")
            oSbQuery.Append("= documentos_encargantes.id_expediente ) ) ON expedientes.id_expediente ")
            oSbQuery.Append("= documentos.id_expediente ) ON datos_entidades_entidades.id_entidad ")
            oSbQuery.Append("= encargantes_representantes.id_representante ")
            oSbQuery.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) <0 ) AND ( ( ")
            oSbQuery.Append("DOCUMENTOS.ENVIOCOMPLETO ) = 1 ) AND ( ( actualizaciones_expedientes.esperando_importacion ")
            oSbQuery.Append(") = 0 ) ) ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectEncargantesNuevosEnviar Is Nothing Then
                dbCmdSelectEncargantesNuevosEnviar.Dispose()
                dbCmdSelectEncargantesNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one OR term per id. For example, ids -1, -2 and -5 give (id_entidad = -1) OR
    ''' (id_entidad = -2) OR (id_entidad = -5). An empty list writes 1 = 0, so nothing is returned.
    ''' </summary>
    Public Function dbCmdSelectDatosEntidadesPersonas(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(552)
            oSbQuery.Append("SELECT datos_entidades_personas.id_entidad , datos_entidades_personas.nombre ")
            oSbQuery.Append(", datos_entidades_personas.apellido1 , datos_entidades_personas.apellido2 ")
            oSbQuery.Append(", datos_entidades_personas.fecha_nacimiento , datos_entidades_personas.sexo ")
            oSbQuery.Append(", datos_entidades_personas.esarquitecto , datos_entidades_personas.esencargante ")
            oSbQuery.Append(", datos_entidades_personas.esempleado , datos_entidades_personas.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_entidades_personas.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM datos_entidades_personas ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            ' Count is read on the ArrayList. Nothing in place of a list fails here and ends in
            ' LogSavedException.
            If oArrayIds.Count > 0 Then
                For iContador = 0 To oArrayIds.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    ' One bracketed comparison is written per item, in list order, and OR goes
                    ' only before the second and later terms.
                    oSbQuery.Append("(datos_entidades_personas.id_entidad = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIds(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If


            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosEntidadesPersonas Is Nothing Then
                dbCmdSelectDatosEntidadesPersonas.Dispose()
                dbCmdSelectDatosEntidadesPersonas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    ''' <summary>
    ''' The parameter is typed Object, so Count and Item are resolved at run time. Any object
    ''' exposing both works, and anything else fails, is logged, and is rethrown as
    ''' LogSavedException.
    ''' </summary>
    Public Function dbCmdSelectDatosEntidadesOrganismos(ByVal oArrayIds As Object) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(347)
            oSbQuery.Append("SELECT datos_entidades_organismos.id_entidad , datos_entidades_organismos.nombre ")
            oSbQuery.Append(", datos_entidades_organismos.id_tipo_organismo , datos_entidades_organismos.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_entidades_organismos.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM datos_entidades_organismos ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            ' Count here and Item below are late-bound calls, resolved only when the line runs.
            If oArrayIds.Count > 0 Then
                For iContador = 0 To oArrayIds.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(datos_entidades_organismos.id_entidad = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIds.Item(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If
            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosEntidadesOrganismos Is Nothing Then
                dbCmdSelectDatosEntidadesOrganismos.Dispose()
                dbCmdSelectDatosEntidadesOrganismos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    Public Function dbCmdSelectDatosEncargantes(ByVal oArrayIdsPersonas As ArrayList, _
                                                ByVal oArrayIdsOrganismos As ArrayList) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(552)
            ' All encargantes columns are returned. Personas and organismos ids are both looked up
            ' in the same column, id_encargante.
            oSbQuery.Append("SELECT encargantes.* ")
            oSbQuery.Append("FROM encargantes ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            ' Both lists feed one OR chain. For example, personas {-1, -2} and organismos {-7}
            ' give three terms. Only when both lists are empty is 1 = 0 written.
            If oArrayIdsPersonas.Count > 0 OrElse _
               oArrayIdsOrganismos.Count > 0 Then
                ' A loop over an empty list runs zero times. An empty personas list therefore adds
                ' nothing, and the organismos terms start the chain.
                For iContador = 0 To oArrayIdsPersonas.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(Encargantes.id_encargante = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIdsPersonas(iContador)) & ") ")
                Next

                ' The joining OR is needed only when both lists added terms. Otherwise the chain
                ' would start or end with a bare OR.
                If oArrayIdsPersonas.Count > 0 And oArrayIdsOrganismos.Count > 0 Then
                    oSbQuery.Append(" OR ")
                End If

                ' The counter restarts at 0 here, so the in-loop OR is skipped for the first
                ' organismo and the separator written above supplies it.
                For iContador = 0 To oArrayIdsOrganismos.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(Encargantes.id_encargante = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIdsOrganismos(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If


            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosEncargantes Is Nothing Then
                dbCmdSelectDatosEncargantes.Dispose()
                dbCmdSelectDatosEncargantes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    ''' <summary>
    ''' id_objeto_con_domicilio is matched against expediente ids here, so only addresses owned by
    ''' an expediente are returned. Only the address id has to be temporary; the expediente id may
    ''' already be positive.
    ''' </summary>
    Public Function dbCmdSelectDomiciliosExpedienteNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(607)
            ' The join makes id_expediente equal to id_objeto_con_domicilio, so both result
            ' columns hold the same value on every row.
            oSbQuery.Append("SELECT distinct expedientes.id_expediente , datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSbQuery.Append(", datos_objetos_domicilios.id_domicilio , datos_objetos_domicilios.id_tipo_domicilio ")
            oSbQuery.Append(", datos_objetos_domicilios.mandarfactura , datos_objetos_domicilios.fecha_inicial ")
            oSbQuery.Append(", datos_objetos_domicilios.fecha_final , datos_objetos_domicilios.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_objetos_domicilios.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM (datos_objetos_domicilios ")
            oSbQuery.Append("INNER JOIN expedientes ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            ' Expedientes without an Actualizaciones_Expedientes row are dropped, and the
            ' waiting-for-import filter applies through that row.
            oSbQuery.Append("= expedientes.id_expediente) INNER JOIN Actualizaciones_Expedientes ON Expedientes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSbQuery.Append(" WHERE (datos_objetos_domicilios.id_domicilio < 0) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")


            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDomiciliosExpedienteNuevosEnviar Is Nothing Then
                dbCmdSelectDomiciliosExpedienteNuevosEnviar.Dispose()
                dbCmdSelectDomiciliosExpedienteNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike dbCmdSelectDomiciliosExpedienteNuevosEnviar, here id_objeto_con_domicilio is matched
    ''' against encargante ids. The same column holds the owner id for different kinds of owner, and
    ''' only the join tells which kind.
    ''' </summary>
    Public Function dbCmdSelectDomiciliosEncarganteNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(607)
            ' An encargante on documents of several expedientes matches several
            ' documentos_encargantes rows. None of the selected columns come from the expediente,
            ' so DISTINCT folds those repeats into one row per address link. An address passes
            ' when at least one of the encargante's expedientes is not waiting for import.
            oSbQuery.Append("SELECT distinct documentos_encargantes.id_encargante , datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSbQuery.Append(", datos_objetos_domicilios.id_domicilio , datos_objetos_domicilios.id_tipo_domicilio ")
            oSbQuery.Append(", datos_objetos_domicilios.mandarfactura , datos_objetos_domicilios.fecha_inicial ")
            oSbQuery.Append(", datos_objetos_domicilios.fecha_final , datos_objetos_domicilios.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_objetos_domicilios.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM (datos_objetos_domicilios ")
            oSbQuery.Append("INNER JOIN documentos_encargantes ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            oSbQuery.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSbQuery.Append("WHERE ((datos_objetos_domicilios.id_domicilio)<0) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDomiciliosEncarganteNuevosEnviar Is Nothing Then
                dbCmdSelectDomiciliosEncarganteNuevosEnviar.Dispose()
                dbCmdSelectDomiciliosEncarganteNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same OR-chain pattern as dbCmdSelectDatosEntidadesPersonas, keyed on id_domicilio. An empty
    ''' list returns no rows.
    ''' </summary>
    Public Function dbCmdSelectDatosDomicilios(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(335)
            oSbQuery.Append("SELECT datos_domicilios.id_domicilio , datos_domicilios.calle , datos_domicilios.numero ")
            oSbQuery.Append(", datos_domicilios.piso , datos_domicilios.id_municipio , datos_domicilios.id_localidad ")
            oSbQuery.Append(", datos_domicilios.codigo_postal , datos_domicilios.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_domicilios.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM datos_domicilios ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            If oArrayIds.Count > 0 Then
                For iContador = 0 To oArrayIds.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(datos_domicilios.id_domicilio = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIds(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If
            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosDomicilios Is Nothing Then
                dbCmdSelectDatosDomicilios.Dispose()
                dbCmdSelectDatosDomicilios = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Selects the temporary phone links of encargante entities that are in force at the moment the
    ''' command is built.
    ''' </summary>
    Public Function dbCmdSelectTelefonosNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Dim dtNow As DateTime

        Try

            oSbQuery = New Text.StringBuilder(809)
            ' Now is read once so the start and end bounds below compare against the same instant.
            ' Only links in force at that moment are sent: started before now or with no start,
            ' and not ended yet or with no end.
            dtNow = Now
            oSbQuery.Append("SELECT distinct datos_entidades_entidades_telefonos.id_entidad , datos_entidades_entidades_telefonos.id_telefono ")
            oSbQuery.Append(", datos_entidades_entidades_telefonos.id_tipo_telefono , datos_entidades_entidades_telefonos.fecha_inicial ")
            oSbQuery.Append(", datos_entidades_entidades_telefonos.fecha_final , datos_entidades_entidades_telefonos.mandar_aviso ")
            oSbQuery.Append(", datos_entidades_entidades_telefonos.ultima_modificacion_fecha , datos_entidades_entidades_telefonos.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM (datos_entidades_entidades_telefonos ")
            ' Only phone links of entities that are encargantes of some document are reached. A
            ' link passes when any of the encargante's expedientes is not waiting for import, and
            ' DISTINCT folds the repeats from several documents.
            oSbQuery.Append("INNER JOIN documentos_encargantes ON datos_entidades_entidades_telefonos.id_entidad ")
            oSbQuery.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' Only the phone id has to be temporary; the entity id may already be final.
            oSbQuery.Append("WHERE ( ( ( datos_entidades_entidades_telefonos.id_telefono ) < 0 ) ")
            oSbQuery.Append("AND ( ( datos_entidades_entidades_telefonos.fecha_inicial ) IS NULL ")
            ' The bounds are strict. A link starting exactly at dtNow is left out, and so is one
            ' ending exactly at dtNow; a start one minute before dtNow with an end one minute
            ' after it passes.
            oSbQuery.Append("OR ( datos_entidades_entidades_telefonos.fecha_inicial ) < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNow) & " ) ")
            oSbQuery.Append("AND ( ( datos_entidades_entidades_telefonos.fecha_final ) IS NULL ")
            oSbQuery.Append("OR ( datos_entidades_entidades_telefonos.fecha_final ) > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNow) & " ) ")
            oSbQuery.Append(") AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")


            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)


        Catch ex As Exception
            If Not dbCmdSelectTelefonosNuevosEnviar Is Nothing Then
                dbCmdSelectTelefonosNuevosEnviar.Dispose()
                dbCmdSelectTelefonosNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same OR-chain pattern, keyed on id_telefono. An empty list returns no rows.
    ''' </summary>
    Public Function dbCmdSelectDatosTelefonos(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(343)
            ' Returns only the phone number and its audit columns. The link data, such as type and
            ' dates, is selected by dbCmdSelectTelefonosNuevosEnviar.
            oSbQuery.Append("SELECT datos_entidades_telefonos.id_telefono , datos_entidades_telefonos.telefono ")
            oSbQuery.Append(", datos_entidades_telefonos.ultima_modificacion_fecha , datos_entidades_telefonos.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM datos_entidades_telefonos ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            If oArrayIds.Count > 0 Then
                For iContador = 0 To oArrayIds.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(datos_entidades_telefonos.id_telefono = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIds(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If
            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosTelefonos Is Nothing Then
                dbCmdSelectDatosTelefonos.Dispose()
                dbCmdSelectDatosTelefonos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Selects the mail links in force at the moment the command is built, for entities that are
    ''' encargantes of some document.
    ''' </summary>
    Public Function dbCmdSelectMailsNuevosEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Dim dtNow As DateTime

        Try
            oSbQuery = New Text.StringBuilder(780)
            ' Read once so both date bounds use the same instant.
            dtNow = Now
            ' This has the same shape as the phone query, with id_mail in place of id_telefono.
            ' DISTINCT folds the repeats from an entity that is encargante on several documents.
            oSbQuery.Append("SELECT distinct datos_entidades_entidades_mail.id_entidad , datos_entidades_entidades_mail.id_mail ")
            oSbQuery.Append(", datos_entidades_entidades_mail.id_tipo_mail , datos_entidades_entidades_mail.fecha_inicial ")
            oSbQuery.Append(", datos_entidades_entidades_mail.fecha_final , datos_entidades_entidades_mail.mandar_aviso ")
            oSbQuery.Append(", datos_entidades_entidades_mail.ultima_modificacion_fecha , datos_entidades_entidades_mail.ultima_modificacion_usuario ")
            oSbQuery.Append("FROM (datos_entidades_entidades_mail ")
            oSbQuery.Append("INNER JOIN documentos_encargantes ON datos_entidades_entidades_mail.id_entidad ")
            oSbQuery.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' A mail link is picked when either the entity or the mail id is still temporary. The
            ' phone query above checks only the phone id.
            oSbQuery.Append("WHERE ( ( ( ( datos_entidades_entidades_mail.id_entidad ) < 0 ) OR ")
            oSbQuery.Append("( ( datos_entidades_entidades_mail.id_mail ) <0 ) ) AND ( ( datos_entidades_entidades_mail.fecha_inicial ")
            ' The bounds are strict, as in the phone query: a start equal to dtNow, or an end
            ' equal to dtNow, leaves the link out.
            oSbQuery.Append(") IS NULL OR ( datos_entidades_entidades_mail.fecha_inicial ) < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNow) & " ")
            oSbQuery.Append(" ) AND ( ( datos_entidades_entidades_mail.fecha_final ) IS NULL ")
            oSbQuery.Append("OR ( datos_entidades_entidades_mail.fecha_final ) > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNow) & " ) ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)


        Catch ex As Exception
            If Not dbCmdSelectMailsNuevosEnviar Is Nothing Then
                dbCmdSelectMailsNuevosEnviar.Dispose()
                dbCmdSelectMailsNuevosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same OR-chain pattern, keyed on id_mail. An empty list returns no rows.
    ''' </summary>
    Public Function dbCmdSelectDatosMails(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand


        Dim oSbQuery As Text.StringBuilder
        Try
            oSbQuery = New Text.StringBuilder(218)
            oSbQuery.Append("SELECT datos_entidades_mail.id_mail , datos_entidades_mail.mail , datos_entidades_mail.ultima_modificacion_fecha ")
            oSbQuery.Append(", datos_entidades_mail.ultima_modificacion_usuario , * ")
            oSbQuery.Append("FROM datos_entidades_mail ")
            oSbQuery.Append("WHERE ")
            Dim iContador As Integer

            If oArrayIds.Count > 0 Then
                For iContador = 0 To oArrayIds.Count - 1
                    If iContador > 0 Then
                        oSbQuery.Append(" OR ")
                    End If
                    oSbQuery.Append("(datos_entidades_mail.id_mail = " & Database.Item("DBCentral").QueryLiteral. _
                                    FromNumber(oArrayIds(iContador)) & ") ")
                Next
            Else
                oSbQuery.Append(" 1 = 0 ")
            End If
            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)
        Catch ex As Exception
            If Not dbCmdSelectDatosMails Is Nothing Then
                dbCmdSelectDatosMails.Dispose()
                dbCmdSelectDatosMails = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try


    End Function

    ''' <summary>
    ''' A document is listed when at least one of its files still has a temporary id and its sending
    ''' is complete. DISTINCT keeps one row per document however many files qualify.
    ''' </summary>
    Public Function dbCmdSelectDocumentosAEnviar() As IDbCommand

        Dim oSBQuery As StringBuilder
        Try

            oSBQuery = New System.Text.StringBuilder(457)
            ' Returns one row per document: expediente, document and title. Files with a final id
            ' do not make a document qualify, so a document whose files are all final is not
            ' listed.
            oSBQuery.Append("SELECT DISTINCT documentos.id_expediente , documentos.id_documento, documentos.titulo ")
            oSBQuery.Append("FROM ( ( documentos INNER JOIN Actualizaciones_Expedientes ON Documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            ' estructura_documental is matched on both the expediente and document keys, and its
            ' files are reached through id_estructura. A document with no structure, or with no
            ' files, is never listed.
            oSBQuery.Append("INNER JOIN estructura_documental ON ( documentos.id_expediente = estructura_documental.id_expediente ")
            oSBQuery.Append(") AND ( documentos.id_documento = estructura_documental.id_documento ")
            oSBQuery.Append(") ) ")
            oSBQuery.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            oSBQuery.Append("= estructura_documental_archivos.id_estructura ")
            oSBQuery.Append("WHERE ( ( ( estructura_documental_archivos.id_archivo ) <0 ) AND ( ( documentos.enviocompleto ) = 1 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 )")

            Return Database.Item("DBCentral").NewCommand(oSBQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDocumentosAEnviar Is Nothing Then
                dbCmdSelectDocumentosAEnviar.Dispose()
                dbCmdSelectDocumentosAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' DISTINCT keeps one row per workflow id even when several documents share it.
    ''' </summary>
    Public Function dbCmdSelectIdsWorkflowEnviar() As IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(130)
            oStringBuilder.Append("SELECT distinct documentos.id_objeto_unico_workflow ")
            oStringBuilder.Append("FROM documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' All three conditions are required: a temporary workflow id, EnvioCompleto = 1 and
            ' Esperando_Importacion = 0. A document with a null workflow id fails the < 0 test and
            ' is not returned.
            oStringBuilder.Append("WHERE ( ( ( documentos.id_objeto_unico_workflow ) < 0 ) and documentos.enviocompleto = 1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdsWorkflowEnviar Is Nothing Then
                dbCmdSelectIdsWorkflowEnviar.Dispose()
                dbCmdSelectIdsWorkflowEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdSelectIdsAvisosEnviar() As IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(130)
            ' No DISTINCT here, so a document's avisable id appears once per matching document
            ' row.
            oStringBuilder.Append("SELECT documentos.id_objeto_unico_avisable ")
            oStringBuilder.Append("FROM documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' The same three conditions as dbCmdSelectIdsWorkflowEnviar apply, here to
            ' id_objeto_unico_avisable. A null avisable id fails the < 0 test.
            oStringBuilder.Append("WHERE ( ( ( documentos.id_objeto_unico_avisable ) < 0 ) and documentos.enviocompleto = 1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdsAvisosEnviar Is Nothing Then
                dbCmdSelectIdsAvisosEnviar.Dispose()
                dbCmdSelectIdsAvisosEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Signatures whose signed element still has a temporary id, limited to files of completely
    ''' sent documents in expedientes not waiting for import.
    ''' </summary>
    Public Function dbCmdSelectinstanciasfirmas() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(97)
            ' Only the signature rows' own columns are returned; the join tables only decide which
            ' signatures qualify. DISTINCT folds the repeats when one file sits in several
            ' structures or one signed element is shared by several files.
            oStringBuilder.Append("SELECT distinct instancias_firmas.Id_Elemento_Firmado,instancias_firmas.Id_Certificado,instancias_firmas.Id_Orden, ")
            ' Only the first 3000 characters of each signature are returned; anything longer is
            ' cut at that length in the result set.
            oStringBuilder.Append(" LEFT(instancias_firmas.Firma,3000) as Firma,instancias_firmas.Ultima_Modificacion_Fecha,instancias_firmas.Ultima_Modificacion_Usuario ")
            oStringBuilder.Append("FROM ")
            ' The join chain goes from signature to file by signed element, file to structure
            ' link, link to structure, structure to document on both keys, and document to its
            ' Actualizaciones_Expedientes row.
            oStringBuilder.Append(" ((( (instancias_firmas INNER JOIN archivos ON instancias_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            oStringBuilder.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            oStringBuilder.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            oStringBuilder.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            oStringBuilder.Append("WHERE instancias_firmas.id_elemento_firmado<0 AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectinstanciasfirmas Is Nothing Then
                dbCmdSelectinstanciasfirmas.Dispose()
                dbCmdSelectinstanciasfirmas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdSelectIdsElementosFirmados() As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(130)
            ' Uses the same join chain and filters as dbCmdSelectinstanciasfirmas but starts from
            ' archivos. A temporary signed element is therefore listed even when it has no
            ' signature instance yet.
            oStringBuilder.Append("SELECT distinct archivos.id_elemento_firmado ")
            oStringBuilder.Append("FROM (((archivos INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            oStringBuilder.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            oStringBuilder.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            oStringBuilder.Append("WHERE ( ( ( archivos.id_elemento_firmado ) < 0 ) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdsElementosFirmados Is Nothing Then
                dbCmdSelectIdsElementosFirmados.Dispose()
                dbCmdSelectIdsElementosFirmados = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends only files that already exist centrally (positive id) and changed after the document's
    ''' last sync. A null last-sync date selects every such file. New files go through
    ''' dbCmdSelectFicherosAEnviar instead.
    ''' </summary>
    Public Function dbCmdSelectArchivosDocumentoFechaModificacion(ByVal sWhere As String) As IDbCommand


        Dim oStringBuilder As StringBuilder

        Try
            oStringBuilder = New Text.StringBuilder(425)
            oStringBuilder.Append("SELECT distinct   Id_Archivo, Ruta, Id_Estado_Informatico, Id_Tipo_Archivo, Id_Estatus_Verificado, Id_Entrada_Archivo, Id_Formato, Usuario_Validacion, Fecha_Validacion, Id_Elemento_Firmado, ULTIMA_MODIFICACION_FECHA, ULTIMA_MODIFICACION_USUARIO ")
            oStringBuilder.Append("FROM (((((archivos INNER JOIN estructura_documental_archivos ON archivos.id_archivo = estructura_documental_archivos.id_archivo)")
            oStringBuilder.Append("INNER JOIN estructura_documental ON estructura_documental_archivos.id_estructura = estructura_documental.id_estructura) ")
            oStringBuilder.Append("INNER JOIN documentos ON estructura_documental.id_expediente ")
            oStringBuilder.Append("= documentos.id_expediente AND estructura_documental.id_documento = documentos.id_documento) ")
            ' The documentos_colegiados join limits files to documents with at least one
            ' colegiado. It repeats each file once per colegiado, and DISTINCT folds those rows.
            oStringBuilder.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente ")
            oStringBuilder.Append("= dc.id_expediente AND documentos.id_documento = dc.id_documento) ")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente)  ")
            ' Actualizaciones_Documentos supplies the per-document last-sync date used below. A
            ' document with no row there is dropped by this inner join.
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_Documentos.id_expediente AND documentos.id_documento = Actualizaciones_Documentos.id_documento  ")

            ' sWhere is wrapped in brackets so an OR inside it cannot escape the AND filters that
            ' follow.
            oStringBuilder.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            oStringBuilder.Append(" AND ( archivos.ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion  OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null )")
            ' Temporary files are excluded, so no file is returned both here and by
            ' dbCmdSelectFicherosAEnviar.
            oStringBuilder.Append(" AND ( archivos.id_archivo > 0 )")
            oStringBuilder.Append(" ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectArchivosDocumentoFechaModificacion Is Nothing Then
                dbCmdSelectArchivosDocumentoFechaModificacion.Dispose()
                dbCmdSelectArchivosDocumentoFechaModificacion = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Each entry of oArrayDocs is a string "idExpediente,idDocumento". For example, "-12,3" adds
    ''' the condition id_expediente = -12 AND id_documento = 3.
    ''' </summary>
    Public Function dbCmdSelectFicherosAEnviar(ByVal oArrayDocs As ArrayList) As System.Data.IDbCommand


        Dim iStringBuilder As System.Text.StringBuilder
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim [iN] As Integer

        Try


            iStringBuilder = New System.Text.StringBuilder(684)

            ' Each row carries the file's expediente and structure, its archivos columns and the
            ' parent structure. No DISTINCT is used, so a file linked to two structures comes back
            ' twice.
            iStringBuilder.Append("SELECT  estructura_documental.id_expediente,estructura_documental_archivos.id_estructura, archivos.id_archivo , archivos.ruta , archivos.id_tipo_archivo , archivos.id_estado_informatico ")
            iStringBuilder.Append(", archivos.id_estatus_verificado , archivos.id_entrada_archivo , archivos.id_formato ")
            iStringBuilder.Append(", archivos.usuario_validacion , archivos.fecha_validacion , archivos.id_elemento_firmado, estructura_documental.id_estructura_padre ")
            iStringBuilder.Append("FROM ( estructura_documental ")
            iStringBuilder.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            iStringBuilder.Append("= estructura_documental_archivos.id_estructura ) ")
            iStringBuilder.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
            ' The outer bracket opened here, and the one opened next, are both closed by the final
            ' append. Every branch below writes a complete condition between them.
            iStringBuilder.Append("WHERE ( ( ( archivos.id_archivo ) < 0  ) AND ")

            iStringBuilder.Append(" ( ")
            ' The empty case still writes a condition, so the brackets opened above and closed at
            ' the end stay balanced and the query returns no rows.
            If oArrayDocs.Count = 0 Then
                iStringBuilder.Append(" ( 1 = 0 ) ")
            Else
                For [iN] = 0 To oArrayDocs.Count - 1
                    If [iN] > 0 Then
                        iStringBuilder.Append(" OR ")
                    End If

                    ' A value that is not numeric or has no comma makes CInt or the index fail.
                    ' That error is logged and turned into LogSavedException, and no command is
                    ' returned.
                    iIdExpediente = CInt(CStr(oArrayDocs([iN])).Split(",")(0))
                    iIdDocumento = CInt(CStr(oArrayDocs([iN])).Split(",")(1))

                    iStringBuilder.Append(" ( ")
                    ' The parsed integers are concatenated back as numbers, so only values that
                    ' got through CInt reach the SQL.
                    iStringBuilder.Append("( (estructura_documental.id_expediente ) = " & iIdExpediente & " )")
                    iStringBuilder.Append(" AND ")
                    iStringBuilder.Append("( ( estructura_documental.id_documento ) = " & iIdDocumento & " )")
                    iStringBuilder.Append(" ) ")
                Next
            End If

            iStringBuilder.Append(" ) ) ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectFicherosAEnviar Is Nothing Then
                dbCmdSelectFicherosAEnviar.Dispose()
                dbCmdSelectFicherosAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike dbCmdSelectFicherosAEnviar, only files that already have a positive id are selected.
    ''' Each row of dTableNuevasFirmas must have an id_archivo column, and its value is written into
    ''' the SQL as text.
    ''' </summary>
    Public Function dbCmdSelectFicherosAEnviarConNuevasFirmas(ByVal dTableNuevasFirmas As DataTable) As System.Data.IDbCommand


        Dim iStringBuilder As System.Text.StringBuilder
        Dim N As Integer
        Try

            iStringBuilder = New System.Text.StringBuilder(684)

            iStringBuilder.Append("SELECT  estructura_documental.id_expediente,estructura_documental_archivos.id_estructura, archivos.id_archivo , archivos.ruta , archivos.id_tipo_archivo , archivos.id_estado_informatico ")
            iStringBuilder.Append(", archivos.id_estatus_verificado , archivos.id_entrada_archivo , archivos.id_formato ")
            iStringBuilder.Append(", archivos.usuario_validacion , archivos.fecha_validacion , archivos.id_elemento_firmado, estructura_documental.id_estructura_padre ")
            iStringBuilder.Append("FROM ( estructura_documental ")
            iStringBuilder.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            iStringBuilder.Append("= estructura_documental_archivos.id_estructura ) ")
            iStringBuilder.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
            ' Uses the same columns and joins as dbCmdSelectFicherosAEnviar, with the sign test
            ' reversed.
            iStringBuilder.Append("WHERE ( ( ( archivos.id_archivo ) > 0  ) AND ")

            iStringBuilder.Append(" ( ")
            ' With no rows in the table, the brackets stay balanced and the query returns nothing.
            If dTableNuevasFirmas.Rows.Count = 0 Then
                iStringBuilder.Append(" ( 1 = 0 ) ")
            Else
                For N = 0 To dTableNuevasFirmas.Rows.Count - 1
                    If N > 0 Then
                        iStringBuilder.Append(" OR ")
                    End If

                    iStringBuilder.Append(" ( ")
                    ' Each id_archivo value is concatenated with &, so it is written in its string
                    ' form. A table with rows 812 and 815 gives two bracketed equality terms
                    ' joined by OR. A table without an id_archivo column raises an error, which is
                    ' logged and rethrown.
                    iStringBuilder.Append("( (archivos.id_archivo ) = " & dTableNuevasFirmas.Rows(N)("id_archivo") & " )")
                    iStringBuilder.Append(" ) ")
                Next
            End If

            iStringBuilder.Append(" ) ) ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectFicherosAEnviarConNuevasFirmas Is Nothing Then
                dbCmdSelectFicherosAEnviarConNuevasFirmas.Dispose()
                dbCmdSelectFicherosAEnviarConNuevasFirmas = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Phases hang from a parent structure through
    ''' tp_fases_estructura_documental.id_estructura_padre. Only phases that still have a temporary
    ''' id are returned, and only for the listed documents.
    ''' </summary>
    Public Function dbCmdSelectTpfasesAEnviar(ByVal oArrayDocs As ArrayList) As System.Data.IDbCommand


        Dim iStringBuilder As System.Text.StringBuilder
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim [iN] As Integer

        Try


            iStringBuilder = New System.Text.StringBuilder(684)

            ' DISTINCT on tp_Fases.* folds a phase linked to several structures of the listed
            ' documents into a single row.
            iStringBuilder.Append("SELECT  distinct tp_Fases.* ")
            iStringBuilder.Append("FROM ( estructura_documental ")
            iStringBuilder.Append("INNER JOIN tp_fases_estructura_documental ON estructura_documental.id_estructura ")
            ' Phases are reached from a structure of the document through the link table's
            ' id_estructura_padre. Phases hung under structures of other documents are therefore
            ' not returned.
            iStringBuilder.Append("= tp_fases_estructura_documental.id_estructura_padre ) ")
            iStringBuilder.Append("INNER JOIN tp_fases ON tp_fases_estructura_documental.id_fase = tp_fases.id_fase ")
            iStringBuilder.Append("WHERE ( ( ( tp_fases.id_fase ) < 0 )  AND ")

            iStringBuilder.Append(" ( ")
            If oArrayDocs.Count = 0 Then
                iStringBuilder.Append(" ( 1 = 0 ) ")
            Else
                For [iN] = 0 To oArrayDocs.Count - 1
                    If [iN] > 0 Then
                        iStringBuilder.Append(" OR ")
                    End If

                    ' Parses the same "idExpediente,idDocumento" form as
                    ' dbCmdSelectFicherosAEnviar. A malformed entry ends in LogSavedException.
                    iIdExpediente = CInt(CStr(oArrayDocs([iN])).Split(",")(0))
                    iIdDocumento = CInt(CStr(oArrayDocs([iN])).Split(",")(1))

                    iStringBuilder.Append(" ( ")
                    iStringBuilder.Append("( (estructura_documental.id_expediente ) = " & iIdExpediente & " )")
                    iStringBuilder.Append(" AND ")
                    iStringBuilder.Append("( ( estructura_documental.id_documento ) = " & iIdDocumento & " )")
                    iStringBuilder.Append(" ) ")
                Next
            End If

            iStringBuilder.Append(" ) ) ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTpfasesAEnviar Is Nothing Then
                dbCmdSelectTpfasesAEnviar.Dispose()
                dbCmdSelectTpfasesAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same joins and filter as dbCmdSelectTpfasesAEnviar, but it returns the link rows between
    ''' phases and structures instead of the phases. The two lists are built from the same document
    ''' pairs.
    ''' </summary>
    Public Function dbCmdSelectTpfasesEstructuraDocumentalAEnviar(ByVal oArrayDocs As ArrayList) As System.Data.IDbCommand


        Dim iStringBuilder As System.Text.StringBuilder
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim [iN] As Integer

        Try


            iStringBuilder = New System.Text.StringBuilder(684)

            ' Only the link table's columns come back. The tp_fases join only keeps the links
            ' whose phase id is temporary.
            iStringBuilder.Append("SELECT  distinct tp_Fases_Estructura_Documental.* ")
            iStringBuilder.Append("FROM ( estructura_documental ")
            iStringBuilder.Append("INNER JOIN tp_fases_estructura_documental ON estructura_documental.id_estructura ")
            iStringBuilder.Append("= tp_fases_estructura_documental.id_estructura_padre ) ")
            iStringBuilder.Append("INNER JOIN tp_fases ON tp_fases_estructura_documental.id_fase = tp_fases.id_fase ")
            iStringBuilder.Append("WHERE ( ( ( tp_fases.id_fase ) < 0 )  AND ")

            iStringBuilder.Append(" ( ")
            If oArrayDocs.Count = 0 Then
                iStringBuilder.Append(" ( 1 = 0 ) ")
            Else
                For [iN] = 0 To oArrayDocs.Count - 1
                    If [iN] > 0 Then
                        iStringBuilder.Append(" OR ")
                    End If

                    iIdExpediente = CInt(CStr(oArrayDocs([iN])).Split(",")(0))
                    iIdDocumento = CInt(CStr(oArrayDocs([iN])).Split(",")(1))

                    iStringBuilder.Append(" ( ")
                    iStringBuilder.Append("( (estructura_documental.id_expediente ) = " & iIdExpediente & " )")
                    iStringBuilder.Append(" AND ")
                    iStringBuilder.Append("( ( estructura_documental.id_documento ) = " & iIdDocumento & " )")
                    iStringBuilder.Append(" ) ")
                Next
            End If

            iStringBuilder.Append(" ) ) ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTpfasesEstructuraDocumentalAEnviar Is Nothing Then
                dbCmdSelectTpfasesEstructuraDocumentalAEnviar.Dispose()
                dbCmdSelectTpfasesEstructuraDocumentalAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Renumbers a file from its temporary id to the final one. Run
    ''' dbCmdUpdateIdArchivoEnEstructura with the same pair as well, or the structure links keep the
    ''' old id and the file drops out of every join through estructura_documental_archivos.
    ''' </summary>
    Public Function dbCmdUpdateIdArchivo(ByVal iIdArchivoAntiguo As Integer, _
                                         ByVal iIdArchivoNuevo As Integer) As System.Data.IDbCommand

        Dim iStringBuilder As System.Text.StringBuilder
        Try

            iStringBuilder = New Text.StringBuilder(210)
            ' Worked example: old id -21 and new id 3045 give an update that sets id_archivo to
            ' 3045 where it is -21. Both ids pass through FromNumber.
            iStringBuilder.Append("UPDATE archivos SET id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoNuevo) & " ")
            iStringBuilder.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAntiguo) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateIdArchivo Is Nothing Then
                dbCmdUpdateIdArchivo.Dispose()
                dbCmdUpdateIdArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of dbCmdUpdateIdArchivo for the link table. Both must receive the same old and
    ''' new id.
    ''' </summary>
    Public Function dbCmdUpdateIdArchivoEnEstructura(ByVal iIdArchivoAntiguo As Integer, _
                                                     ByVal iIdArchivoNuevo As Integer) As System.Data.IDbCommand

        Dim iStringBuilder As System.Text.StringBuilder

        Try

            iStringBuilder = New Text.StringBuilder(232)
            ' Every structure link holding the old id moves to the new one, so a file present in
            ' two structures keeps both links.
            iStringBuilder.Append("UPDATE estructura_documental_archivos SET id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoNuevo) & " ")
            iStringBuilder.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAntiguo) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateIdArchivoEnEstructura Is Nothing Then
                dbCmdUpdateIdArchivoEnEstructura.Dispose()
                dbCmdUpdateIdArchivoEnEstructura = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Structures with a temporary id on completely sent documents in expedientes not waiting for
    ''' import.
    ''' </summary>
    Public Function dbCmdSelectEstructurasDocumentalesAEnviar() As IDbCommand
        Dim iStringBuilder As System.Text.StringBuilder
        Try

            iStringBuilder = New System.Text.StringBuilder(479)
            ' Returns each structure with its expediente, document, parent, documentation, type,
            ' completion flag, title and dates.
            iStringBuilder.Append("SELECT distinct estructura_documental.id_estructura , estructura_documental.id_expediente ")
            iStringBuilder.Append(", estructura_documental.id_documento , estructura_documental.id_estructura_padre ")
            iStringBuilder.Append(", estructura_documental.id_documentacion , estructura_documental.id_tipo_estructura ")
            iStringBuilder.Append(", estructura_documental.envio_completo , estructura_documental.titulo ")
            iStringBuilder.Append(", estructura_documental.fecha_inicial , estructura_documental.fecha_final ")
            ' Structures are matched to documents on both keys. A structure whose document is not
            ' fully sent, or whose expediente is waiting for import, is not returned on this run.
            iStringBuilder.Append("FROM (estructura_documental INNER JOIN documentos ON estructura_documental.id_expediente = documentos.id_expediente ")
            iStringBuilder.Append(" AND estructura_documental.id_documento = documentos.id_documento ) ")
            iStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            iStringBuilder.Append("WHERE ( ( ( estructura_documental.id_estructura ) <0 ) AND documentos.enviocompleto=1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            ' On negative ids, DESC returns -1 first, then -2, then -3, so the structure closest
            ' to zero comes first.
            iStringBuilder.Append(" ORDER BY Estructura_Documental.Id_Estructura DESC ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectEstructurasDocumentalesAEnviar Is Nothing Then
                dbCmdSelectEstructurasDocumentalesAEnviar.Dispose()
                dbCmdSelectEstructurasDocumentalesAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdSelectCodigoExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim iStringBuilder As StringBuilder

        Try

            iStringBuilder = New System.Text.StringBuilder(218)
            iStringBuilder.Append("SELECT Expediente_Codigo ")
            iStringBuilder.Append("FROM Expedientes ")
            ' Returns Expediente_Codigo for one expediente, and zero rows when no expediente has
            ' that id.
            iStringBuilder.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectCodigoExpediente Is Nothing Then
                dbCmdSelectCodigoExpediente.Dispose()
                dbCmdSelectCodigoExpediente = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try

    End Function

    Public Function dbCmdSelectTodosCodigosExpediente() As IDbCommand
        Dim iStringBuilder As StringBuilder

        Try

            iStringBuilder = New System.Text.StringBuilder(218)
            ' Returns the code and id of every expediente, with no filter and no ordering.
            iStringBuilder.Append("SELECT Expediente_Codigo,id_Expediente ")
            iStringBuilder.Append("FROM Expedientes ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectTodosCodigosExpediente Is Nothing Then
                dbCmdSelectTodosCodigosExpediente.Dispose()
                dbCmdSelectTodosCodigosExpediente = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try

    End Function

    Public Function dbCmdSelectIdArchivos(ByVal sCodExpediente As String) As IDbCommand
        Dim iStringBuilder As StringBuilder

        Try

            iStringBuilder = New System.Text.StringBuilder(218)
            ' Returns the ids of every file whose Ruta starts with the given code plus a
            ' backslash. The code passes through FromStringWithWildcards, so the caller gives the
            ' plain code.
            iStringBuilder.Append("SELECT Id_Archivo ")
            iStringBuilder.Append("FROM Archivos ")
            ' Matches every path that starts with the expediente code followed by a backslash. For
            ' example, code ABC matches ABC\planos\a.pdf but not ABCD\a.pdf, because the backslash
            ' is part of the prefix.
            iStringBuilder.Append("WHERE Ruta LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.None, sCodExpediente & "\", Generic.Databases.QueryLiteral.WildCard.After) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmdSelectIdArchivos Is Nothing Then
                dbCmdSelectIdArchivos.Dispose()
                dbCmdSelectIdArchivos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdUpdateRutaArchivo(ByVal iIdArchivo As Integer, _
                                           ByVal sNuevaRuta As String) As IDbCommand
        Dim iStringBuilder As StringBuilder

        Try
            iStringBuilder = New System.Text.StringBuilder(218)
            iStringBuilder.Append("UPDATE Archivos ")
            ' The new path goes through FromString and the file id through FromNumber. Only rows
            ' with exactly that id get the new path.
            iStringBuilder.Append("SET Ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sNuevaRuta) & " ")
            iStringBuilder.Append("WHERE Id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateRutaArchivo Is Nothing Then
                dbCmdUpdateRutaArchivo.Dispose()
                dbCmdUpdateRutaArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    Public Function dbCmdSelectRutaFromIdArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim iStringBuilder As StringBuilder

        Try

            iStringBuilder = New System.Text.StringBuilder(218)
            iStringBuilder.Append("SELECT Ruta ")
            iStringBuilder.Append("FROM Archivos ")
            ' Returns the Ruta of one file, and zero rows when no archivos row has that id.
            iStringBuilder.Append("WHERE Id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectRutaFromIdArchivo Is Nothing Then
                dbCmdSelectRutaFromIdArchivo.Dispose()
                dbCmdSelectRutaFromIdArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Surfaces to be rated that still have a temporary id, limited to completely sent documents in
    ''' expedientes not waiting for import.
    ''' </summary>
    Public Function dbCmdSelectSuperficiesBaremarAEnviar() As IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Try

            oStringBuilder = New System.Text.StringBuilder(753)
            ' Surfaces are joined to their document on both expediente and document ids, so each
            ' surface is checked against its own document's EnvioCompleto.
            oStringBuilder.Append("SELECT DISTINCT documentos_superficies_baremar.id_superficie , documentos_superficies_baremar.id_expediente ")
            oStringBuilder.Append(", documentos_superficies_baremar.id_documento , documentos_superficies_baremar.id_fase ")
            oStringBuilder.Append(", documentos_superficies_baremar.numero_plantas , documentos_superficies_baremar.planta ")
            oStringBuilder.Append(", documentos_superficies_baremar.id_tipo_planta , documentos_superficies_baremar.superficie ")
            oStringBuilder.Append(", documentos_superficies_baremar.cu , documentos_superficies_baremar.ct ")
            oStringBuilder.Append(", documentos_superficies_baremar.id_coeficiente_uso_cu , documentos_superficies_baremar.id_coeficiente_uso_ct ")
            oStringBuilder.Append(", documentos_superficies_baremar.doc_ord , documentos_superficies_baremar.superficie_asignada_estr ")
            oStringBuilder.Append("FROM (documentos_superficies_baremar INNER JOIN documentos ON documentos_superficies_baremar.id_documento = documentos.id_documento")
            oStringBuilder.Append(" AND documentos_superficies_baremar.id_expediente = documentos.id_expediente) ")
            oStringBuilder.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            oStringBuilder.Append("WHERE ( ( ( documentos_superficies_baremar.id_superficie ) <0 ) AND documentos.enviocompleto = 1 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            ' The statement ends with a semicolon, which is passed to NewCommand as part of the
            ' text.
            oStringBuilder.Append("; ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectSuperficiesBaremarAEnviar Is Nothing Then
                dbCmdSelectSuperficiesBaremarAEnviar.Dispose()
                dbCmdSelectSuperficiesBaremarAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expediente surfaces with a temporary id. Unlike the document surfaces, no EnvioCompleto
    ''' filter applies because no document is joined.
    ''' </summary>
    Public Function dbCmdSelectSuperficiesExpedientesAEnviar() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try

            oSbQuery = New Text.StringBuilder(713)
            ' No DISTINCT and a single join are used, so each passing expedientes_superficies row
            ' appears once for each Actualizaciones_Expedientes row of its expediente.
            oSbQuery.Append("SELECT expedientes_superficies.id_expediente , expedientes_superficies.id_superficie ")
            oSbQuery.Append(", expedientes_superficies.id_historico , expedientes_superficies.id_tipo_superficie ")
            oSbQuery.Append(", expedientes_superficies.id_estructura , expedientes_superficies.id_fase ")
            oSbQuery.Append(", expedientes_superficies.numero_plantas , expedientes_superficies.id_tipo_planta ")
            oSbQuery.Append(", expedientes_superficies.planta , expedientes_superficies.id_coeficiente_uso_ct ")
            oSbQuery.Append(", expedientes_superficies.superficie , expedientes_superficies.id_coeficiente_uso_cu ")
            oSbQuery.Append(", expedientes_superficies.cu , expedientes_superficies.ct , expedientes_superficies.id_agrupacion ")
            oSbQuery.Append(", expedientes_superficies.doc_ord ")
            oSbQuery.Append("FROM expedientes_superficies ")

            oSbQuery.Append("INNER JOIN  Actualizaciones_Expedientes ON expedientes_superficies.id_expediente = Actualizaciones_Expedientes.id_expediente ")

            ' Only the surface id has to be temporary; the expediente id may already be final.
            oSbQuery.Append("WHERE ( ( ( expedientes_superficies.id_superficie ) <0 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ; ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectSuperficiesExpedientesAEnviar Is Nothing Then
                dbCmdSelectSuperficiesExpedientesAEnviar.Dispose()
                dbCmdSelectSuperficiesExpedientesAEnviar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only certificates valid at this moment qualify: fecha_inicio_validez on or before now and
    ''' fecha_fin_validez on or after now. Now is read separately for each bound.
    ''' </summary>
    Public Function dbCmdCheckNumerosColegiado() As System.Data.IDbCommand


        Dim oSBCommand As System.Text.StringBuilder
        Try

            oSBCommand = New System.Text.StringBuilder(187)
            ' No DISTINCT is used, so each authorised row is paired with every currently valid
            ' certificate of its entity. An entity with two valid certificates yields two rows per
            ' colegiado.
            oSBCommand.Append("SELECT arq_autorizados.id_colegiado , certificados.numero_serie, firma_instalacion ")
            oSBCommand.Append("FROM arq_autorizados ")
            oSBCommand.Append("INNER JOIN certificados ON arq_autorizados.id_entidad = certificados.id_entidad ")
            ' Both bounds include equality (<= and >=), unlike the strict comparisons in the phone
            ' and mail queries.
            oSBCommand.Append(" where ( fecha_inicio_validez <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ") ")
            oSBCommand.Append(" AND ( fecha_fin_validez >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " )")

            Return Database.Item("DBCentral").NewCommand(oSBCommand.ToString)

        Catch ex As Exception
            If Not dbCmdCheckNumerosColegiado Is Nothing Then
                dbCmdCheckNumerosColegiado.Dispose()
                dbCmdCheckNumerosColegiado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSBCommand = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per study code, expediente and document, with the lowest colegiado id linked
    ''' to that document. The document's modification date is compared against the expediente-level
    ''' last sync, and a null date selects the document.
    ''' </summary>
    Public Function dbCmdSelectExpedientesASincronizar() As IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder

        Try

            oStringBuilder = New System.Text.StringBuilder()

            ' GROUP BY collapses the colegiado rows of a document into one, and Min picks the
            ' lowest colegiado id. For example, a document linked to colegiados 9 and 14 gives one
            ' row with Id_Colegiado 9.
            oStringBuilder.Append("SELECT Expedientes.Expediente_Codigo_Estudio, ")
            oStringBuilder.Append("Min(Documentos_Colegiados.Id_Colegiado) AS Id_Colegiado, ")
            oStringBuilder.Append("Actualizaciones_Expedientes.Id_Expediente, ")
            oStringBuilder.Append("Documentos.Id_Documento ")
            oStringBuilder.Append("FROM (")
            oStringBuilder.Append("(Expedientes INNER JOIN Documentos ON ")
            oStringBuilder.Append("Expedientes.Id_Expediente = Documentos.Id_Expediente)")
            oStringBuilder.Append("INNER JOIN Actualizaciones_Expedientes ON ")
            ' Actualizaciones_Expedientes is matched to both Documentos and Expedientes on the
            ' same id. Documentos is already joined to Expedientes on that id, so the two
            ' conditions select the same row.
            oStringBuilder.Append("(Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) ")
            oStringBuilder.Append("AND (Expedientes.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente)) ")
            oStringBuilder.Append("INNER JOIN Documentos_Colegiados ON ")
            oStringBuilder.Append("(Expedientes.Id_Expediente = Documentos_Colegiados.Id_Expediente) ")
            oStringBuilder.Append("AND (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) ")
            oStringBuilder.Append("AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente) ")

            oStringBuilder.Append("WHERE (Documentos.EnvioCompleto = 1) ")
            oStringBuilder.Append("AND (Actualizaciones_Expedientes.Esperando_Importacion = 0) ")
            ' A fully sent document not waiting for import qualifies only when it was modified
            ' after its expediente's last sync, or when that date is null. Stamping through
            ' dbCmdUpdateFechaUltimaModificacionExpedientes moves this threshold.
            oStringBuilder.Append("AND ((Documentos.Ultima_Modificacion_Fecha > Actualizaciones_Expedientes.Fecha_Ultima_Actualizacion) ")
            oStringBuilder.Append(" OR (Actualizaciones_Expedientes.Fecha_Ultima_Actualizacion is null)) ")
            oStringBuilder.Append("GROUP BY Expedientes.Expediente_Codigo_Estudio, Actualizaciones_Expedientes.Id_Expediente, Documentos.Id_Documento ")

            Return Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdSelectExpedientesASincronizar Is Nothing Then
                dbCmdSelectExpedientesASincronizar.Dispose()
                dbCmdSelectExpedientesASincronizar = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The opposite of dbCmdSelectinstanciasfirmas: it finds signatures with a temporary element on
    ''' documents whose sending is still open (EnvioCompleto = 0).
    ''' </summary>
    Public Function dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto() As System.Data.IDbCommand
        Dim oSbQuery As Text.StringBuilder
        Try


            oSbQuery = New Text.StringBuilder(577)



            ' No DISTINCT is used, so a signature row repeats once for each file and structure it
            ' is reached through.
            oSbQuery.Append(" SELECT instancias_firmas.Id_Elemento_Firmado, instancias_firmas.Id_Certificado ")
            oSbQuery.Append(" FROM Documentos INNER JOIN ")
            oSbQuery.Append(" (Estructura_Documental INNER JOIN ")
            oSbQuery.Append(" ((Archivos INNER JOIN instancias_firmas ON Archivos.Id_Elemento_Firmado = instancias_firmas.Id_Elemento_Firmado) ")
            oSbQuery.Append(" INNER JOIN Estructura_Documental_Archivos ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ")
            oSbQuery.Append("  ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            oSbQuery.Append("  ON (Documentos.Id_Documento = Estructura_Documental.Id_Documento) ")
            oSbQuery.Append("  AND (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")
            ' There is no Actualizaciones_Expedientes join, so expedientes waiting for import are
            ' included. Only the temporary element and EnvioCompleto = 0 filter the rows.
            oSbQuery.Append("  WHERE (((instancias_firmas.Id_Elemento_Firmado)<0)) and documentos.enviocompleto=0 ")

            Return Database.Item("DBCentral").NewCommand(oSbQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto Is Nothing Then
                dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto.Dispose()
                dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears the link from every file pointing at that signed element. Rows in instancias_firmas
    ''' are not touched by this command.
    ''' </summary>
    Public Function dbCmdUpdateNullElementoFirmadoEnArchivo(ByVal iIdElementoFirmado As Integer) As System.Data.IDbCommand

        Dim iStringBuilder As System.Text.StringBuilder
        Try

            iStringBuilder = New Text.StringBuilder(210)
            ' Files whose id_elemento_firmado is null fall outside every join on that column, such
            ' as those in dbCmdSelectinstanciasfirmas and dbCmdSelectIdsElementosFirmados. For
            ' example, with -40 every file pointing at -40 loses its link.
            iStringBuilder.Append("UPDATE archivos SET id_elemento_firmado = null ")
            iStringBuilder.Append("WHERE id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")

            Return Database.Item("DBCentral").NewCommand(iStringBuilder.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateNullElementoFirmadoEnArchivo Is Nothing Then
                dbCmdUpdateNullElementoFirmadoEnArchivo.Dispose()
                dbCmdUpdateNullElementoFirmadoEnArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            iStringBuilder = Nothing
        End Try
    End Function

#End Region

End Module
