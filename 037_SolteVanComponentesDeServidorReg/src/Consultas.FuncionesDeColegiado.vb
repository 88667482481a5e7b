' Builds, without running, the database commands that record and remove the people attached to a
' document within an expediente: colegiados, colegiados inside companies, profesionales, their
' functions, and the history tables for colegiados and encargantes. Each function assembles SQL
' text in a StringBuilder and turns dates and user names into literals through QueryLiteral. It
' passes the text to NewCommand on the DBCentral database and returns the command; nothing here
' executes or keeps it. The inserts that open a row stamp fecha_inicial with Now, and every
' closing update sets fecha_final only where it is still NULL. Every method ends in the same catch
' path, which logs the exception and rethrows it as LogSavedException.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports System.Text
Imports Generic.Log.Server

Partial Public Module Consultas 'Fase 2

   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE INSERCIÓN DE DATOS 
   '******************************************************************************************************************************************************************************
#Region " Values inserts "

   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE INSERCIÓN DE DATOS SELECCIONADES EN LA INSERCCIÓN DEL DOCUMENTO CLONADO
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdInsertColegiadoSociedadesDeDocumentoClonado(ByVal iIdExpediente As Integer, ByVal iIdDocumentoOriginal As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
      ' Copies every documentos_colegiados_sociedades row of the original document into the new
      ' document in a single INSERT ... SELECT. id_documento is replaced by iIdDocumentoNuevo, and
      ' the other columns are read from each source row. Example: an original document 10 in
      ' expediente 5 with three company rows yields three new rows for document 11. An original
      ' with no rows inserts nothing and raises no error.
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(500)
         ' The target column order must match the SELECT list built below column by column,
         ' because INSERT ... SELECT pairs the two lists by position, not by name.
         StrSQL.Append("INSERT INTO documentos_colegiados_sociedades ( id_expediente , id_documento , ")
         StrSQL.Append("id_colegiado_sociedad ,id_colegiado, porcentaje ,  firma ")
         ' sInsertInto is appended straight after "firma", so any extra columns must begin with a
         ' comma. They must also match, in count and order, the expressions that sInsertValues
         ' adds to the SELECT list.
         StrSQL.Append(sInsertInto)
         StrSQL.Append(")")

         ' The new document id is written into the SELECT list as a constant, so each copied row
         ' receives it. id_expediente is read from the source row, and it equals iIdExpediente
         ' because of the filter below.
         StrSQL.Append(" Select id_expediente, " & iIdDocumentoNuevo.ToString & ",")
         StrSQL.Append(" id_colegiado_sociedad ,id_colegiado, porcentaje , firma ")
         StrSQL.Append(" ")
         ' sInsertValues lands in the SELECT list after firma, so its expressions are evaluated
         ' once for each copied row. An empty string leaves only the fixed columns.
         StrSQL.Append(sInsertValues)
         StrSQL.Append(" ")
         StrSQL.Append(" From documentos_colegiados_sociedades")
         ' Filtering on id_expediente as well as id_documento keeps the copy within the expediente
         ' that owns the original document.
         StrSQL.Append(" WHERE id_expediente = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumentoOriginal))

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         ' Any failure while building the text is written to the log with SaveErrorInLogFile and
         ' replaced by a new LogSavedException. Callers therefore see that exception type rather
         ' than the original one, and every method in this module ends the same way.
         If Not dbCmdInsertColegiadoSociedadesDeDocumentoClonado Is Nothing Then dbCmdInsertColegiadoSociedadesDeDocumentoClonado.Dispose()
         dbCmdInsertColegiadoSociedadesDeDocumentoClonado = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE INSERCIÓN DE HISTORICO DE COLEGIADOS
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdInsertColegiadoEnHistorico(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
      ' Opens a history row for a colegiado acting in one function on a document, with
      ' fecha_inicial set to the current time. The row stays open until
      ' dbCmdUpdateHistoricoColegiadosDocumento fills its fecha_final.
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(500)
         StrSQL.Append("INSERT INTO histo_colegiados_expediente ( id_expediente , id_documento , ")
         StrSQL.Append("id_colegiado , id_funcion , fecha_inicial ")
         StrSQL.Append(sInsertInto)
         StrSQL.Append(") VALUES ( ")
         ' The Integer ids are appended with StringBuilder's own number formatting; only the date
         ' below goes through QueryLiteral.
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" , ")
         ' fecha_inicial takes Now when the text is built, not when the command runs, so a command
         ' built now and executed later carries the build time. The trailing space is the only
         ' separator before sInsertValues, so a non-empty fragment must start with a comma, like
         ' sInsertInto.
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
         StrSQL.Append(sInsertValues)
         StrSQL.Append(" ) ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)
      Catch oExcept As Exception
         If Not dbCmdInsertColegiadoEnHistorico Is Nothing Then dbCmdInsertColegiadoEnHistorico.Dispose()
         dbCmdInsertColegiadoEnHistorico = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE INSERCIÓN DE datos en la tabla de entidades eliminadas
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdInsertEntidadDeDocumentoEliminada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer, ByVal dtFechaEliminacion As DateTime, ByVal iIdTipoEntidad As Integer, ByVal sUsuario As String) As IDbCommand
      ' Records that an entity was removed from a document. Unlike the other inserts it takes no
      ' extra column fragments, so its seven columns and seven values are fixed.
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(500)
         StrSQL.Append("INSERT INTO Documentos_Entidades_Eliminadas  ( id_expediente , id_documento , ")
         StrSQL.Append("id_entidad , fecha_eliminacion, id_tipo_entidad,ultima_modificacion_fecha, ultima_modificacion_usuario ")
         StrSQL.Append(") VALUES ( ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdEntidad)
         StrSQL.Append(" , ")
         ' fecha_eliminacion and ultima_modificacion_fecha can differ: the first is the caller's
         ' dtFechaEliminacion, the second is Now at build time.
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEliminacion))
         StrSQL.Append(" , ")
         StrSQL.Append(iIdTipoEntidad)
         StrSQL.Append(" , ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now) & ", ")
         ' The user name goes through FromString, so it enters the text as a quoted literal for
         ' the DBCentral database and not as raw SQL.
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromString(sUsuario))
         StrSQL.Append(" ) ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)
      Catch oExcept As Exception
         If Not dbCmdInsertEntidadDeDocumentoEliminada Is Nothing Then dbCmdInsertEntidadDeDocumentoEliminada.Dispose()
         dbCmdInsertEntidadDeDocumentoEliminada = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE UPDATE DE HISTORICO
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdUpdateHistoricoColegiadosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoBaja As Integer, ByVal sAuditUpdateValues As String)
      ' Closes the open history rows of one colegiado on one document by stamping fecha_final with
      ' the current time and recording the leave type in id_tipo_baja. There is no id_funcion
      ' filter, so every open row of that colegiado on the document is closed at once, whatever
      ' function it holds. Running the command again matches nothing and keeps the first closing
      ' date.
      Dim StrSQL As StringBuilder
      Dim dtFecha As DateTime
      Try
         StrSQL = New StringBuilder(500)

         dtFecha = Now

         StrSQL.Append("UPDATE histo_colegiados_expediente Set ")
         StrSQL.Append("fecha_final = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))
         StrSQL.Append(" , id_tipo_baja = ")
         ' The leave type goes through FromNumber like the WHERE ids, so all numeric values in
         ' this statement use the database's literal formatting.
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdTipoBaja))
         ' sAuditUpdateValues sits between the id_tipo_baja literal and WHERE, so it must be empty
         ' or begin with a comma followed by further "column = value" pairs.
         StrSQL.Append(sAuditUpdateValues)

         StrSQL.Append(" WHERE ")
         StrSQL.Append(" id_expediente = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
         StrSQL.Append(" And id_colegiado = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
         StrSQL.Append(" And fecha_final Is NULL ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdUpdateHistoricoColegiadosDocumento Is Nothing Then dbCmdUpdateHistoricoColegiadosDocumento.Dispose()
         dbCmdUpdateHistoricoColegiadosDocumento = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE UPDATE DE HISTORICO
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdUpdateHistoricoEncargantesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal sAuditUpdateValues As String)
      ' Does for encargantes what the method above does for colegiados. It sets fecha_final to now
      ' on the open histo_encargantes_expediente rows of one encargante on one document, records
      ' no leave type, and leaves already closed rows as they are.
      Dim StrSQL As StringBuilder
      Dim dtFecha As DateTime
      Try
         StrSQL = New StringBuilder(500)

         dtFecha = Now

         StrSQL.Append("UPDATE histo_encargantes_expediente Set ")
         StrSQL.Append("fecha_final = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))
         ' sAuditUpdateValues follows the fecha_final literal directly, so it must be empty or
         ' start with a comma.
         StrSQL.Append(sAuditUpdateValues)

         StrSQL.Append(" WHERE ")
         StrSQL.Append(" id_expediente = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
         StrSQL.Append(" And id_encargante = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdEncargante))
         StrSQL.Append(" And fecha_final Is NULL ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdUpdateHistoricoEncargantesDocumento Is Nothing Then dbCmdUpdateHistoricoEncargantesDocumento.Dispose()
         dbCmdUpdateHistoricoEncargantesDocumento = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE BORRADO DE HISTORICO DE ENCARGANTES
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdDeleteEncargantesHistoExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer)
      ' Unlike the closing update above, this removes the encargante's history rows on the
      ' document outright, open and closed alike. Earlier periods are lost as well, which the
      ' update would have kept.
      Dim StrSQL As StringBuilder
      Dim dtFecha As DateTime
      Try
         StrSQL = New StringBuilder(500)

         dtFecha = Now

         StrSQL.Append("Delete From histo_encargantes_expediente  ")
         StrSQL.Append(" WHERE ")
         StrSQL.Append(" id_expediente = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
         StrSQL.Append(" And id_encargante = ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdEncargante))

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteEncargantesHistoExpediente Is Nothing Then dbCmdDeleteEncargantesHistoExpediente.Dispose()
         dbCmdDeleteEncargantesHistoExpediente = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   '******************************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE INSERCIÓN DE COLEGIADOS EN DOCUMENTO FASE 2
   '******************************************************************************************************************************************************************************
   Public Function dbCmdInsertFuncionDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
      ' Opens a function of a colegiado on a document in documentos_colegiados_funciones, with
      ' fecha_inicial at the current time. The six-argument dbCmdDeleteFuncionesDeColegiado closes
      ' such a row, and the three-argument overload deletes all of the colegiado's rows.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(500)
         StrSQL.Append("INSERT INTO documentos_colegiados_funciones ( id_expediente , id_documento , ")
         StrSQL.Append("id_colegiado , id_funcion, fecha_inicial ")
         ' sInsertInto follows fecha_inicial, and sInsertValues follows the date literal after a
         ' single space. Both must be empty together, or both start with a comma and carry the
         ' same number of items.
         StrSQL.Append(sInsertInto)
         StrSQL.Append(") VALUES ( ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" , ")
         ' Only this insert switches the date formatter on Constantes.TORNERA. The other
         ' fecha_inicial inserts in this module always use FromDateTime, so a change made here
         ' does not carry over to them.
         If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
         Else
            StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
         End If

         StrSQL.Append(" ")
         StrSQL.Append(sInsertValues)
         StrSQL.Append(")")


         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdInsertFuncionDeColegiado Is Nothing Then dbCmdInsertFuncionDeColegiado.Dispose()
         dbCmdInsertFuncionDeColegiado = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '******************************************************************************************************************************************************************************
   '***** FUNCION PARA AÑADIR LAS FUNCIONES DEL COLEGIADO EN LA SOCIEDAD FASE 2
   '******************************************************************************************************************************************************************************
   Public Function dbCmdInsertFuncionDeColegiadoEnSociedad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
      ' Does the same as the colegiado insert for a colegiado acting within a company
      ' (id_colegiado_sociedad) on a document. These rows are closed by the seven-argument
      ' dbCmdDeleteFuncionesDeColegiadoEnSociedad and removed by the four-argument one.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(500)
         StrSQL.Append("INSERT INTO documentos_colegiados_sociedades_funciones ( id_expediente , id_documento , id_colegiado_sociedad, ")
         StrSQL.Append("id_colegiado , id_funcion,fecha_inicial ")
         StrSQL.Append(sInsertInto)
         StrSQL.Append(") VALUES ( ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdSociedad)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(", ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
         ' No space is added before sInsertValues here, so a non-empty fragment must carry its own
         ' leading comma. For example, ", 1" ends the statement as "..., <date literal>, 1)".
         StrSQL.Append(sInsertValues)
         StrSQL.Append(")")
         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdInsertFuncionDeColegiadoEnSociedad Is Nothing Then dbCmdInsertFuncionDeColegiadoEnSociedad.Dispose()
         dbCmdInsertFuncionDeColegiadoEnSociedad = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function
   '******************************************************************************************************************************************************************************
   '***** FUNCION PARA AÑADIR LAS FUNCIONES A PROFESIONAL
   '******************************************************************************************************************************************************************************
   Friend Function dbCmdInsertFuncionDeProfesional(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer, ByVal iIdFuncion As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
      ' Opens a function of a profesional on a document, mirroring the colegiado insert but
      ' writing to documentos_profesionales_funciones. It is closed by the six-argument
      ' dbCmdDeleteFuncionesDeProfesional and removed by the three-argument one.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(500)
         StrSQL.Append("INSERT INTO documentos_profesionales_funciones ( id_expediente , id_documento , ")
         StrSQL.Append("id_profesional , id_funcion, fecha_inicial ")
         StrSQL.Append(sInsertInto)
         StrSQL.Append(") VALUES ( ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdProfesional)
         StrSQL.Append(" , ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" , ")
         StrSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
         StrSQL.Append(" ")
         StrSQL.Append(sInsertValues)
         StrSQL.Append(")")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)
      Catch oExcept As Exception
         If Not dbCmdInsertFuncionDeProfesional Is Nothing Then dbCmdInsertFuncionDeProfesional.Dispose()
         dbCmdInsertFuncionDeProfesional = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


#End Region
 
#Region " Delete facets "

   '**************************************************************************************************************************************************************
   '***** PROCEDIMIENTOS DE DELETE PRUEBAS FASE 2
   '**************************************************************************************************************************************************************
   Friend Function dbCmdDeleteFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
      ' Removes every function row of a colegiado on a document, open or closed, whatever its
      ' id_funcion. The six-argument overload below instead closes a single open function and
      ' keeps the row.
      Dim StrSQL As StringBuilder
      Try
         ' The capacity is only a starting size; StringBuilder grows beyond it, so longer ids
         ' still produce the full text.
         StrSQL = New StringBuilder(310)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM documentos_colegiados_funciones ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado = ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeColegiado Is Nothing Then dbCmdDeleteFuncionesDeColegiado.Dispose()
         dbCmdDeleteFuncionesDeColegiado = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '**************************************************************************************************************************************************************
   '***** DELETE DE FUNCIONES DE PROFESIONAL PERTENECIENTE A DOCUMENTO
   '**************************************************************************************************************************************************************
   Friend Function dbCmdDeleteFuncionesDeProfesional(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer) As IDbCommand
      ' Removes every function row of a profesional on a document, regardless of id_funcion or
      ' dates.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(310)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM documentos_profesionales_funciones ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_profesional = ")
         StrSQL.Append(iIdProfesional)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeProfesional Is Nothing Then dbCmdDeleteFuncionesDeProfesional.Dispose()
         dbCmdDeleteFuncionesDeProfesional = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '*************************************************************************************************************************************************************
   '**** PARA LAS FUNCIONES DE LAS SOCIEDADES EN EL DOCUMENTO
   '*************************************************************************************************************************************************************
   Friend Function dbCmdDeleteFuncionesDeColegiadoEnSociedad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer, ByVal iIdColegiado As Integer) As IDbCommand
      ' Removes the function rows of colegiados acting within one company on a document, whether
      ' those rows are open or closed.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(310)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM documentos_colegiados_sociedades_funciones ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         ' Passing -1 as iIdColegiado drops the colegiado filter, so the command removes the
         ' functions of every colegiado in that company on the document. Example: expediente 5,
         ' document 10, company 7 and colegiado -1 give a WHERE on id_expediente 5, id_documento
         ' 10 and id_colegiado_sociedad 7 only.
         If Not iIdColegiado = -1 Then
            StrSQL.Append("And id_colegiado = ")
            StrSQL.Append(iIdColegiado)
         End If
         StrSQL.Append(" ")
         ' The company filter is always written, so -1 widens the delete to all colegiados of one
         ' company but never beyond that company.
         StrSQL.Append("And id_colegiado_sociedad = ")
         StrSQL.Append(iIdSociedad)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeColegiadoEnSociedad Is Nothing Then dbCmdDeleteFuncionesDeColegiadoEnSociedad.Dispose()
         dbCmdDeleteFuncionesDeColegiadoEnSociedad = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '*************************************************************************************************************************************************************
   '**** CIERRE DE UNA FUNCION DEL COLEGIADO EN EL DOCUMENTO
   '*************************************************************************************************************************************************************
   Friend Function dbCmdDeleteFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Byte, ByVal dtFechaFinal As Date, ByVal sUsuario As String) As IDbCommand
      ' This overload closes one function rather than deleting it. It sets fecha_final and the
      ' audit date both to dtFechaFinal and records sUsuario, only on the open row for the given
      ' id_funcion. The row is kept, so the function's history remains. The compiler picks between
      ' it and the three-argument version by the arguments passed.
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(310)
         StrSQL.Append("update  ")
         StrSQL.Append(" documentos_colegiados_funciones ")
         StrSQL.Append(" Set fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_fecha = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario))
         StrSQL.Append(" WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado = ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" ")
         StrSQL.Append("And id_funcion = ")
         ' iIdFuncion is a Byte in the closing overloads, so only function ids from 0 to 255 can
         ' be passed, while the inserts take an Integer.
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" ")
         ' The fecha_final Is null filter limits the update to the open row. Closing a function
         ' that is already closed changes nothing, and the first closing date and user stay.
         StrSQL.Append("And fecha_final Is null")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeColegiado Is Nothing Then dbCmdDeleteFuncionesDeColegiado.Dispose()
         dbCmdDeleteFuncionesDeColegiado = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function
   ''' <summary>
   ''' Closes one open function of a colegiado within a company on a document, as the overload above
   ''' does for documentos_colegiados_funciones, and writes the same audit columns.
   ''' </summary>
   Friend Function dbCmdDeleteFuncionesDeColegiadoEnSociedad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Byte, ByVal dtFechaFinal As Date, ByVal sUsuario As String) As IDbCommand
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(310)
         StrSQL.Append("update  ")
         StrSQL.Append(" documentos_colegiados_sociedades_funciones ")
         StrSQL.Append(" Set fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_fecha = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario))
         StrSQL.Append(" WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         ' As in the four-argument overload, -1 for iIdColegiado applies the command to every
         ' colegiado of the company. For example, company 7, function 2 and colegiado -1 close
         ' each open row with id_colegiado_sociedad 7 and id_funcion 2 on the document.
         If Not iIdColegiado = -1 Then
            StrSQL.Append("And id_colegiado = ")
            StrSQL.Append(iIdColegiado)
         End If
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado_sociedad = ")
         StrSQL.Append(iIdSociedad)
         StrSQL.Append(" ")
         StrSQL.Append("And id_funcion = ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" ")
         StrSQL.Append("And fecha_final Is null")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeColegiadoEnSociedad Is Nothing Then dbCmdDeleteFuncionesDeColegiadoEnSociedad.Dispose()
         dbCmdDeleteFuncionesDeColegiadoEnSociedad = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Closes one open function of a profesional on a document, setting fecha_final and the audit
   ''' date to dtFechaFinal and recording sUsuario. Rows already closed are not matched, so their
   ''' dates are kept.
   ''' </summary>
   Friend Function dbCmdDeleteFuncionesDeProfesional(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer, ByVal iIdFuncion As Byte, ByVal dtFechaFinal As Date, ByVal sUsuario As String) As IDbCommand
      Dim StrSQL As StringBuilder

      Try
         StrSQL = New StringBuilder(310)
         StrSQL.Append("update  ")
         StrSQL.Append(" documentos_profesionales_funciones ")
         StrSQL.Append(" Set fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_fecha = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         StrSQL.Append(" ,ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario))
         StrSQL.Append(" WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append(" ")
         StrSQL.Append("And id_profesional = ")
         StrSQL.Append(iIdProfesional)
         StrSQL.Append(" ")
         StrSQL.Append("And id_funcion = ")
         StrSQL.Append(iIdFuncion)
         StrSQL.Append(" ")
         StrSQL.Append("And fecha_final Is null")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteFuncionesDeProfesional Is Nothing Then dbCmdDeleteFuncionesDeProfesional.Dispose()
         dbCmdDeleteFuncionesDeProfesional = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function


   '*************************************************************************************************************************************************************
   '**** PARA COLEGIADOS HISTO EXPEDIENTE
   '*************************************************************************************************************************************************************
   Friend Function dbCmdDeleteColegiadosHistoExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
      ' Removes all history rows of a colegiado on a document in histo_colegiados_expediente, open
      ' and closed. dbCmdUpdateHistoricoColegiadosDocumento, by contrast, only closes the open
      ' ones and keeps them.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(300)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM histo_colegiados_expediente ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado = ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteColegiadosHistoExpediente Is Nothing Then dbCmdDeleteColegiadosHistoExpediente.Dispose()
         dbCmdDeleteColegiadosHistoExpediente = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   '*************************************************************************************************************************************************************
   '**** PARA COLEGIADOS DEL DOCUMENTO
   '*************************************************************************************************************************************************************
   Friend Function dbCmdDeleteColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
      ' Removes the colegiado's own row from documentos_colegiados for the document. This command
      ' touches no other table; function and history rows are removed by
      ' dbCmdDeleteFuncionesDeColegiado and dbCmdDeleteColegiadosHistoExpediente.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(300)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM documentos_colegiados ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado = ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteColegiadosDeDocumento Is Nothing Then dbCmdDeleteColegiadosDeDocumento.Dispose()
         dbCmdDeleteColegiadosDeDocumento = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

   '*************************************************************************************************************************************************************
   '**** PARA LAS SOCIEDADES DOCUMENTOS
   '*************************************************************************************************************************************************************
   Friend Function dbCmdDeleteColegiadosSociedadesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer) As IDbCommand
      ' Removes the documentos_colegiados_sociedades rows of one company on the document. It
      ' matches on id_colegiado_sociedad only, so every row under that company goes, whatever its
      ' id_colegiado. The company's function rows are a separate command.
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(300)
         StrSQL.Append("DELETE ")
         StrSQL.Append("FROM documentos_colegiados_sociedades ")
         StrSQL.Append("WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" And id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append("And id_colegiado_sociedad = ")
         StrSQL.Append(iIdSociedad)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)

      Catch oExcept As Exception
         If Not dbCmdDeleteColegiadosSociedadesDeDocumento Is Nothing Then dbCmdDeleteColegiadosSociedadesDeDocumento.Dispose()
         dbCmdDeleteColegiadosSociedadesDeDocumento = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

#End Region

#Region " Update facets "

   ''' <summary>
   ''' Updates only the fields whose argument is not -1, and always writes the audit date and user,
   ''' so the SET clause is never empty.
   ''' </summary>
   Friend Function dbCmdUpdateColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal fPorcentaje As Single, ByVal iIdGestionCobro As Integer, ByVal iFirma As Integer, ByVal sUsuario As String) As IDbCommand
      Dim StrSQL As StringBuilder
      Try
         StrSQL = New StringBuilder(509)
         StrSQL.Append("UPDATE documentos_colegiados SET ")
         ' sComa starts empty and becomes " ," after the first column written, so each later
         ' column gets one leading comma and the first gets none. Example: fPorcentaje -1,
         ' iIdGestionCobro 3 and iFirma 1 give "SET id_gestion_cobro= 3 ,Firma= 1
         ' ,ultima_modificacion_fecha=...". If all three are -1, the SET holds only the two audit
         ' columns.
         Dim sComa As String = ""

         ' The comparison is against -1 exactly, so -1 is the one percentage this method cannot
         ' store; any other value, including other negatives, is written as given.
         If fPorcentaje <> -1 Then
            StrSQL.Append(" porcentaje= " & Database("DBCentral").QueryLiteral.FromNumber(fPorcentaje))
            sComa = " ,"
         End If

         If iIdGestionCobro <> -1 Then
            StrSQL.Append(sComa & "id_gestion_cobro= " & Database("DBCentral").QueryLiteral.FromNumber(iIdGestionCobro))
            sComa = " ,"
         End If

         If iFirma <> -1 Then
            StrSQL.Append(sComa & "Firma= " & Database("DBCentral").QueryLiteral.FromNumber(iFirma))
            sComa = " ,"
         End If
         ' The audit date is Now at build time. The user name below is quoted by FromString, like
         ' the other audit users in this module.
         StrSQL.Append(sComa & "ultima_modificacion_fecha=" & Database("DBCentral").QueryLiteral.FromDateTime(Now))
         StrSQL.Append(" ,ultima_modificacion_usuario=" & Database("DBCentral").QueryLiteral.FromString(sUsuario))

         StrSQL.Append(" WHERE id_expediente = ")
         StrSQL.Append(iIdExpediente)
         StrSQL.Append(" AND id_documento = ")
         StrSQL.Append(iIdDocumento)
         StrSQL.Append(" ")
         StrSQL.Append(" AND id_colegiado = ")
         StrSQL.Append(iIdColegiado)
         StrSQL.Append(" ")

         Return Database("DBCentral").NewCommand(StrSQL.ToString)
      Catch oExcept As Exception
         If Not dbCmdUpdateColegiadosDeDocumento Is Nothing Then dbCmdUpdateColegiadosDeDocumento.Dispose()
         dbCmdUpdateColegiadosDeDocumento = Nothing
         SaveErrorInLogFile(oExcept)
         Throw New Generic.Log.LogSavedException
      Finally
         StrSQL = Nothing
      End Try
   End Function

#End Region

End Module
