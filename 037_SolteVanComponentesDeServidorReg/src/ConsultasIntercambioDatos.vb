' Builds read-only SELECT commands against the database registered under the key DBCentral, with
' one shared function per table or join, each keyed by integer ids of expedientes, documents,
' entities, surfaces, files or signed elements. Every function takes the same path: it assembles
' SQL text in a StringBuilder, embeds the ids either through QueryLiteral.FromNumber or by plain
' string concatenation, and passes the text to NewCommand. None of the functions executes the
' command or keeps state between calls, and each returned IDbCommand belongs to the caller, who
' runs it and disposes it. A failure while building is written to the log through
' LogServer.SaveErrorInLogFile and reaches the caller as a new LogSavedException.
Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' The class has no fields and every member is Shared, so callers reach the builders through the
''' class name. Public members can be called from other assemblies, while Friend members are limited
''' to this assembly.
''' </summary>
Public Class ConsultasIntercambioDatos

  ''' <summary>
  ''' Selects every column of the certificados rows whose id_entidad equals the argument. An entity
  ''' with several certificates gives several rows when the caller executes the command, and an
  ''' entity with none gives an empty result.
  ''' </summary>
  Public Shared Function dbCmdSelectCertificadoDeEntidad(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      ' The number is only the builder's starting capacity. Text longer than that makes the
      ' builder grow, so editing the query never requires changing this value for correctness.
      sbSQL = New StringBuilder(149)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM certificados ")
      ' The id is formatted by the DBCentral QueryLiteral.FromNumber call and not by VB's own
      ' Integer-to-String conversion. The WHERE clause takes the shape "( id_entidad = <literal>
      ' )", and the closing parenthesis comes from the next Append.
      sbSQL.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      ' Closes the parenthesis opened by the previous fragment. The two fragments must stay
      ' paired, or the command text becomes unbalanced.
      sbSQL.Append(") ")
      ' Only wraps the finished text in a command object. Nothing in this function runs it, and
      ' because the command is returned instead of disposed, disposing it is the caller's job.
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      ' Disposes and clears the command if it had already been created when the failure happened,
      ' so a half-finished command is not left referenced. When NewCommand itself throws,
      ' dbCmdSelect is still Nothing and this line does nothing.
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      ' The original exception is kept only in the log. The LogSavedException thrown next is
      ' created without arguments and carries no reference to it, so the details must be read from
      ' the log file.
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      ' Runs on both the success path and the failure path. It only drops the builder reference
      ' and does not touch the returned command.
      sbSQL = Nothing
    End Try

    ' Reached only when no exception occurred, because the Catch block always throws. The value
    ' returned is whatever NewCommand produced.
    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects the full expedientes row for one expediente. The id is appended with VB's &amp;
  ''' operator, which turns the Integer into decimal text; iIdExpediente = 42 gives "SELECT * FROM
  ''' expedientes WHERE id_expediente = 42 ".
  ''' </summary>
  Friend Shared Function dbCmdSelectExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(132)
      ' Each fragment ends in a space so that the next Append starts a new SQL token. Without that
      ' space, keywords and values would run together, as in "expedientesWHERE".
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_objetos_domicilios rows whose id_objeto_con_domicilio equals the expediente id.
  ''' That is the only filter, so any row in that table carrying the same number in that column is
  ''' returned.
  ''' </summary>
  Friend Shared Function dbCmdSelectDomiciliosExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(145)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_objetos_domicilios ")
      sbSQL.Append("WHERE id_objeto_con_domicilio = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads one row of datos_domicilios by id_domicilio. dbCmdSelectDomiciliosExpediente filters a
  ''' different table, datos_objetos_domicilios, by its owner column instead.
  ''' </summary>
  Friend Shared Function dbCmdSelectDomicilio(ByVal iIdDomicilio As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(133)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_domicilios ")
      sbSQL.Append("WHERE id_domicilio = " & iIdDomicilio & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Has the same shape as dbCmdSelectExpediente but reads expedientes_atributos. An expediente can
  ''' match any number of attribute rows, including none.
  ''' </summary>
  Friend Shared Function dbCmdSelectAtributosExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(140)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes_atributos ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects all expedientes_tarifas rows of one expediente with a single equality on
  ''' id_expediente, with the id concatenated as decimal text.
  ''' </summary>
  Friend Shared Function dbCmdSelectTarifasExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(138)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes_tarifas ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects all expedientes_tipologias rows of one expediente, using the same concatenated filter
  ''' as the other expediente queries.
  ''' </summary>
  Friend Shared Function dbCmdSelectTipologiasExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(141)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes_tipologias ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Unlike most neighbouring expediente queries, this one formats the id through
  ''' QueryLiteral.FromNumber and wraps the condition in parentheses. The filter is still a single
  ''' equality on id_expediente in expedientes_superficies.
  ''' </summary>
  Friend Shared Function dbCmdSelectSuperficiesExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(166)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes_superficies ")
      ' The opening parenthesis here is closed by the ") " fragment that follows. Both must be
      ' kept together when the condition is edited.
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads every libro_ordenes row of the expediente. No ORDER BY is given, so the row order
  ''' depends on the database.
  ''' </summary>
  Friend Shared Function dbCmdSelectLibroOrdenes(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(132)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM libro_ordenes ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads every libro_incidencias row of the expediente. As with libro_ordenes, no ordering is
  ''' requested.
  ''' </summary>
  Friend Shared Function dbCmdSelectLibroIncidencias(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(136)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM libro_incidencias ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects the carpetas rows belonging to one expediente through a plain equality on
  ''' id_expediente.
  ''' </summary>
  Friend Shared Function dbCmdSelectCarpetasExpediente(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(127)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM carpetas ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_entidades_entidades by id_entidad. dbCmdSelectDatosEntidad further down builds
  ''' exactly the same SQL text and differs only in the builder's starting capacity.
  ''' </summary>
  Friend Shared Function dbCmdSelectEntidades(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(138)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_entidades ")
      sbSQL.Append("WHERE id_entidad = " & iIdEntidad & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_entidades_organismos by id_entidad with a concatenated id.
  ''' dbCmdSelectDatosOrganismo reads the same table and column but formats the id through
  ''' QueryLiteral.FromNumber and adds parentheses.
  ''' </summary>
  Friend Shared Function dbCmdSelectOrganismos(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(139)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_organismos ")
      sbSQL.Append("WHERE id_entidad = " & iIdEntidad & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_entidades_personas by id_entidad with a concatenated id. dbCmdSelectDatosPersona
  ''' applies the same filter through QueryLiteral.FromNumber.
  ''' </summary>
  Friend Shared Function dbCmdSelectPersonas(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(137)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_personas ")
      sbSQL.Append("WHERE id_entidad = " & iIdEntidad & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' The argument is called an entity id, but it is compared with id_entidad_colegio. That is the
  ''' same column dbCmdSelectDatosColegio filters on, and dbCmdSelectColegiosDelegaciones uses a
  ''' column of that name too.
  ''' </summary>
  Friend Shared Function dbCmdSelectColegios(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(145)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_colegios ")
      sbSQL.Append("WHERE id_entidad_colegio = " & iIdEntidad & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Returns every delegation row whose parent column id_entidad_colegio matches.
  ''' dbCmdSelectDatosDelegacionColegio instead picks a single delegation by its own
  ''' id_entidad_delegacion.
  ''' </summary>
  Friend Shared Function dbCmdSelectColegiosDelegaciones(ByVal iIdColegio As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(158)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_colegios_delegaciones ")
      sbSQL.Append("WHERE id_entidad_colegio = " & iIdColegio & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the expedientes_relacionados rows whose id_expediente matches. Rows are found only from
  ''' the side stored in that column.
  ''' </summary>
  Friend Shared Function dbCmdSelectExpedientesRelacionados(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(145)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM expedientes_relacionados ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

#Region "Documentos"

  ''' <summary>
  ''' Returns only the id_documento column for each document of the expediente, so the result is a
  ''' list of ids. Full rows come from dbCmdSelectDocumento, which needs the same expediente id plus
  ''' one of these ids.
  ''' </summary>
  Friend Shared Function dbCmdSelectDocumentos(ByVal iIdExpediente As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(131)
      sbSQL.Append("SELECT id_documento ")
      sbSQL.Append("FROM documentos ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' A document is identified by the pair id_expediente and id_documento, and both must match. With
  ''' 42 and 3, the text ends in "WHERE id_expediente = 42 AND id_documento = 3".
  ''' </summary>
  Friend Shared Function dbCmdSelectDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(131)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos ")
      ' This fragment has no trailing space because nothing is appended after it. Adding a further
      ' condition would require adding a leading or trailing space.
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento)
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects the documentos_atributos rows of one document, using the same two-column key as
  ''' dbCmdSelectDocumento.
  ''' </summary>
  Friend Shared Function dbCmdSelectAtributosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(222)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_atributos ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects the documentos_fases_edificacion rows of one document, keyed by expediente and
  ''' document.
  ''' </summary>
  Friend Shared Function dbCmdSelectFasesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(230)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_fases_edificacion ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads estudios_seguridad_salud, not a fases table, keyed by expediente and document. Both ids
  ''' are formatted through QueryLiteral.FromNumber.
  ''' </summary>
  Friend Shared Function dbCmdSelectFasesDocumentoESS(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(230)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estudios_seguridad_salud ")
      sbSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
      ' The previous fragment ends right after the literal, so this one begins with a space to
      ' keep "AND" apart from the number.
      sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects author rows by expediente, id_fase_ss and num_orden, with iIdOrden supplying
  ''' num_orden. There is no id_documento condition, so rows from any document of the expediente
  ''' that share the fase and order values are all returned.
  ''' </summary>
  Friend Shared Function dbCmdSelectAutoresDocumentoESS(ByVal iIdExpediente As Integer, ByVal iIdFaseSS As Integer, _
                                                        ByVal iIdOrden As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(300)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estudios_seguridad_salud_autores ")
      ' Each of the three conditions is formatted through QueryLiteral.FromNumber. Each later
      ' fragment starts with a space, because the one before it ends on the literal.
      sbSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
      sbSQL.Append(" AND id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseSS))
      sbSQL.Append(" AND num_orden = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden) & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Has the same key and shape as dbCmdSelectAutoresDocumentoESS but reads
  ''' estudios_seguridad_salud_colegiados. Again, no document filter is applied.
  ''' </summary>
  Friend Shared Function dbCmdSelectColegiadosDocumentoESS(ByVal iIdExpediente As Integer, ByVal iIdFaseSS As Integer, _
                                                        ByVal iIdOrden As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(300)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estudios_seguridad_salud_colegiados ")
      sbSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
      sbSQL.Append(" AND id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseSS))
      sbSQL.Append(" AND num_orden = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden) & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the incidencias_documentos rows of one document, keyed by expediente and document id.
  ''' </summary>
  Friend Shared Function dbCmdSelectIncidenciasDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(224)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM incidencias_documentos ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Narrows incidencias_documentos_detalles to one incidence of one document. The three-part key
  ''' is expediente, document and num_incidencia.
  ''' </summary>
  Friend Shared Function dbCmdSelectDetallesIncidenciaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                                ByVal iNumIncidencia As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(318)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM incidencias_documentos_detalles ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      ' Starts its own fragment with AND, relying on the trailing space left by the previous
      ' Append.
      sbSQL.Append("AND num_incidencia = " & iNumIncidencia & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Filters estados_documentos only by id_objeto_unico_workflow. The caller must already hold that
  ''' workflow id, because no expediente or document id appears in the query.
  ''' </summary>
  Friend Shared Function dbCmdSelectEstadosDocumento(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(154)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estados_documentos ")
      sbSQL.Append("WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflow & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the documentos_colegiados rows of one document. Each row's colegiado id can then be
  ''' passed to dbCmdSelectDatosColegiado or dbCmdSelectFuncionesColegiado.
  ''' </summary>
  Friend Shared Function dbCmdSelectColegiadosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(227)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_colegiados ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads arq_colegiados by id_colegiado, with the id concatenated as decimal text.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosColegiado(ByVal iIdColegiado As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(135)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM arq_colegiados ")
      sbSQL.Append("WHERE id_colegiado = " & iIdColegiado & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Builds the same text as dbCmdSelectEntidades, reading datos_entidades_entidades filtered by
  ''' id_entidad.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosEntidad(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(141)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_entidades ")
      sbSQL.Append("WHERE id_entidad = " & iIdEntidad & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Both conditions are parenthesised and formatted through QueryLiteral.FromNumber. The finished
  ''' clause reads "( id_expediente = a ) AND ( id_documento = b )".
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosTecnicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(254)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_datostecnicos ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      ' The leading ")" here closes the id_expediente group opened on the previous line and opens
      ' the id_documento group. The group is closed by the final ") " fragment.
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Returns only id_superficie for each surface of the document. Each id, together with the same
  ''' expediente and document ids, feeds dbCmdSelectDatosSuperficieDeDocumento, and on its own it
  ''' feeds dbCmdSelectSuperficiesEstructuras.
  ''' </summary>
  Friend Shared Function dbCmdSelectSuperficiesBaremar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(272)
      sbSQL.Append("SELECT id_superficie ")
      sbSQL.Append("FROM documentos_superficies_baremar ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads the full documentos_superficies_baremar row of one surface within one document. Three
  ''' parenthesised equalities are joined by AND, so the order in which they are written does not
  ''' change the result.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosSuperficieDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSuperficie As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(349)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_superficies_baremar ")
      sbSQL.Append("WHERE ( id_superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie) & " ")
      sbSQL.Append(") AND ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Filters superficies_estructuras only by id_superficie. The expediente and document never enter
  ''' the query, so the surface id alone decides which rows come back.
  ''' </summary>
  Friend Shared Function dbCmdSelectSuperficiesEstructuras(ByVal iIdSuperficie As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(166)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM superficies_estructuras ")
      sbSQL.Append("WHERE ( id_superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads baremacion rows keyed by expediente and document, with parenthesised conditions built
  ''' from FromNumber literals.
  ''' </summary>
  Friend Shared Function dbCmdSelectBaremacionesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(240)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM baremacion ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Has the same key and formatting as dbCmdSelectBaremacionesDocumento, but reads
  ''' baremacion_otrostrabajos.
  ''' </summary>
  Friend Shared Function dbCmdSelectBaremacionOtrosTrabajos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(254)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM baremacion_otrostrabajos ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Has the same key and formatting as the other baremacion queries, but reads
  ''' baremacion_parametros.
  ''' </summary>
  Friend Shared Function dbCmdSelectBaremacionParametros(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(251)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM baremacion_parametros ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_entidades_personas by id_entidad with a formatted literal. It keeps the same
  ''' filter as dbCmdSelectPersonas.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosPersona(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(161)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_personas ")
      sbSQL.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads datos_entidades_organismos by id_entidad. The filter matches dbCmdSelectOrganismos, but
  ''' the id is formatted through QueryLiteral.FromNumber.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosOrganismo(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(161)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_organismos ")
      sbSQL.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the functions of one colegiado within one document from documentos_colegiados_funciones.
  ''' All three ids must match.
  ''' </summary>
  Friend Shared Function dbCmdSelectFuncionesColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(318)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_colegiados_funciones ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      sbSQL.Append("AND id_colegiado = " & iIdColegiado & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' The filter column is id_entidad_banco, not id_entidad, so the argument must be the bank's
  ''' entity id.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosBanco(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(165)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_bancos ")
      sbSQL.Append("WHERE ( id_entidad_banco = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Filters datos_entidades_bancos_oficinas by id_entidad_oficina. The id is concatenated and both
  ''' parentheses sit in one fragment, giving "WHERE ( id_entidad_oficina = 12 ) " for 12.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosOficinaBanco(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(175)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_bancos_oficinas ")
      sbSQL.Append("WHERE ( id_entidad_oficina = " & iIdEntidad & " ) ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try
    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Uses the same table and column as dbCmdSelectColegios, but formats the id through
  ''' QueryLiteral.FromNumber and wraps it in parentheses.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosColegio(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(169)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_colegios ")
      sbSQL.Append("WHERE ( id_entidad_colegio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try
    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Selects one delegation by its own id_entidad_delegacion. By contrast,
  ''' dbCmdSelectColegiosDelegaciones lists every delegation of a colegio.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosDelegacionColegio(ByVal iIdEntidad As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(185)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM datos_entidades_colegios_delegaciones ")
      sbSQL.Append("WHERE ( id_entidad_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try
    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Pairs each instancias_firmas row of the signed element with its certificate's numero_serie,
  ''' through the comma join and the id_certificado equality in WHERE. A signature whose
  ''' id_certificado has no certificados row is left out of the result.
  ''' </summary>
  Friend Shared Function dbCmdSelectInstanciasFirmas(ByVal iIdElementoFirmado As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(147)
      sbSQL.Append("SELECT instancias_firmas.*, certificados.numero_serie ")
      sbSQL.Append("FROM instancias_firmas, certificados ")
      ' The first condition narrows to the requested signed element, and the second ties each
      ' signature to its certificate. Removing the second would pair every signature with every
      ' certificate.
      sbSQL.Append("WHERE id_elemento_firmado = " & iIdElementoFirmado & " AND instancias_firmas.id_certificado = certificados.id_certificado ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads the elementos_firmados row for one id_elemento_firmado. The signatures on that element
  ''' come from dbCmdSelectInstanciasFirmas with the same id.
  ''' </summary>
  Friend Shared Function dbCmdSelectElementoFirmado(ByVal iIdElementoFirmado As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(147)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM elementos_firmados ")
      sbSQL.Append("WHERE id_elemento_firmado = " & iIdElementoFirmado & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the documentos_encargantes rows of one document. Each row's encargante id is the input
  ''' to dbCmdSelectDatosEncargante and dbCmdSelectDatosRepresentante.
  ''' </summary>
  Friend Shared Function dbCmdSelectEncargantesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(222)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_encargantes ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads the encargantes row with the given id_encargante. The query is not scoped to any
  ''' expediente or document.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosEncargante(ByVal iIdEncargante As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(132)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM encargantes ")
      sbSQL.Append("WHERE id_encargante = " & iIdEncargante & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Representatives are scoped to a single encargante within a single document, so all three ids
  ''' must match in encargantes_representantes.
  ''' </summary>
  Friend Shared Function dbCmdSelectDatosRepresentante(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdDocumento As Integer, _
                                                       ByVal iIdEncargante As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(315)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM encargantes_representantes ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      sbSQL.Append("AND id_encargante = " & iIdEncargante & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists documentos_relacionados rows keyed by the pair expediente and document, matching only
  ''' the side stored in those columns.
  ''' </summary>
  Friend Shared Function dbCmdSelectDocumentosRelacionados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(225)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM documentos_relacionados ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

#End Region

#Region "Estructura Documental"

  ''' <summary>
  ''' Returns the structure rows with a positive id_estructura, in ascending order. With ids 3, 1,
  ''' 0, -2 and -5 present, it yields 1 then 3.
  ''' </summary>
  Friend Shared Function dbCmdSelectEstructuraDocumentalPartePositiva(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(223)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estructura_documental ")
      ' Ends without a space, and the next fragment supplies one before AND. Keep that leading
      ' space if the fragments are reordered.
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento)
      ' The strict comparison leaves out id_estructura 0. Because the negative query also uses a
      ' strict comparison, a row with id 0 is returned by neither query.
      sbSQL.Append(" AND (id_estructura > 0) ")
      sbSQL.Append(" ORDER BY id_estructura ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Returns the structure rows with a negative id_estructura, ordered descending, so the ids
  ''' nearest zero come first. With -2 and -5 present, the order is -2 then -5.
  ''' </summary>
  Friend Shared Function dbCmdSelectEstructuraDocumentalParteNegativa(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(223)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estructura_documental ")
      sbSQL.Append("WHERE id_expediente = " & iIdExpediente & " AND id_documento = " & iIdDocumento)
      sbSQL.Append(" AND (id_estructura < 0) ")
      ' DESC on negative values walks away from zero, which mirrors the ascending order of the
      ' positive query. Dropping DESC would return -5 before -2.
      sbSQL.Append(" ORDER BY id_estructura DESC ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Despite the plural name, filters archivos by a single id_archivo, with the id concatenated as
  ''' decimal text.
  ''' </summary>
  Friend Shared Function dbCmdSelectArchivos(ByVal iIdArchivo As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(209)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM archivos ")
      sbSQL.Append("WHERE id_archivo = " & iIdArchivo & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Lists the estructura_documental_archivos rows of one structure entry. The structure ids come
  ''' from the positive or negative estructura queries above.
  ''' </summary>
  Friend Shared Function dbCmdSelectArchivosEstructura(ByVal iIdEstructura As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(209)
      sbSQL.Append("SELECT * ")
      sbSQL.Append("FROM estructura_documental_archivos ")
      sbSQL.Append("WHERE id_estructura = " & iIdEstructura & " ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

#End Region

  ''' <summary>
  ''' Returns only id_elemento_firmado for one document. That value is the key that
  ''' dbCmdSelectElementoFirmado and dbCmdSelectInstanciasFirmas accept.
  ''' </summary>
  Public Shared Function dbCmdSelectIdElementoFirmadoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(589)
      sbSQL.Append("SELECT id_elemento_firmado ")
      sbSQL.Append("FROM documentos ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Reads only id_tipo_documento_titulo for one document, keyed by expediente and document, with
  ''' FromNumber literals in parentheses.
  ''' </summary>
  Public Shared Function dbCmdSelectIdTipoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(589)
      sbSQL.Append("SELECT id_tipo_documento_titulo ")
      sbSQL.Append("FROM documentos ")
      sbSQL.Append("WHERE ( id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
      sbSQL.Append(") AND ( id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function

  ''' <summary>
  ''' Returns one row per signature instance on the file's signed element, with the transformation
  ''' id, certificate, order and signature. A file whose id_elemento_firmado matches no
  ''' elementos_firmados row, or whose element has no instancias_firmas rows, produces an empty
  ''' result.
  ''' </summary>
  Public Shared Function dbCmdSelectFirmasArchivo(ByVal iIdArchivo As Integer) As IDbCommand
    Dim dbCmdSelect As IDbCommand = Nothing
    Dim sbSQL As StringBuilder
    Try
      sbSQL = New StringBuilder(479)
      sbSQL.Append("SELECT elementos_firmados.id_transformacion , instancias_firmas.id_certificado ")
      sbSQL.Append(", instancias_firmas.id_orden , instancias_firmas.firma ")
      sbSQL.Append("FROM archivos ")
      ' The first inner join takes the file to its signed element, and the second takes that
      ' element to each of its signature instances. Both joins use id_elemento_firmado.
      sbSQL.Append("INNER JOIN elementos_firmados ON archivos.id_elemento_firmado = elementos_firmados.id_elemento_firmado ")
      ' The ON condition is split across two Append calls. The trailing space here and the leading
      ' "=" on the next line together make one comparison.
      sbSQL.Append("INNER JOIN instancias_firmas ON elementos_firmados.id_elemento_firmado ")
      sbSQL.Append("= instancias_firmas.id_elemento_firmado ")
      ' The column is qualified with archivos because the joined tables share other column names.
      ' This condition alone picks the file whose signatures are read.
      sbSQL.Append("WHERE ( archivos.id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")
      sbSQL.Append(") ")
      dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
    Catch ex As Exception
      If Not dbCmdSelect Is Nothing Then Call dbCmdSelect.Dispose() : dbCmdSelect = Nothing
      Call LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbCmdSelect
  End Function
End Class
