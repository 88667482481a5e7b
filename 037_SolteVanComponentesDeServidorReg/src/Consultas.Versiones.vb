#Region "Option/Imports"

Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

#End Region

Partial Public Module [Consultas]

    ''' <summary>
    ''' Método que genera el comando necesario para realizar una inserción en la tabla Tp_Versiones
    ''' </summary>
    ''' <param name="iIdVersion">Identificador de la versión a insertar</param>
    ''' <param name="iIdRama">Identificador de la rama a la que se vincula la versión</param>
    ''' <param name="sVersion">Nombre de la versión</param>
    ''' <param name="sNumeroVersion">Número de la versión.Es un número creciente que identifica cada consolidación de documentación en la rama</param>
    ''' <param name="sAlias">Opcional.Nombre alternativo para la versión</param>
    ''' <param name="iIdVersionProcedencia">Opcional.Identificador de la versión a la que representa esta</param>
    ''' <param name="dtFechaConsolidacion">Fecha de consolidación de la versión</param>
    ''' <param name="iSinEfecto">Versión marcada para sin efecto, para el caso en que haya sido revisada para luego ser retirada</param>
    ''' <param name="iIdExpedienteGeneraVersion">Identificador del expediente en que se materializa la versión.(Para el caso de Codificación Trámite)</param>
    ''' <param name="iIdDocumentoGeneraVersion">Identificador del documento que materializa la versión(la notificación de cambios).
    ''' (Para el caso de Codificación Trámite)</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)
    ''' </param>
    ''' <returns>Objeto IDBCommand con la sentencia sql de inserción en la tabla tp_versiones</returns>
    Public Function dbCmdInsertVersion(ByVal iIdVersion As Int32, ByVal iIdRama As Int32, ByVal sVersion As String, ByVal sNumeroVersion As String, ByVal sAlias As String,
                                       ByVal iIdVersionProcedencia As Int32, ByVal dtFechaConsolidacion As Date, ByVal iSinEfecto As Byte, ByVal iIdExpedienteGeneraVersion As Int32, ByVal iIdDocumentoGeneraVersion As Int32, ByVal oAuditValues() As Object) As IDbCommand

        Dim oBuilder As StringBuilder
        Dim dbCommand As IDbCommand

        Try

            oBuilder = New StringBuilder(267)
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            ' When there are no audit columns, both fragments stay empty and oAuditValues is
            ' never read, so it may be Nothing.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The column list and the VALUES list below must stay in the same order. The audit
            ' columns go last on both sides, so a new column has to be added at the same place
            ' in both lists.
            oBuilder.Append("INSERT INTO tp_versiones ( id_version , id_rama, version,numero_Version, Alias, id_version_procedencia, fecha_consolidacion,sin_efecto,fecha_inicial, Id_Expediente_Genera_Version, Id_Documento_Genera_Version " & sAuditColumns)
            oBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdVersion) & " ")
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRama))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sVersion))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroVersion))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sAlias))
            ' An Int32 cannot be Nothing, so this column always gets a number, even though the
            ' parameter is documented as optional.
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdVersionProcedencia))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaConsolidacion))
            ' sin_efecto is stored as a number. The version query with bExcluirsinEfecto
            ' treats 0 as in effect.
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSinEfecto))
            ' fecha_inicial takes the clock of the machine that builds the command, not the
            ' database server's clock and not dtFechaConsolidacion.
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpedienteGeneraVersion))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentoGeneraVersion))
            ' The audit values close the VALUES list to match sAuditColumns at the end of the
            ' column list. Both are empty when there are no audit columns.
            oBuilder.Append(" " & sAuditColumnsValues)
            oBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch ex As Exception
            ' The command is disposed only if it was already created, so a failure while
            ' building the text does not hide the original error.
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            ' The original exception goes to the log file and is then replaced by a
            ' LogSavedException created without it. Callers never see the original details,
            ' which exist only in the log.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try

        Return dbCommand

    End Function


    ''' <summary>
    ''' Método que genera el comando necesario para realizar una inserción en la tabla tp_versiones_estructura_documental
    ''' </summary>
    ''' <param name="iIdVersion">Identificador de la versión</param>
    ''' <param name="iIdEstructura">Identificador de la estructura</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)
    ''' </param>
    ''' <returns>Objeto IDBCommand con la sentencia sql de inserción en la tabla tp_versiones_estructura_documental</returns>
    Public Function dbCmdInsertVersionesEstructuraDocumental(ByVal iIdVersion As Int32, ByVal iIdEstructura As Int32,
                                                             ByVal oAuditValues() As Object) As IDbCommand

        Dim oBuilder As StringBuilder
        Dim dbCommand As IDbCommand

        Try

            oBuilder = New StringBuilder(267)
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' fecha_inicial is taken from the local clock when the link between version and
            ' structure is built. No end date is written.
            oBuilder.Append("INSERT INTO tp_versiones_estructura_documental ( id_version , id_estructura, fecha_inicial " & sAuditColumns)
            oBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdVersion) & " ")
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            oBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oBuilder.Append(" " & sAuditColumnsValues)
            oBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try

        Return dbCommand

    End Function


    ''' <summary>
    ''' Método que genera el comando necesario para recuperar los tipos de documentación de estructura documental ( TP_Tipos_Ramas_Documentacion )
    ''' de una rama tp a partir de su identificador de tipo de rama
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama( tabla Tp_Ramas )</param>
    ''' <returns>IDBCommand</returns>
    Friend Function dbCmdSelectTiposDocumentacionPresentesEnRama(ByVal iIdRama As Int32) As IDbCommand

        Dim oBuilderSQL As System.Text.StringBuilder
        Dim dbCommand As System.Data.IDbCommand

        Try
            oBuilderSQL = New System.Text.StringBuilder(297)

            ' DISTINCT returns each documentation type once, even when it is linked several
            ' times.
            oBuilderSQL.Append(" Select   distinct id_documentacion ")
            oBuilderSQL.Append(" FROM Tipos_TP_Ramas_Documentacion  ")
            oBuilderSQL.Append(" WHERE  id_tipo_Rama = " & iIdRama.ToString & "")


            dbCommand = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oBuilderSQL = Nothing
        End Try

        Return dbCommand

    End Function



    ''' <summary>
    ''' Método que obtiene el registro de un expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <returns>Objeto IDBCommand con la sentencia Sql que recupera el expediente</returns>
    Public Function dbCmdSelectExpediente(ByVal iIdExpediente As Int32) As IDbCommand

        Dim qryCommand As IDbCommand
        Dim oBuilder As StringBuilder

        Try

            oBuilder = New StringBuilder
            oBuilder.Append("Select * ")
            oBuilder.Append("FROM expedientes ")
            ' Select * returns every column of expedientes, so callers read fields by name
            ' from the full row.
            oBuilder.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            qryCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch ex As Exception
            If Not qryCommand Is Nothing Then
                qryCommand.Dispose()
                qryCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oBuilder = Nothing
        End Try

        Return qryCommand

    End Function


    ''' <summary>
    ''' Método que genera el comando necesario para actualizar un registro en la tabla acciones y añadirle el identificador de la versión
    ''' </summary>
    Public Function dbCmdUpdateAccionesEstructuraDocumentalSinVersion(ByVal iIdVersion As Int32, ByVal iIdEstructura As Int32,
                                                                      ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oBuilderSQL As StringBuilder

        Try
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumnsValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oBuilderSQL = New StringBuilder

            oBuilderSQL.Append("UPDATE Tp_Acciones_Estructura_Documental Set")
            oBuilderSQL.Append(" id_version = " & iIdVersion.ToString & "")
            ' The audit fragment is appended straight after the id_version value with nothing
            ' added in between. It has to bring its own leading comma and spacing.
            oBuilderSQL.Append(sAuditColumnsValues)
            ' Every pending action of the structure is updated, not just one row.
            oBuilderSQL.Append(" WHERE Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            ' Only actions that are not yet tied to a version are stamped. Running the command
            ' again never moves actions already bound to an earlier version.
            oBuilderSQL.Append(" And id_version Is null ")
            dbCommand = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oBuilderSQL = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Método que devuelve el comando para recuperar las ramas de un trabajo profesional
    ''' </summary>
    ''' <param name="iIdTrabajoProfesional">Identificador del trabajo profesional</param>
    ''' <param name="bMostrarTodas">Terminadas o no terminadas</param>
    ''' <returns>Objeto IDBCommand</returns>
    Public Function dbCmdSelectRamasTrabajoProfesional(ByVal iIdTrabajoProfesional As Int32,
                                                       ByVal bMostrarTodas As Boolean) As IDbCommand

        Dim dbCommand As IDbCommand
        Dim oQueryBuilder As StringBuilder

        Try
            oQueryBuilder = New StringBuilder
            oQueryBuilder.Append("Select * ")
            oQueryBuilder.Append("FROM TP_Ramas ")
            oQueryBuilder.Append("WHERE id_Trabajo_Profesional = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional))

            ' With bMostrarTodas False, only branches with no Fecha_Final are listed. With
            ' True, ended branches are listed as well.
            If Not bMostrarTodas Then
                oQueryBuilder.Append(" And Fecha_Final Is NULL ")
            End If

            ' Numero_Rama DESC puts the highest branch number first. Numero_Rama is inserted
            ' as a string literal, so the order follows the column's stored type.
            oQueryBuilder.Append(" ORDER BY Numero_Rama DESC ")

            dbCommand = Database.Item("DBCentral").NewCommand(oQueryBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oQueryBuilder = Nothing
        End Try

        Return dbCommand

    End Function

    ''' <summary>
    ''' Método que devuelve el comando para recuperar las versiones de un trabajo profesional obteniendo los datos en el orden deseado,
    ''' siempre y cuando las versiones y ramas estén activas, y no estén terminadas.
    ''' </summary>
    ''' <param name="iIdTrabajoProfesional">Identificador del trabajo profesional</param>
    ''' <param name="sOrden">ASC o DESC para recuperación ascendente o descendente</param>
    ''' <returns>Objeto IDBCommand preparado para obtener las versiones en el orden indicado</returns>
    Public Function dbCmdSelectVersionesTrabajoProfesional(ByVal iIdTrabajoProfesional As Int32, ByVal sOrden As String) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oBuilder As StringBuilder

        Try
            Dim sOrdenValido As String = ""
            ' Only ASC or DESC reach the SQL text, after trimming and upper-casing; for
            ' example " desc " becomes "DESC". Null, empty or any other value leaves no
            ' direction.
            If Not String.IsNullOrEmpty(sOrden) Then
                Select Case sOrden.Trim.ToUpperInvariant
                    Case "ASC", "DESC"
                        sOrdenValido = sOrden.Trim.ToUpperInvariant
                End Select
            End If

            oBuilder = New StringBuilder
            oBuilder.Append(" Select DISTINCT  Id_Version, Version, Numero_Version, Alias, Id_Version_Procedencia, Fecha_Consolidacion, Sin_Efecto, ")
            ' Fecha_Inicial and Fecha_Final are qualified with tp_versiones because TP_Ramas
            ' and TP_Ramas_Documentos also have both columns. Unqualified, the names would be
            ' ambiguous.
            oBuilder.Append(" Id_Expediente_Genera_Version, Id_Documento_Genera_Version, Codigo_Envio, tp_versiones.Fecha_Inicial, tp_versiones.Fecha_Final, ")
            ' The aliases let readers get Id_Tipo_Rama and Id_Rama by their plain names,
            ' whichever table they come from.
            oBuilder.Append(" TP_Ramas.Id_Tipo_Rama As Id_Tipo_Rama, Tp_Ramas.Id_Rama As Id_Rama, Id_Expediente ")
            ' The first join is bracketed, as are the nested joins in the other queries here,
            ' because some OleDb engines require each extra join to be wrapped. SQL Server
            ' accepts the same form.
            oBuilder.Append(" FROM (TP_Versiones ")
            oBuilder.Append(" INNER JOIN TP_Ramas On TP_Ramas.Id_Rama = TP_Versiones.Id_Rama) ")
            ' The inner join repeats each version once per document of its branch, and
            ' DISTINCT at the top folds those repeats back together. A branch with no document
            ' rows hides all its versions.
            oBuilder.Append(" INNER JOIN TP_Ramas_Documentos On TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama ")
            oBuilder.Append(" WHERE TP_Ramas.id_Trabajo_Profesional = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional))
            ' The branch, the branch-document link and the version must all have a NULL
            ' Fecha_Final, so one open document link is enough to keep a version listed.
            oBuilder.Append(" And TP_Ramas.Fecha_Final Is NULL ")
            oBuilder.Append(" And TP_Ramas_documentos.Fecha_Final Is NULL ")
            oBuilder.Append(" And TP_Versiones.fecha_final Is null ")
            ' An empty sOrdenValido leaves the ORDER BY without a direction, so the rows come
            ' back in ascending order, the SQL default.
            oBuilder.Append(" ORDER BY TP_Versiones.Id_Version " & sOrdenValido & " ")

            dbCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oBuilder = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Método que devuelve el comando para recuperar las versiones de un trabajo profesional
    ''' siempre y cuando las versiones y ramas estén activas, y no estén terminadas.
    ''' </summary>
    ''' <param name="iIdTrabajoProfesional">Identificador del trabajo profesional</param>
    ''' <returns>Objeto IDBCommand preparado para obtener las versiones</returns>
    Public Function dbCmdSelectVersionesTrabajoProfesional(ByVal iIdTrabajoProfesional As Int32) As IDbCommand

        Try

            ' Passing an empty string sends the query with no direction after ORDER BY, which
            ' gives ascending Id_Version.
            Return dbCmdSelectVersionesTrabajoProfesional(iIdTrabajoProfesional, "")

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Método que comprueba el gestor de base de datos empleado y devuelve el IdbcommandSQL o SQL Oledb en función de éstos.
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama de búsqueda</param>
    Public Function dbCmdSelectVersionesRama(ByVal iIdRama As Int32, ByVal bSoloActivas As Boolean, ByVal bExcluirsinEfecto As Boolean, ByVal iOrden As Byte) As IDbCommand


        Try


            ' Any provider other than SqlClient gets the OleDb variant. That variant builds
            ' its label with CStr and Mid, which are not T-SQL functions, so each SQL dialect
            ' needs its own text.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectVersionesRamaSqlServer(iIdRama, bSoloActivas, bExcluirsinEfecto, iOrden)
            Else
                Return dbCmdSelectVersionesRamaOleDb(iIdRama, bSoloActivas, bExcluirsinEfecto, iOrden)
            End If

        Catch ex As Exception

            ' Errors raised inside the provider-specific builders are logged there before they
            ' arrive here as LogSavedException. Any other error is logged here.
            If Not TypeOf ex Is LogSavedException Then
                LogServer.SaveErrorInLogFile(ex)
            End If
            Throw New LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Devuelve la Sql para recuperar las versiones correspondientes a una rama.
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama</param>
    ''' <param name="bSoloActivas">Opcional. Si True sólo devuelve las versiones no terminadas. False devuelve todas</param>
    ''' <param name="bExcluirsinEfecto">Opcional. Si True, solamente devuelve versiones no marcadas sin efecto. Por defecto: False</param>
    ''' <param name="iOrden">Opcional. Criterio de ordenación, usando los valores 0 ó 1. Por defecto: 0</param>
    ''' <returns>Objeto IDBCommand</returns>
    Public Function dbCmdSelectVersionesRamaSqlServer(ByVal iIdRama As Int32, ByVal bSoloActivas As Boolean, ByVal bExcluirsinEfecto As Boolean, ByVal iOrden As Byte) As IDbCommand

        Dim oQumQuery As IDbCommand
        Dim oBuilderSQL As StringBuilder

        Try

            oBuilderSQL = New StringBuilder

            ' CONVERT style 121 gives "yyyy-mm-dd hh:mi:ss.mmm", and VARCHAR(19) cuts it to
            ' whole seconds. For Numero_Version "3" the label is "3-" followed by those 19
            ' characters. With the default null concatenation setting, a NULL Numero_Version
            ' or fecha_consolidacion makes the whole label NULL.
            oBuilderSQL.Append(" Select DISTINCT  Id_Version, Numero_Version +'-'+ CONVERT(VARCHAR(19), fecha_consolidacion,121)  as IdentificadorVersion, Version, Numero_Version, Alias, Id_Version_Procedencia, Fecha_Consolidacion, Sin_Efecto, ")
            ' Fecha_Inicial and Fecha_Final are qualified with tp_versiones because the joined
            ' branch tables have columns with the same names.
            oBuilderSQL.Append(" Id_Expediente_Genera_Version, Id_Documento_Genera_Version, Codigo_Envio, tp_versiones.Fecha_Inicial, tp_versiones.Fecha_Final, ")
            oBuilderSQL.Append(" TP_Ramas.Id_Tipo_Rama as Id_Tipo_Rama, Tp_Ramas.Id_Rama as Id_Rama, Id_Expediente ")
            oBuilderSQL.Append(" FROM (TP_Versiones ")
            oBuilderSQL.Append(" INNER JOIN TP_Ramas ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama) ")
            ' The inner join with TP_Ramas_Documentos lists a version only if its branch has
            ' at least one document row. It also repeats the version once per document, which
            ' is why the SELECT uses DISTINCT.
            oBuilderSQL.Append(" INNER JOIN TP_Ramas_Documentos ON TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama ")
            oBuilderSQL.Append(" WHERE TP_Ramas.id_rama = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRama))
            'No es necesario restringir la búsqueda de versiones a las ramas activas
            If bSoloActivas Then
                ' Only the version's own end date is checked. With bSoloActivas False,
                ' versions that have already ended are listed too.
                oBuilderSQL.Append(" AND TP_Versiones.fecha_final is null ")
            End If
            If bExcluirsinEfecto Then
                oBuilderSQL.Append(" AND TP_Versiones.sin_efecto=0")
            End If

            If iOrden = 0 Then
                oBuilderSQL.Append(" ORDER BY TP_Versiones.Id_Version ")
            Else
                oBuilderSQL.Append(" ORDER BY TP_Versiones.Id_Version DESC")
            End If


            oQumQuery = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)

        Catch ex As Exception
            If Not oQumQuery Is Nothing Then
                oQumQuery.Dispose()
                oQumQuery = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oBuilderSQL = Nothing
        End Try

        Return oQumQuery

    End Function

    ''' <summary>
    ''' Devuelve la Sql para recuperar las versiones correspondientes a una rama.
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama</param>
    ''' <param name="bSoloActivas">Opcional. Si True sólo devuelve las versiones no terminadas. False devuelve todas</param>
    ''' <param name="bExcluirsinEfecto">Opcional. Si True, solamente devuelve versiones no marcadas sin efecto. Por defecto: False</param>
    ''' <param name="iOrden">Opcional. Criterio de ordenación, usando los valores 0 ó 1. Por defecto: 0</param>
    ''' <returns>Objeto IDBCommand</returns>
    Public Function dbCmdSelectVersionesRamaOleDb(ByVal iIdRama As Int32, ByVal bSoloActivas As Boolean, ByVal bExcluirsinEfecto As Boolean, ByVal iOrden As Byte) As IDbCommand

        Dim oQumQuery As IDbCommand
        Dim oBuilderSQL As StringBuilder

        Try

            oBuilderSQL = New StringBuilder

            ' Nombre starts with a space and takes characters 1 to 16 of the text form of
            ' fecha_consolidacion, since Mid is 1-based. For Numero_Version "3" and document
            ' 57, the label is " 3 - Consolidada desde Doc. 57 - " followed by those 16
            ' characters. The exact date text depends on the engine's regional format.
            oBuilderSQL.Append(" SELECT DISTINCT  Id_Version,  ' '+Numero_Version+' - Consolidada desde Doc. '+CStr(Id_Documento_Genera_Version) + ' - ' + mid(cstr(fecha_consolidacion),1,16) as Nombre , Version, Numero_Version, Alias, Id_Version_Procedencia, Fecha_Consolidacion, Sin_Efecto, ")
            ' Fecha_Inicial and Fecha_Final are qualified with tp_versiones because the joined
            ' branch tables have columns with the same names.
            oBuilderSQL.Append(" Id_Expediente_Genera_Version, Id_Documento_Genera_Version, Codigo_Envio, tp_versiones.Fecha_Inicial, tp_versiones.Fecha_Final, ")
            oBuilderSQL.Append(" TP_Ramas.Id_Tipo_Rama as Id_Tipo_Rama, Tp_Ramas.Id_Rama as Id_Rama, Id_Expediente ")
            oBuilderSQL.Append(" FROM (TP_Versiones ")
            oBuilderSQL.Append(" INNER JOIN TP_Ramas ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama) ")
            ' The inner join with TP_Ramas_Documentos lists a version only if its branch has
            ' at least one document row. It also repeats the version once per document, which
            ' is why the SELECT uses DISTINCT.
            oBuilderSQL.Append(" INNER JOIN TP_Ramas_Documentos ON TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama ")
            oBuilderSQL.Append(" WHERE TP_Ramas.id_rama = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRama))
            'No es necesario restringir la búsqueda de versiones a las ramas activas
            If bSoloActivas Then
                ' Only the version's own end date is checked. With bSoloActivas False,
                ' versions that have already ended are listed too.
                oBuilderSQL.Append(" AND TP_Versiones.fecha_final is null ")
            End If
            If bExcluirsinEfecto Then
                ' Keeps only versions whose sin_efecto is 0, the value written when a version
                ' is not marked void.
                oBuilderSQL.Append(" AND TP_Versiones.sin_efecto=0")
            End If

            ' Only 0 sorts ascending. Any other Byte value from 1 to 255 sorts descending.
            If iOrden = 0 Then
                oBuilderSQL.Append(" ORDER BY TP_Versiones.Id_Version ")
            Else
                oBuilderSQL.Append(" ORDER BY TP_Versiones.Id_Version DESC")
            End If


            oQumQuery = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)

        Catch ex As Exception
            If Not oQumQuery Is Nothing Then
                oQumQuery.Dispose()
                oQumQuery = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oBuilderSQL = Nothing
        End Try

        Return oQumQuery

    End Function


    ''' <summary>
    ''' Recupera la relación entre tipos de rama y de documentos genéricos
    ''' </summary>
    Public Function dbCmdSelectRamasTiposDocumentos() As IDbCommand
        Dim oQumQuery As IDbCommand
        Dim oBuilderSQL As StringBuilder

        Try

            oBuilderSQL = New StringBuilder
            oBuilderSQL.Append("SELECT Tipos_TP_Ramas.Id_Tipo_Rama, Tipos_TP_Ramas.Descripcion, Tipos_TP_Ramas.Descripcion_Corta, Tipos_TP_Ramas.Fecha_Inicial, Tipos_TP_Ramas.Fecha_Final, Tipos_TP_Secciones_Documentos.Id_Tipo_Documento_Titulo ")
            ' The joins go from branch type to group, then to section, then to the section's
            ' document type. A branch type with no such chain does not appear.
            oBuilderSQL.Append(" FROM (tipos_tp_ramas INNER JOIN ((tipos_tp_agrupaciones INNER JOIN tipos_tp_agrupaciones_secciones ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_agrupaciones_secciones.Id_Tipo_Agrupacion) ")
            oBuilderSQL.Append(" INNER JOIN tipos_tp_ramas_agrupaciones ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_ramas_agrupaciones.Id_Tipo_Agrupacion) ")
            oBuilderSQL.Append(" ON tipos_tp_ramas.Id_Tipo_Rama = tipos_tp_ramas_agrupaciones.Id_Tipo_Rama) INNER JOIN Tipos_tp_Secciones_Documentos ")
            oBuilderSQL.Append(" ON tipos_tp_agrupaciones_secciones.Id_Tipo_Seccion = Tipos_tp_Secciones_Documentos.Id_Tipo_Seccion ")
            ' Only section-document rows without an end date are kept. Branch types are not
            ' filtered by date, and their Fecha_Final is returned for the caller to check.
            ' With no DISTINCT, a pair reachable through several groups or sections appears
            ' once per path.
            oBuilderSQL.Append("WHERE Tipos_TP_Secciones_Documentos.Fecha_Final IS NULL")
            oQumQuery = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)
        Catch ex As Exception
            If Not oQumQuery Is Nothing Then
                oQumQuery.Dispose()
                oQumQuery = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oBuilderSQL = Nothing
        End Try

        Return oQumQuery

    End Function


    ''' <summary>
    ''' Genera un comando para la inserción de un nuevo trabajo profesional
    ''' </summary>
    ''' <param name="iIdTrabajoProfesional">Identificador del trabajo profesional</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)</param>
    ''' <returns>Objeto IDBCommand</returns>
    ''' <remarks>La fecha final  y vinculantes no se define ya que se deja su valor predeterminado en nulo</remarks>
    Public Function dbCmdInsertarTrabajoProfesional(ByVal iIdTrabajoProfesional As Int32, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oQueryBuilder As StringBuilder

        Try
            oQueryBuilder = New StringBuilder
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oQueryBuilder.Append("INSERT INTO TP_Trabajos_Profesionales (Id_Trabajo_Profesional, Codigo_Trabajo_Profesional, fecha_inicial, Fecha_Final " & sAuditColumns)
            oQueryBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional) & " ")
            ' Codigo_Trabajo_Profesional is always inserted as NULL.
            oQueryBuilder.Append(", NULL ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(DateAndTime.Now))
            ' A NULL Fecha_Final marks the work as open. Queries that filter on "Fecha_Final
            ' Is NULL" depend on this.
            oQueryBuilder.Append(", NULL ")
            oQueryBuilder.Append(" " & sAuditColumnsValues)
            oQueryBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oQueryBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oQueryBuilder = Nothing
        End Try

        Return dbCommand
    End Function
    ''' <summary>
    ''' Genera un comando para la inserción de un nuevo trabajo profesional en un expediente
    ''' </summary>
    ''' <param name="iIdTrabajoProfesional">Identificador del trabajo profesional</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)</param>
    ''' <returns>Objeto IDBCommand</returns>
    ''' <remarks>La fecha final  y vinculantes no se define ya que se deja su valor predeterminado en nulo</remarks>
    Public Function dbCmdInsertarTrabajoProfesionalExpediente(ByVal iIdTrabajoProfesional As Int32, ByVal iIdExpediente As Int32, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oQueryBuilder As StringBuilder

        Try
            oQueryBuilder = New StringBuilder
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oQueryBuilder.Append("INSERT INTO TP_Trabajos_Profesionales_Expedientes (Id_Trabajo_Profesional, Id_Expediente, fecha_inicial, Fecha_Final " & sAuditColumns)
            oQueryBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(DateAndTime.Now))
            ' A NULL Fecha_Final keeps the link between work and expediente open.
            oQueryBuilder.Append(", NULL ")
            oQueryBuilder.Append(" " & sAuditColumnsValues)
            oQueryBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oQueryBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oQueryBuilder = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Genera un comando para la inserción de una nueva rama
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama</param>
    ''' <param name="iIdTrabajoProfesional">Identificador del Trabajo Profesional</param>
    ''' <param name="sNumeroRama">Numeración consecutiva vinculante con el número de expediente</param>
    ''' <param name="iIdTipoRama">Identificador del tipo de rama</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)</param>
    ''' <returns>Objeto IDBCommand</returns>
    ''' <remarks>La fecha final no se define ya que se deja su valor predeterminado en nulo</remarks>
    Public Function dbCmdInsertarTrabajoProfesionalRama(ByVal iIdRama As Int32, ByVal iIdTrabajoProfesional As Int32, ByVal sNumeroRama As String, ByVal iIdTipoRama As Int32, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oQueryBuilder As StringBuilder

        Try
            oQueryBuilder = New StringBuilder
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oQueryBuilder.Append("INSERT INTO TP_Ramas (Id_Rama, Id_Trabajo_Profesional, Numero_Rama, Id_Tipo_Rama, fecha_inicial, Fecha_Final " & sAuditColumns)
            oQueryBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRama) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional) & " ")
            ' sNumeroRama is written as a string literal.
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroRama) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoRama) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(DateAndTime.Now))
            ' A NULL Fecha_Final leaves the branch open, so it is listed when bMostrarTodas is
            ' False and its versions pass the branch filter in the version query by work.
            oQueryBuilder.Append(", NULL ")
            oQueryBuilder.Append(" " & sAuditColumnsValues)
            oQueryBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oQueryBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oQueryBuilder = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Genera un comando para la inserción de una nuevo expediente-rama-documento
    ''' </summary>
    ''' <param name="iIdRama">Identificador de la rama</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)</param>
    ''' <returns>Objeto IDBCommand</returns>
    ''' <remarks>La fecha final no se define ya que se deja su valor predeterminado en nulo</remarks>
    Public Function dbCmdInsertarTrabajoProfesionalRamaDocumento(ByVal iIdRama As Int32, ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand
        Dim oQueryBuilder As StringBuilder

        Try
            oQueryBuilder = New StringBuilder
            Dim sAuditColumns As String = ""
            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' No Fecha_Final is listed, so the link is created open. The version queries by
            ' work need such an open link to list the branch's versions.
            oQueryBuilder.Append("INSERT INTO TP_Ramas_Documentos (Id_Rama, Id_Expediente, Id_Documento, fecha_inicial " & sAuditColumns)
            oQueryBuilder.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdRama) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oQueryBuilder.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(DateAndTime.Now))
            oQueryBuilder.Append(" " & sAuditColumnsValues)
            oQueryBuilder.Append(") ")

            dbCommand = Database.Item("DBCentral").NewCommand(oQueryBuilder.ToString)

        Catch ex As Exception
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oQueryBuilder = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Genera un comando para la actualización de la rama a la que pertenece un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdTipoRama">Identificador del tipo de la rama</param>
    ''' <param name="oAuditValues">Argumento opcional.Vector que contiene los valores para las columnas de auditoría 
    ''' (Di_Alta,Id_Usuario_Alta,Di_Modifica,Id_Usuario_Modifica,Di_Baja,Id_Usuario_Baja)</param>
    ''' <returns>Objeto IDBCommand</returns>
    ''' <remarks>Sólo se actualiza el Id_Tipo_Rama de la tabla DOCUMENTOS</remarks>
    Friend Function dbCmdUpdateDocumentoTipoRama(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdTipoRama As Int32, ByVal oAuditValues() As Object) As IDbCommand

        Dim oBuilderSQL As StringBuilder
        Dim oCommand As IDbCommand

        Try

            Dim sAuditColumnsValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumnsValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' 766 is only the starting capacity, and the builder grows if the text is longer.
            oBuilderSQL = New StringBuilder(766)
            ' Only Id_Tipo_Rama and the audit columns change. The row is found by the
            ' expediente and documento identifiers together.
            oBuilderSQL.Append("UPDATE documentos SET Id_Tipo_Rama = ")
            oBuilderSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoRama))
            ' Only a space is put before the audit fragment. Any comma separating it from
            ' Id_Tipo_Rama has to come inside the fragment itself.
            oBuilderSQL.Append(" " & sAuditColumnsValues)
            oBuilderSQL.Append(" ")
            oBuilderSQL.Append("WHERE id_expediente = ")
            oBuilderSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilderSQL.Append(" AND id_documento = ")
            oBuilderSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilderSQL.ToString)

        Catch ex As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oBuilderSQL = Nothing
        End Try

        Return oCommand
    End Function

End Module
