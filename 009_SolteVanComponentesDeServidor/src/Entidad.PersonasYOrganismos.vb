' Reads and writes central-database records for entities and their person, organismo, profesional,
' encargante and owner links, all through the DBCentral connection and command builders from
' Consultas. The read path builds a parenthesised id list and loads the Entidad table. It then
' splits the ids by entity type into further queries and adds domicilio, mail and telephone tables
' to the same DataSet. Most write methods attach their commands to a transaction the caller owns,
' so commit and rollback happen outside them; the first InsertPersona overload instead groups its
' own three inserts in one ExecuteTransaction call. Every method logs unexpected errors and
' rethrows them as LogSavedException, while an already-logged LogSavedException passes through
' unchanged.
Imports Generic
Imports Generic.Databases
Imports Generic.Exceptions
Imports Generic.Log
Imports Generic.Resources

Partial Public Class Entidad
    Inherits MarshalByRefObject

#Region "CSW - Read"
    ''' <summary>
    ''' Recupera de Base de datos central las entidades que se corresponden con los identificadores pasados como parámetro
    ''' </summary>
    ''' <returns>DataSet con las Entidades: Organismos, Personas, Domicilios, Telefonos y Mails</returns>
    Public Function GetEntidadesCSW(listIdEntidades As IList) As DataSet
        ' Each list starts as an open parenthesis. Ids are appended with a trailing comma, and the
        ' last comma is later cut and replaced by the closing parenthesis, so ids 3 and 8 become
        ' "(3,8)". A list still of length 1 means no id was added.
        Dim sIdsPersonas As String = "("
        Dim sIdsOrganismos As String = "("
        Dim sIdsColegiados As String = "("
        Dim sIdsEntidades As String = "("
        ' Each element of the IList is converted to Integer. The list needs at least one id: with
        ' none there is no comma, the Substring below receives a negative length and fails, and
        ' the caller gets a LogSavedException.
        For Each iIdEntidad As Integer In listIdEntidades
            sIdsEntidades += iIdEntidad.ToString() + ","
        Next
        sIdsEntidades = sIdsEntidades.Substring(0, sIdsEntidades.LastIndexOf(",")) + ")"
        Try
            Dim dsetDatos As New DataSet
            Dim dbcmdComand As IDbCommand
            ' The first query fills the table named Entidad, and its rows decide which of the
            ' per-type queries run next.
            dbcmdComand = Consultas.dbCmdSelectEntidadesCSW(sIdsEntidades)
            Using dbcmdComand
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdComand, dsetDatos, "Entidad")
            End Using

            ' The dependent tables are filled only when the first query produced a table;
            ' otherwise the DataSet is returned without them.
            If Not dsetDatos Is Nothing AndAlso dsetDatos.Tables.Count > 0 Then
                ' Recupero los identificadores de cada tabla para acotar las siguientes queries
                For Each drEntidades As DataRow In dsetDatos.Tables("Entidad").Rows
                    ' Rows are classified by Id_Tipo_Entidad. Personas and Organismo go to their
                    ' own lists and every other type goes to the colegiados list, so rows with ids
                    ' 5, 7 and 9 of those three kinds end as "(5)", "(7)" and "(9)".
                    If drEntidades("Id_Tipo_Entidad") = Constantes.TiposEntidades.Personas Then
                        sIdsPersonas &= drEntidades("Id_Entidad") & ","
                    ElseIf drEntidades("Id_Tipo_Entidad") = Constantes.TiposEntidades.Organismo Then
                        sIdsOrganismos &= drEntidades("Id_Entidad") & ","
                    Else
                        sIdsColegiados &= drEntidades("Id_Entidad") & ","
                    End If
                Next
                ' A length above 1 means at least one id was appended. When none was, an empty
                ' Personas table is added instead, so a caller can look the table up by name
                ' whichever types came back.
                If sIdsPersonas.Length > 1 Then
                    sIdsPersonas = sIdsPersonas.Substring(0, sIdsPersonas.LastIndexOf(",")) + ")"
                    Dim dbcmdCommandPersonas As IDbCommand
                    dbcmdCommandPersonas = Consultas.dbCmdSelectPersonasCSW(sIdsPersonas)
                    Using dbcmdCommandPersonas
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmdCommandPersonas, dsetDatos, "Personas")
                    End Using
                Else
                    dsetDatos.Tables.Add(New DataTable("Personas"))
                End If

                ' Recupero organismos
                If sIdsOrganismos.Length > 1 Then
                    ' Same trimming and empty-table fallback as for personas, here filling the
                    ' Organismos table.
                    sIdsOrganismos = sIdsOrganismos.Substring(0, sIdsOrganismos.LastIndexOf(",")) + ")"
                    Dim dbcmdCommandOrganismos As IDbCommand
                    dbcmdCommandOrganismos = Consultas.dbCmdSelectOrganismosCSW(sIdsOrganismos)
                    Using dbcmdCommandOrganismos
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmdCommandOrganismos, dsetDatos, "Organismos")
                    End Using
                Else
                    dsetDatos.Tables.Add(New DataTable("Organismos"))
                End If
                ' Recupero Colegiados
                If sIdsColegiados.Length > 1 Then
                    ' Same trimming and empty-table fallback again, for every entity whose type
                    ' was neither persona nor organismo.
                    sIdsColegiados = sIdsColegiados.Substring(0, sIdsColegiados.LastIndexOf(",")) + ")"
                    Dim dbcmdComandColegiados As IDbCommand
                    dbcmdComandColegiados = Consultas.dbCmdSelectColegiadosCSW(sIdsColegiados)
                    Using dbcmdComandColegiados
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmdComandColegiados, dsetDatos, "Colegiados")
                    End Using
                Else
                    dsetDatos.Tables.Add(New DataTable("Colegiados"))
                End If

                If sIdsEntidades.Length > 1 Then
                    Dim oEntidad As New Entidad
                    ' Domicilios, mails and telephones are read for all requested ids rather than
                    ' the per-type lists, with idioma 2. Each helper adds its own named table to
                    ' the same DataSet passed by reference.
                    oEntidad.GetDomiciliosEntidades(sIdsEntidades, dsetDatos, 2)
                    oEntidad.GetMailsEntidades(sIdsEntidades, dsetDatos, 2)
                    oEntidad.GetTelefonosEntidades(sIdsEntidades, dsetDatos, 2)
                Else
                    dsetDatos.Tables.Add(New DataTable("Domicilios"))
                    dsetDatos.Tables.Add(New DataTable("Mails"))
                    dsetDatos.Tables.Add(New DataTable("Telefonos"))
                End If

            End If


            ' The result holds Entidad and, when that first table was produced, Personas,
            ' Organismos, Colegiados, Domicilios, Mails and Telefonos, some of them possibly
            ' empty.
            Return dsetDatos
        Catch exLog As LogSavedException
            ' An exception that was already logged passes through unchanged so it is not logged
            ' twice. Any other error is written to the log file and replaced by a new
            ' LogSavedException, so callers see no original message.
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Recupera un DataSet con los domicilios los Id_Entidad que le llegan por parametros (sIdsEntidades)
    ''' </summary>
    Public Sub GetDomiciliosEntidades(ByVal sIdsEntidades As String, ByRef dSetDatos As DataSet, ByVal iIdIdioma As Integer)
        ' Declared outside Try so Finally can dispose it; it stays Nothing if building the command
        ' throws.
        Dim dbcmdComando As IDbCommand = Nothing

        Try
            ' When called from GetEntidadesCSW, sIdsEntidades is the parenthesised list built
            ' there, such as "(3,8)".
            dbcmdComando = Consultas.dbCmdSelectDomiciliosCompleto(sIdsEntidades, iIdIdioma)
            ' Unlike the mail and telephone reads, this call passes two extra arguments, False and
            ' 300000, to GetDataSetFromQuery; the rows land in a table named Domicilios.
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdComando, dSetDatos, "Domicilios", False, 300000)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Disposal runs both on success and on failure, and the Nothing check covers a failure
            ' while the command was being built.
            If Not dbcmdComando Is Nothing Then
                dbcmdComando.Dispose()
                dbcmdComando = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recupera un DataSet con los Mails los Id_Entidad que le llegan por parametros (sIdsEntidades)
    ''' </summary>
    Public Sub GetMailsEntidades(ByVal sIdsEntidades As String, ByRef dSetDatos As DataSet, ByVal iIdIdioma As Integer)
        Dim dbcmdComando As IDbCommand = Nothing

        Try
            ' Same pattern as the domicilios read, filling a table named Mails without the extra
            ' arguments.
            dbcmdComando = Consultas.dbCmdSelectMails(sIdsEntidades, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdComando, dSetDatos, "Mails")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdComando Is Nothing Then
                dbcmdComando.Dispose()
                dbcmdComando = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recupera un DataSet con los telefonos los Id_Entidad que le llegan por parametros (sIdsEntidades)
    ''' </summary>
    Public Sub GetTelefonosEntidades(ByVal sIdsEntidades As String, ByRef dSetDatos As DataSet, ByVal iIdIdioma As Integer)
        Dim dbcmdComando As IDbCommand = Nothing

        Try
            ' Same pattern again, filling a table named Telefonos.
            dbcmdComando = Consultas.dbCmdSelectTelefonos(sIdsEntidades, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdComando, dSetDatos, "Telefonos")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdComando Is Nothing Then
                dbcmdComando.Dispose()
                dbcmdComando = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "WebECO - CRUD"
    ''' <summary>
    ''' Creates a person entity without a caller transaction. It takes a new id, builds the entity,
    ''' person and NIF inserts sharing the same audit fragments, runs them together through
    ''' ExecuteTransaction and returns the new id.
    ''' </summary>
    Public Function InsertPersona(ByVal sNif As String, _
                                           ByVal sNombre As String, _
                                           ByVal sApellido1 As String, _
                                           ByVal sApellido2 As String, _
                                           ByVal dtNacimiento As Date, _
                                           ByVal sSexo As String, _
                                           ByVal bEmpleado As Boolean, _
                                           ByVal bArquitecto As Boolean, _
                                           ByVal bEncargante As Boolean, _
                                           ByVal sObservaciones As String, _
                                           ByVal sUsuario As String) As Integer

        Dim dbCommandInsertEntidades As IDbCommand = Nothing
        Dim dbCommandInsertPersona As IDbCommand = Nothing
        Dim dbCommandInsertNuevoNIF As IDbCommand = Nothing

        ' Declared with upper bound 2, so the array holds exactly the three insert commands at
        ' indices 0 to 2.
        Dim arrDbCommand(2) As IDbCommand
        Dim oEntidad As Entidad
        Try

            ' The user name is the only argument handed to the audit value builder.
            Dim args() As Object = {sUsuario}

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""
            ' Audit column and value fragments are filled only when the audit columns are present;
            ' otherwise both stay empty strings and go to the insert builders as such.
            If (Audit.IsAuditColumnsPresent) Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(args)
            End If

            oEntidad = New Entidad
            ' The new id is obtained before any insert is built and is shared by all three rows.
            Dim iIdEntidad As Integer = oEntidad.GetNextIdEntidad()

            'Inserto la entidad en CENTENTIDADES
            dbCommandInsertEntidades = Consultas.dbCmdInsertEntidades(iIdEntidad, Constantes.TiposEntidades.Personas, sNif, _
                                                                      sAuditColumns, sAuditValues, sObservaciones)

            'Inserto en centnifs los nif insertados en el club que son nuevos
            dbCommandInsertNuevoNIF = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNif, Now, sAuditColumns, sAuditValues)

            'Inserto la persona en CENTPERSONAS
            dbCommandInsertPersona = Consultas.dbCmdInsertPersonas(iIdEntidad, sNombre, sApellido1, sApellido2, dtNacimiento, sSexo, _
                                                                   bEmpleado, bArquitecto, bEncargante, sAuditColumns, sAuditValues)
            ' The array order is entity, person, NIF, which is the order given to
            ' ExecuteTransaction rather than the order in which the commands were built.
            arrDbCommand(0) = dbCommandInsertEntidades
            arrDbCommand(1) = dbCommandInsertPersona
            arrDbCommand(2) = dbCommandInsertNuevoNIF

            ' The three inserts are grouped in this single ExecuteTransaction call on DBCentral
            ' instead of a transaction supplied by the caller.
            Database.Item("DBCentral").ExecuteTransaction(arrDbCommand)

            ' The id is returned only after ExecuteTransaction finishes without throwing.
            Return iIdEntidad

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing

            ' Each command that was built is disposed here, whether the transaction succeeded or
            ' failed.
            If Not dbCommandInsertEntidades Is Nothing Then
                dbCommandInsertEntidades.Dispose()
                dbCommandInsertEntidades = Nothing
            End If

            If Not dbCommandInsertPersona Is Nothing Then
                dbCommandInsertPersona.Dispose()
                dbCommandInsertPersona = Nothing
            End If

            If Not dbCommandInsertNuevoNIF Is Nothing Then
                dbCommandInsertNuevoNIF.Dispose()
                dbCommandInsertNuevoNIF = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Same person insert as the overload above, but each command is bound to the caller's
    ''' transaction and executed one at a time, so committing or rolling back is left to whoever
    ''' owns dbTrans.
    ''' </summary>
    Public Function InsertPersona(ByVal dbTrans As System.Data.IDbTransaction, ByVal sNif As String, _
                                               ByVal sNombre As String, _
                                               ByVal sApellido1 As String, _
                                               ByVal sApellido2 As String, _
                                               ByVal dtNacimiento As Date, _
                                               ByVal sSexo As String, _
                                               ByVal bEmpleado As Boolean, _
                                               ByVal bArquitecto As Boolean, _
                                               ByVal bEncargante As Boolean, _
                                               ByVal sObservaciones As String, _
                                               ByVal sUsuario As String) As Integer

        Dim dbCommandInsertEntidades As IDbCommand = Nothing
        Dim dbCommandInsertPersona As IDbCommand = Nothing
        Dim dbCommandInsertNuevoNIF As IDbCommand = Nothing

        Dim oEntidad As Entidad
        Try

            Dim args() As Object = {sUsuario}
            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""
            If (Audit.IsAuditColumnsPresent) Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(args)
            End If


            oEntidad = New Entidad
            Dim iIdEntidad As Integer = oEntidad.GetNextIdEntidad()

            'Inserto la entidad en CENTENTIDADES
            dbCommandInsertEntidades = Consultas.dbCmdInsertEntidades(iIdEntidad, Constantes.TiposEntidades.Personas, _
                                                                      sNif, sAuditColumns, sAuditValues, sObservaciones)
            ' Every command is bound to dbTrans before any of them runs.
            dbCommandInsertEntidades.Transaction = dbTrans

            'Inserto en centnifs los nif insertados en el club que son nuevos
            dbCommandInsertNuevoNIF = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNif, Now, sAuditColumns, sAuditValues)
            dbCommandInsertNuevoNIF.Transaction = dbTrans

            'Inserto la persona en CENTPERSONAS
            dbCommandInsertPersona = Consultas.dbCmdInsertPersonas(iIdEntidad, sNombre, sApellido1, sApellido2, _
                                                                   dtNacimiento, sSexo, _
                                                                   bEmpleado, bArquitecto, bEncargante, sAuditColumns, sAuditValues)
            dbCommandInsertPersona.Transaction = dbTrans


            ' The inserts run in the order entity, person, NIF. A failure in any one leaves the
            ' earlier ones pending in dbTrans for the caller to roll back.
            Database.Item("DBCentral").ExecuteQuery(dbCommandInsertEntidades)
            Database.Item("DBCentral").ExecuteQuery(dbCommandInsertPersona)
            Database.Item("DBCentral").ExecuteQuery(dbCommandInsertNuevoNIF)

            ' No commit happens in this method, so the returned id refers to rows that become
            ' permanent only when the caller commits.
            Return iIdEntidad

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing
            If Not dbCommandInsertEntidades Is Nothing Then
                dbCommandInsertEntidades.Dispose()
                dbCommandInsertEntidades = Nothing
            End If

            If Not dbCommandInsertPersona Is Nothing Then
                dbCommandInsertPersona.Dispose()
                dbCommandInsertPersona = Nothing
            End If

            If Not dbCommandInsertNuevoNIF Is Nothing Then
                dbCommandInsertNuevoNIF.Dispose()
                dbCommandInsertNuevoNIF = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts only the organismo row for an entity id that already exists, within the caller's
    ''' transaction.
    ''' </summary>
    Public Sub InsertarOrganismo(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoOrganismo As Integer, ByVal sNombre As String, ByVal sUsuario As String)
        Dim dbCommandInsertOrganismos As IDbCommand = Nothing

        Try
            ' The user name goes straight to the query builder instead of through the audit column
            ' fragments used by the entity inserts.
            dbCommandInsertOrganismos = Consultas.dbCmdInsertOrganismos(iIdEntidad, sNombre, iIdTipoOrganismo, sUsuario)
            dbCommandInsertOrganismos.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCommandInsertOrganismos)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandInsertOrganismos Is Nothing Then
                dbCommandInsertOrganismos.Dispose()
                dbCommandInsertOrganismos = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Updates the entity row and then the organismo row for the same id, both in the caller's
    ''' transaction.
    ''' </summary>
    Public Sub UpdateOrganismo(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEntidad As Integer,
                                ByVal iIdTipoOrganismo As Integer, ByVal sNombre As String, ByVal sObservaciones As Object, ByVal sUsuario As String)
        Dim dbCommandUpdate As IDbCommand = Nothing

        Try

            ' An empty observaciones string becomes DBNull, so the entity row stores a database
            ' null instead of empty text; other values pass through as given.
            If sObservaciones = "" Then
                sObservaciones = DBNull.Value
            End If

            dbCommandUpdate = Consultas.dbCmdUpdateEntidades(iIdEntidad, sObservaciones, sUsuario)
            dbCommandUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCommandUpdate)

            ' The first command is disposed before the variable is reused for the organismo
            ' update, so Finally disposes only the second one.
            dbCommandUpdate.Dispose()
            dbCommandUpdate = Consultas.dbCmdUpdateOrganismos(iIdEntidad, sNombre, iIdTipoOrganismo, sUsuario)
            dbCommandUpdate.Transaction = dbTrans
            ' Row counts from both updates are ignored, so an id with no matching rows still
            ' completes without error.
            Database.Item("DBCentral").ExecuteQuery(dbCommandUpdate)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandUpdate Is Nothing Then
                dbCommandUpdate.Dispose()
                dbCommandUpdate = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Updates a profesional's type and colegiado number within the caller's transaction and
    ''' reports whether any row changed.
    ''' </summary>
    Public Function UpdateProfesional(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdProfesional As Integer,
                                      ByVal iIdTipoProfesional As Integer, ByVal sNumColegiado As String, ByVal sUsuario As String) As Boolean


        Dim dbRow As DataRow
        Try
            Dim dbCommandUpdateProfesionales As IDbCommand = Consultas.dbCmdUpdateProfesionales(iIdProfesional,
                iIdTipoProfesional, sNumColegiado, sUsuario)
            Using dbCommandUpdateProfesionales
            dbCommandUpdateProfesionales.Transaction = dbTrans
            Dim iReturn As Integer = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdateProfesionales)
            ' Returning inside Using still disposes the command. True means at least one row
            ' matched the id; 0 rows gives False, not an exception.
            Return iReturn > 0
            End Using

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Updates an encargante's type within the caller's transaction; True means at least one row
    ''' was changed.
    ''' </summary>
    Public Function UpdateEncargante(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEncargante As Integer,
                                      ByVal iIdTipoEncargante As Integer, ByVal sUsuario As String) As Boolean


        Dim dbRow As DataRow
        Try
            Dim dbCommandUpdateEncargantes As IDbCommand = Consultas.dbCmdUpdateEncargantes(iIdEncargante,
                iIdTipoEncargante, sUsuario)
            Using dbCommandUpdateEncargantes
            dbCommandUpdateEncargantes.Transaction = dbTrans
            Dim iReturn As Integer = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdateEncargantes)
            Return iReturn > 0
            End Using

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Tells whether an encargante with this id exists, by reading a count from the database.
    ''' </summary>
    Private Function ExisteEncargante(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEncargante As Integer) As Boolean

        Dim bExisteEncargante As Boolean
        Try
            Dim dbCommandSelectCountEncargante As IDbCommand = Consultas.dbCmdSelectCountEncargante(iIdEncargante)
            Using dbCommandSelectCountEncargante
            ' The transaction is attached only when one is given, so the check also runs on its
            ' own when passed Nothing.
            If Not dbTrans Is Nothing Then
                dbCommandSelectCountEncargante.Transaction = dbTrans
            End If
            ' The scalar is taken as a count: any value above 0, such as 1 or 2, means the
            ' encargante exists, and 0 leaves the flag False.
            Dim iReturn As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCommandSelectCountEncargante))
            If iReturn > 0 Then bExisteEncargante = True
            End Using

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bExisteEncargante
    End Function

    ''' <summary>
    ''' Inserts an encargante row only when none exists for the id, optionally within the caller's
    ''' transaction.
    ''' </summary>
    Public Sub InsertEncargante(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEncargante As Integer,
                                ByVal iIdTipoEncargante As Integer, ByVal sUsuario As String)
        Dim dbRow As DataRow
        Dim dbCommandInsertEncargante As IDbCommand = Nothing

        Try
            ' When the encargante already exists nothing is built or executed, so a repeated call
            ' has no effect.
            If Not ExisteEncargante(dbTrans, iIdEncargante) Then
                dbCommandInsertEncargante = Consultas.dbCmdInsertEncargantes(iIdEncargante, iIdTipoEncargante, sUsuario)
                If Not dbTrans Is Nothing Then
                    dbCommandInsertEncargante.Transaction = dbTrans
                End If
                Try
                    Database.Item("DBCentral").ExecuteQuery(dbCommandInsertEncargante)
                Catch ex As Exception
                    ' A unique-key violation is swallowed, so a row inserted by someone else
                    ' between the existence check and this insert counts as success. Any other
                    ' error goes to the outer catch and is logged.
                    If Not Database.Item("DBCentral").CheckErrorNumber(ex, Generic.Databases.DBProvider.ErrorTypes.UniqueKeyViolated) Then
                        Throw ex
                    End If
                End Try
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandInsertEncargante Is Nothing Then
                dbCommandInsertEncargante.Dispose()
                dbCommandInsertEncargante = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates the entity and organismo rows in the caller's transaction and returns True only when
    ''' both updates changed rows.
    ''' </summary>
    Public Function UpdateOrganismo(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, _
                                     ByVal sNif As String, _
                                     ByVal sNombre As String, _
                                     ByVal iIdTipoEncargante As Integer, _
                                     ByVal sObservaciones As String, ByVal sUsuario As String) As Boolean
        Dim dbCommandUpdateEntidades As IDbCommand = Nothing
        Dim dbCommandUpdateOrganismos As IDbCommand = Nothing
        Try


            ' Observaciones are passed as given, without the empty-to-DBNull conversion of the
            ' other UpdateOrganismo overload.
            dbCommandUpdateEntidades = Consultas.dbCmdUpdateEntidades(iIdEntidad, sObservaciones, sUsuario)
            dbCommandUpdateEntidades.Transaction = dbTrans

            ' The value named iIdTipoEncargante is passed to the builder as the organismo type.
            dbCommandUpdateOrganismos = Consultas.dbCmdUpdateOrganismos(iIdEntidad, sNombre, iIdTipoEncargante, sUsuario)
            dbCommandUpdateOrganismos.Transaction = dbTrans

            Dim iReturn As Integer = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdateEntidades)
            ' The organismo update runs only when the entity update changed a row. For example,
            ' entity 1 row and organismo 0 rows gives False; entity 0 rows skips the second update
            ' and also gives False.
            If iReturn > 0 Then
                iReturn = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdateOrganismos)
            End If

            Return iReturn > 0

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandUpdateEntidades Is Nothing Then
                dbCommandUpdateEntidades.Dispose()
                dbCommandUpdateEntidades = Nothing
            End If

            If Not dbCommandUpdateOrganismos Is Nothing Then
                dbCommandUpdateOrganismos.Dispose()
                dbCommandUpdateOrganismos = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Updates the entity row and then the person row for one id within the caller's transaction,
    ''' returning True only when both changed rows.
    ''' </summary>
    Public Function UpdatePersona(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, _
                                                ByVal sNif As String, _
                                                ByVal sNombre As String, _
                                                ByVal sApellido1 As String, _
                                                ByVal sApellido2 As String, _
                                               ByVal dtNacimiento As Date, _
                                               ByVal sSexo As String, _
                                               ByVal bEmpleado As Boolean, _
                                               ByVal bArquitecto As Boolean, _
                                               ByVal bEncargante As Boolean, _
                                               ByVal sObservaciones As String, ByVal sUsuario As String) As Boolean

        Dim dbCommandUpdateEntidades As IDbCommand = Nothing
        Dim dbCommandUpdatePersonas As IDbCommand = Nothing

        Dim iReturn As Integer = 0
        Try


            dbCommandUpdateEntidades = Consultas.dbCmdUpdateEntidades(iIdEntidad, sObservaciones, sUsuario)
            dbCommandUpdateEntidades.Transaction = dbTrans

            dbCommandUpdatePersonas = Consultas.dbCmdUpdatePersonas(iIdEntidad, sNombre,
                            sApellido1, sApellido2, dtNacimiento, sSexo, bEmpleado, bArquitecto, bEncargante, sUsuario)
            dbCommandUpdatePersonas.Transaction = dbTrans

            iReturn = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdateEntidades)

            ' As in UpdateOrganismo, the person update is skipped when the entity update matched
            ' no row, and the count from the last statement run decides the result.
            If iReturn > 0 Then
                iReturn = Database.Item("DBCentral").ExecuteQuery(dbCommandUpdatePersonas)
            End If

            Return iReturn > 0

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandUpdateEntidades Is Nothing Then
                dbCommandUpdateEntidades.Dispose()
                dbCommandUpdateEntidades = Nothing
            End If

            If Not dbCommandUpdatePersonas Is Nothing Then
                dbCommandUpdatePersonas.Dispose()
                dbCommandUpdatePersonas = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates an organismo entity inside the caller's transaction: it takes a new id and inserts
    ''' the entity, organismo and NIF rows, then returns that id without committing.
    ''' </summary>
    Public Function InsertOrganismo(ByVal dbTrans As System.Data.IDbTransaction, ByVal sNIF As String,
                                    ByVal sNombre As String, ByVal iIdTipoOrganismo As Integer, ByVal sObservaciones As String, ByVal sUsuario As String) As Integer

        Dim dbCommandInsertEntidades As IDbCommand = Nothing
        Dim dbCommandInsertOrganismos As IDbCommand = Nothing
        Dim dbCommandInsertNuevoNIF As IDbCommand = Nothing

        Dim oEntidad As Entidad
        Try
            Dim args() As Object = {sUsuario}

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""
            If (Audit.IsAuditColumnsPresent) Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(args)
            End If


            oEntidad = New Entidad
            Dim iIdEntidad As Integer = oEntidad.GetNextIdEntidad()

            'Inserto la entidad en CENTENTIDADES
            dbCommandInsertEntidades = Consultas.dbCmdInsertEntidades(iIdEntidad, Constantes.TiposEntidades.Organismo, sNIF, sAuditColumns, sAuditValues, sObservaciones)
            dbCommandInsertEntidades.Transaction = dbTrans

            ' The row counts are stored but never checked, so failures surface only as exceptions.
            Dim iReturn As Integer = Database.Item("DBCentral").ExecuteQuery(dbCommandInsertEntidades)

            dbCommandInsertOrganismos = Consultas.dbCmdInsertOrganismos(iIdEntidad, sNombre, iIdTipoOrganismo, sUsuario)
            dbCommandInsertOrganismos.Transaction = dbTrans

            iReturn = Database.Item("DBCentral").ExecuteQuery(dbCommandInsertOrganismos)

            'Inserto en centnifs los nif insertados en el club que son nuevos
            dbCommandInsertNuevoNIF = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNIF, Now, sAuditColumns, sAuditValues)
            dbCommandInsertNuevoNIF.Transaction = dbTrans

            ' The NIF row is inserted last, after the organismo row, unlike the person inserts
            ' where it follows the person row.
            Database.Item("DBCentral").ExecuteQuery(dbCommandInsertNuevoNIF)

            Return iIdEntidad

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing
            If Not dbCommandInsertEntidades Is Nothing Then
                dbCommandInsertEntidades.Dispose()
                dbCommandInsertEntidades = Nothing
            End If

            If Not dbCommandInsertOrganismos Is Nothing Then
                dbCommandInsertOrganismos.Dispose()
                dbCommandInsertOrganismos = Nothing
            End If

            If Not dbCommandInsertNuevoNIF Is Nothing Then
                dbCommandInsertNuevoNIF.Dispose()
                dbCommandInsertNuevoNIF = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Public counterpart of ExisteEncargante: reads a count for the profesional id, using the
    ''' transaction only when one is given.
    ''' </summary>
    Public Function ExisteProfesional(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdProfesional As Integer) As Boolean

        Dim bExisteProfesional As Boolean
        Try
            Dim dbCommandSelectCountProfesional As IDbCommand = Consultas.dbCmdSelectCountProfesional(iIdProfesional)
            Using dbCommandSelectCountProfesional
            If Not dbTrans Is Nothing Then
                dbCommandSelectCountProfesional.Transaction = dbTrans
            End If
            Dim iReturn As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCommandSelectCountProfesional))
            If iReturn > 0 Then bExisteProfesional = True
            End Using

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bExisteProfesional
    End Function

    ''' <summary>
    ''' Inserts a profesional row only when none exists for the id, optionally within the caller's
    ''' transaction.
    ''' </summary>
    Public Sub InsertProfesional(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdProfesional As Integer,
                         ByVal iIdTipoProfesional As Integer, ByVal sNumColegiado As String, ByVal sUsuario As String)
        Dim dbRow As DataRow
        Dim dbCommandInsertProfesional As IDbCommand = Nothing

        Try
            If Not ExisteProfesional(dbTrans, iIdProfesional) Then
                dbCommandInsertProfesional = Consultas.dbCmdInsertProfesionales(iIdProfesional, iIdTipoProfesional,
                                    sNumColegiado, sUsuario)
                If Not dbTrans Is Nothing Then
                    dbCommandInsertProfesional.Transaction = dbTrans
                End If
                Try
                    Database.Item("DBCentral").ExecuteQuery(dbCommandInsertProfesional)
                Catch ex As Exception
                    ' As in InsertEncargante, a unique-key violation from a row inserted after the
                    ' check is treated as success, and anything else is logged by the outer catch.
                    If Not Database.Item("DBCentral").CheckErrorNumber(ex, Generic.Databases.DBProvider.ErrorTypes.UniqueKeyViolated) Then
                        Throw ex
                    End If
                End Try
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandInsertProfesional Is Nothing Then
                dbCommandInsertProfesional.Dispose()
                dbCommandInsertProfesional = Nothing
            End If
        End Try
    End Sub

#Region "Entidades Propietario"
    ''' <summary>
    ''' Comprobacion de bloqueante, genéricas
    ''' </summary>
    Public Sub WebCeComprobacionesEsEntidadDeUsuario(ByRef dTableMensajesProcesado As DataTable,
                                                     ByRef bHayIncidenciasQueImpidenGrabacion As Boolean,
                                                     ByVal bIgnorarObservaciones As Boolean,
                                                     ByVal iIdioma As Byte,
                                                     ByVal iIdEntidadPropietario As Integer,
                                                     ByVal iIdEntidad As Integer)
        Dim oEntidad = New Entidad()
        Try
            ' The ownership check is given Nothing for the transaction. When the entity is not
            ' linked to the owner, an IncidenciasPrevias message is added, such as "Id_Entidad 42
            ' " followed by the localized resource text for iIdioma.
            If Not ExisteEntidadPropietario(Nothing, iIdEntidad, iIdEntidadPropietario) Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado,
                                                               Constantes.TiposProcesadoMensajes.IncidenciasPrevias,
                                                               "Id_Entidad " + iIdEntidad.ToString() + " " +
                                                               ResourcesPool.GetStringServidor(
                                                                   "TextNoperteneceasuario", iIdioma))
                ' The flag is only ever set to True here, never reset, so a caller can run several
                ' checks and read one combined result.
                bHayIncidenciasQueImpidenGrabacion = True
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' On an unexpected error the message is also added to the table before logging; an
            ' already-logged LogSavedException skips this and adds no row.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Links an entity to an owner entity and records a log entry for the link, optionally within
    ''' the caller's transaction.
    ''' </summary>
    Public Sub WebCeInsertEntidadesPropietario(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEntidad As Integer, _
                                               ByVal iIdEntidadPropietario As Integer, _
                                               ByVal iIdEntidadActual As Integer, _
                                               ByVal sUsuario As String, ByVal sContexto As String, ByVal sLog As String)
        Dim dbCommandInsertEntidadesPropietario As IDbCommand = Nothing

        Try
            ' A new link is inserted and then logged with sLog as given. An existing link is not
            ' inserted again; only its log is updated, with " Existente" appended, so "Alta"
            ' becomes "Alta Existente".
            If Not ExisteEntidadPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario) Then
                dbCommandInsertEntidadesPropietario = Consultas.dbCmdInsertEntidadesPropietario(iIdEntidad, iIdEntidadPropietario, iIdEntidadActual, sUsuario, sContexto, sLog)
                If Not dbTrans Is Nothing Then
                    dbCommandInsertEntidadesPropietario.Transaction = dbTrans
                End If
                Database.Item("DBCentral").ExecuteQuery(dbCommandInsertEntidadesPropietario)
                ' The log update runs after the insert in the same transaction, so it applies to
                ' the row just created.
                WebCeUpdateLogEntidadesPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario, sContexto, sLog)
            Else
                WebCeUpdateLogEntidadesPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario, sContexto, sLog + " Existente")
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommandInsertEntidadesPropietario Is Nothing Then
                dbCommandInsertEntidadesPropietario.Dispose()
                dbCommandInsertEntidadesPropietario = Nothing
            End If
        End Try
    End Sub

#End Region


#End Region


End Class
