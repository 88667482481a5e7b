' Builds database commands against the "DBCentral" connection for document structures, their
' phases and the phase-to-structure links, plus one delete on version records. Each function
' assembles SQL text in a StringBuilder, turning every value into a literal through QueryLiteral,
' and returns the command unexecuted, so the caller executes and disposes it. Update and insert
' builders splice in the audit-column fragments from Audit only when IsAuditColumnsPresent reports
' them. On any exception a function disposes whatever command it created, writes the exception to
' the server log and throws LogSavedException. Callers therefore see that single exception type,
' and the details stay in the log file.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents

Imports SolteVan.Constantes.Constantes.TiposEstructuras

Partial Module ConsultasEstructuras


#Region " Estructura Documental "

    ''' <summary>
    ''' Returns the command from the four-argument overload, passing -1 as its third argument. The
    ''' result moves rows in estructura_documental from one parent structure to another, and it
    ''' pairs with dbCmdUpdateTpFasesEstructuraDocumentalIdEstructuraPadre, which moves the phase
    ''' links the same way.
    ''' </summary>
    Friend Function dbCmdUpdateEstructuraDocumentalIdEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal iIdNuevaEstructuraPadre As Integer, ByVal oAuditValues() As Object) As IDbCommand

        Try

            Return dbCmdUpdateEstructuraDocumentalIdEstructuraPadre(iIdEstructuraPadre, iIdNuevaEstructuraPadre, -1, oAuditValues)

        Catch error_al_guardar_datos As System.Exception

            ' The wrapped call already logs and throws LogSavedException on its own failures, so a
            ' failure there may be logged here a second time before being rethrown.
            LogServer.SaveErrorInLogFile(error_al_guardar_datos)
            Throw New LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reassigns every phase link whose Id_estructura_padre equals iIdEstructuraPadre to
    ''' iIdNuevaEstructuraPadre. No other column changes apart from the audit columns, so the links
    ''' keep their phase and their dates. For example, with 10 and 20, every link row of structure
    ''' 10 becomes a link row of structure 20.
    ''' </summary>
    Friend Function dbCmdUpdateTpFasesEstructuraDocumentalIdEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal iIdNuevaEstructuraPadre As Integer, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            ' The audit fragment stays empty when the table has no audit columns, so the SET
            ' clause then holds only the Id_estructura_padre assignment.
            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' The number is only the builder's starting capacity. Longer SQL grows the buffer, so
            ' changing the text needs no change here.
            sbSQL = New StringBuilder(281)

            sbSQL.Append("UPDATE Tp_Fases_Estructura_Documental Set ")
            sbSQL.Append(" Id_Estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdNuevaEstructuraPadre))
            sbSQL.Append(" ")
            ' The audit fragment goes between the assignment and the WHERE clause, so its text
            ' must continue a SET list. Moving it after WHERE would produce invalid SQL.
            sbSQL.Append(sAuditSqlUpdateValuesString)
            sbSQL.Append(" WHERE Id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre))

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            ' Disposing here keeps a command that was built before the failure from leaking its
            ' resources, because the caller never receives it.
            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            ' The caller only gets LogSavedException, which signals that the original error is
            ' already in the log and need not be logged again.
            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            ' The Finally block runs on both success and failure. The returned command already
            ' holds the SQL text, so dropping the builder does not affect it.
            sbSQL = Nothing

        End Try

        ' This line is reached only on success, because the Catch block always rethrows.
        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Changes Id_fase from iIdFaseActual to iIdFaseNueva on structure rows. The change is limited
    ''' to one parent structure when iIdEstructuraPadre is not zero. For example, (7, 3, 4) gives
    ''' "UPDATE ... SET Id_fase = 4 ... WHERE Id_fase = 3 And Id_estructura_padre = 7".
    ''' </summary>
    Friend Function dbCmdUpdateEstructuraDocumentalIdFaseDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal iIdFaseActual As Integer, ByVal iIdFaseNueva As Number, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(281)

            sbSQL.Append("UPDATE Estructura_Documental Set ")
            sbSQL.Append(" Id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseNueva))
            sbSQL.Append(" " & sAuditSqlUpdateValuesString & " ")
            sbSQL.Append(" WHERE Id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseActual))
            ' Zero means every parent structure. It leaves out the parent filter, so every row
            ' with the current phase moves to the new one. dbCmdUpdateEstructuraDocumentalIdFase
            ' relies on this.
            If iIdEstructuraPadre <> 0 Then
                sbSQL.Append(" And Id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre))

            End If


            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Moves every structure row from one phase to another in the whole table by passing 0 as the
    ''' parent, which drops the parent filter in the function it calls.
    ''' </summary>
    Friend Function dbCmdUpdateEstructuraDocumentalIdFase(ByVal iIdFaseActual As Integer, ByVal iIdFaseNueva As Number, ByVal oAuditValues() As Object) As IDbCommand
        Try
            Return dbCmdUpdateEstructuraDocumentalIdFaseDeEstructuraPadre(0, iIdFaseActual, iIdFaseNueva, oAuditValues)

        Catch error_al_obtener_comando As System.Exception

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException


        Finally


        End Try

    End Function

    ''' <summary>
    ''' Sets the phase of exactly one structure row, chosen by Id_estructura, whatever phase that
    ''' row had before. Unlike the phase-to-phase update, it does not need to know the current
    ''' phase.
    ''' </summary>
    Friend Function dbCmdUpdateIdFaseDeEstructuraDocumental(ByVal iIdFase As Number, ByVal iIdEstructuraDocumental As Integer, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(281)

            sbSQL.Append("UPDATE Estructura_Documental Set ")
            sbSQL.Append(" Id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            sbSQL.Append(" " & sAuditSqlUpdateValuesString & " ")
            sbSQL.Append(" WHERE Id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraDocumental))

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

#End Region


#Region " Tp Fases y Tp Versiones "

    ''' <summary>
    ''' Selects each tp_Fases row, once each because of DISTINCT, that is linked through
    ''' tp_fases_estructura_documental to a structure of the given expediente and document. Inner
    ''' joins mean phases without such a link are not returned, and the phases' end dates are not
    ''' filtered.
    ''' </summary>
    Friend Function dbCmdSelectTpFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("Select distinct a.* ")
            ' The parentheses group the first join, so the second join attaches the phase table to
            ' the result of structure plus link.
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("On ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("On fed.id_fase = a.id_fase ")
            sbSQL.Append("WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            sbSQL.Append("ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Returns the active phases linked to any of the given parent structures. Each row also
    ''' carries the link's parent id and end date, so a caller can tell which structure each phase
    ''' row came from.
    ''' </summary>
    Friend Function dbCmdSelectTpFasesIdsEstructuraPadre(ByVal oArrayEstr As ArrayList) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            ' The link's fecha_final is renamed so it does not clash with the phase's own
            ' fecha_final column that a.* already returns.
            sbSQL.Append("Select distinct a.*,fed.id_estructura_padre,fed.fecha_final As Fecha_Final_Id_Estructura_Padre,id_documento,id_Documentacion ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("On ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("On fed.id_fase = a.id_fase ")

            ' Only phases whose own fecha_final is null are kept. The link's end date is not
            ' checked here.
            sbSQL.Append("WHERE (  ( a.fecha_final Is null ) And ")
            sbSQL.Append(" ( ")

            Dim i As Integer
            ' An empty list would leave "( )" inside the WHERE clause. The always-false "( 1 = 0
            ' )" keeps the SQL valid and returns no rows.
            If oArrayEstr.Count = 0 Then
                sbSQL.Append(" ( 1 = 0 ) ")
            Else

                ' Builds one OR clause per structure id. For the list {5, 9} the text is "(
                ' (fed.id_estructura_padre ) = 5 ) Or ( (fed.id_estructura_padre ) = 9 )". Val
                ' turns each item into a number, so a non-numeric item becomes 0 and "12x" becomes
                ' 12.
                For i = 0 To oArrayEstr.Count - 1
                    If i > 0 Then sbSQL.Append(" Or ")
                    sbSQL.Append(" ( ")
                    sbSQL.Append(" (fed.id_estructura_padre ) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(oArrayEstr.Item(i))) & " )")
                Next

            End If

            ' These closing parentheses close the OR group and the outer WHERE group opened
            ' earlier, so the OR list stays bound to the active-phase condition.
            sbSQL.Append(" ) ) ")
            sbSQL.Append(" order by id_ordinal ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' This is the same filter as dbCmdSelectTpFasesIdsEstructuraPadre: active phases linked to any
    ''' listed structure, with the same empty-list guard. It returns no link columns and adds a
    ''' display column, Nombre.
    ''' </summary>
    Friend Function dbCmdSelectTpFases(ByVal oArrayEstr As ArrayList) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            ' Nombre joins the description, a space and the ordinal. A description "Fase" with
            ' ordinal "2" gives "Fase 2".
            sbSQL.Append("Select distinct a.*, (descripcion + ' ' + id_ordinal) as Nombre  ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("ON ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("ON fed.id_fase = a.id_fase ")
            sbSQL.Append("WHERE (  ( a.fecha_final is null ) AND ")
            sbSQL.Append(" ( ")
            Dim i As Integer
            If oArrayEstr.Count = 0 Then
                sbSQL.Append(" ( 1 = 0 ) ")
            Else

                ' Each list item becomes one equality test joined by OR. Any item that Val cannot
                ' read as a number matches parent structure 0.
                For i = 0 To oArrayEstr.Count - 1
                    If i > 0 Then sbSQL.Append(" OR ")
                    sbSQL.Append(" ( ")
                    sbSQL.Append(" (fed.id_estructura_padre ) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(oArrayEstr.Item(i))) & " )")
                Next

            End If

            sbSQL.Append(" ) ) ")
            sbSQL.Append(" order by id_ordinal ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Returns id, display name and ordinal of the phases linked to one expediente and document
    ''' pair, sorted by ordinal. The filter is on the ed columns for both ids.
    ''' </summary>
    Friend Function dbCmdSelectTpFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloActivas As Boolean) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("SELECT distinct a.id_fase , (descripcion + ' ' + id_ordinal) as Nombre, id_ordinal ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("RIGHT JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("ON ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("RIGHT  JOIN tp_Fases a ")
            sbSQL.Append("ON fed.id_fase = a.id_fase ")
            sbSQL.Append(" WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sbSQL.Append(" ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' bSoloActivas filters on the phase's own end date. dbCmdSelectTpFasesDeEstructuras
            ' filters on the link's end date instead.
            If bSoloActivas Then _
                sbSQL.Append(" And a.Fecha_final is null ")

            sbSQL.Append(" order by id_ordinal ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Fetches one phase by id. Because the rows include fed.id_estructura_padre, a phase linked to
    ''' several structures comes back once per structure. A phase with no link at all returns no
    ''' rows.
    ''' </summary>
    Friend Function dbCmdSelectTpFase(ByVal iIdFase As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("SELECT distinct a.* , (descripcion + ' ' + id_ordinal) as Nombre,fed.id_estructura_padre ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("ON ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("ON fed.id_fase = a.id_fase ")
            sbSQL.Append(" WHERE fed.id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Returns one row per phase link of the expediente and document pair. Each row includes the
    ''' parent structure and the link's start and end dates, so a caller can see when each structure
    ''' entered or left each phase.
    ''' </summary>
    Friend Function dbCmdSelectTpFasesDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloActivas As Boolean) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("SELECT distinct a.id_fase , fed.id_estructura_padre , id_ordinal, descripcion, fed.fecha_inicial,fed.fecha_final,id_documento ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("ON ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("ON fed.id_fase = a.id_fase ")
            sbSQL.Append(" WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sbSQL.Append(" ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' bSoloActivas here keeps only open links, where fed.Fecha_final is null, even if the
            ' phase itself has an end date.
            If bSoloActivas Then _
                sbSQL.Append(" And fed.Fecha_final is null ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Lists every structure linked to one phase, with the link dates and the document id.
    ''' bSoloEstructurasActivas keeps only links that are still open.
    ''' </summary>
    Friend Function dbCmdSelectTpFasesDeEstructuras(ByVal iIdFase As Integer, ByVal bSoloEstructurasActivas As Boolean) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("SELECT distinct a.id_fase , fed.id_estructura_padre , id_ordinal, descripcion, fed.fecha_inicial,fed.fecha_final,id_documento ")
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN tp_fases_estructura_documental fed ")
            sbSQL.Append("ON ed.id_estructura = fed.id_estructura_padre) ")
            sbSQL.Append("INNER JOIN tp_Fases a ")
            sbSQL.Append("ON fed.id_fase = a.id_fase ")

            sbSQL.Append(" WHERE fed.id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & "  ")
            If bSoloEstructurasActivas Then _
                sbSQL.Append(" And fed.Fecha_final is null ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Reads phase ids directly from the link table with no joins. It returns links whatever their
    ''' dates or the state of the phase, possibly with repeats, since there is no DISTINCT.
    ''' </summary>
    Friend Function dbCmdSelectTpFasesEnIdEstructura(ByVal iIdEstructura As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(313)
            sbSQL.Append("SELECT id_fase ")
            sbSQL.Append("FROM tp_fases_estructura_documental ")

            sbSQL.Append(" WHERE id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & "  ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Creates a phase row with the given id, description and ordinal. Its fecha_inicial is the
    ''' moment the command is built, and fecha_final is left unset, so the phase counts as active
    ''' for the "fecha_final is null" filters.
    ''' </summary>
    Friend Function dbCmdInsertTpFases(ByVal iIdFase As Integer, ByVal sDescripcion As String, ByVal sOrdinal As String, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(353)

            Dim sAuditSqlInsertIntoString As String
            Dim sAuditSqlInsertValuesString As String

            ' The column list and the values list get matching audit fragments from the same
            ' check, so the number of columns and values stays equal.
            If [Audit].IsAuditColumnsPresent() Then

                sAuditSqlInsertIntoString = [Audit].GetSqlInsertIntoStringForAuditColumns()
                sAuditSqlInsertValuesString = [Audit].GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditSqlInsertIntoString = ""
                sAuditSqlInsertValuesString = ""
            End If


            ' The audit column names follow fecha_inicial, and their values are appended after the
            ' date value below. Both fragments must keep the same order.
            sbSQL.Append("INSERT INTO tp_fases ( id_fase ,  Descripcion , id_Ordinal,fecha_inicial  " & sAuditSqlInsertIntoString & "")
            sbSQL.Append(") VALUES ( ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " , ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion) & " , ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sOrdinal) & ", ")
            ' Now is read when the command is built, not when it runs. A command run later records
            ' the earlier time.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & "")
            sbSQL.Append(sAuditSqlInsertValuesString)

            sbSQL.Append(") ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Links a phase to a parent structure. The link starts now, and its fecha_final stays empty,
    ''' so the active-link filters include it.
    ''' </summary>
    Friend Function dbCmdInsertTpFasesEstructuraDocumental(ByVal iIdEstructuraPadre As Integer, ByVal iIdFase As Integer, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            sbSQL = New StringBuilder(253)

            ' The time is captured once, so the start date written matches the moment of building.
            Dim dtFechaInicial As Date = Now

            'tratamiento de las AuditColumns
            Dim sAuditSqlInsertIntoString As String
            Dim sAuditSqlInsertValuesString As String

            If [Audit].IsAuditColumnsPresent() Then

                sAuditSqlInsertIntoString = [Audit].GetSqlInsertIntoStringForAuditColumns()
                sAuditSqlInsertValuesString = [Audit].GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditSqlInsertIntoString = ""
                sAuditSqlInsertValuesString = ""
            End If

            sbSQL.Append(" INSERT INTO tp_fases_estructura_documental ( id_estructura_padre , id_fase ")
            sbSQL.Append(", fecha_inicial " & sAuditSqlInsertIntoString & ") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " , ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sbSQL.Append(sAuditSqlInsertValuesString)
            sbSQL.Append(" )")


            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Closes one link by setting its fecha_final for the exact phase and structure pair. The row
    ''' stays in place, so it still appears when active-only filtering is off.
    ''' </summary>
    Friend Function dbCmdUpdateTpFasesEstructuraDocumental(ByVal iIdFase As Integer, ByVal iIdEstructura As Integer, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(173)

            sbSQL.Append("UPDATE tp_fases_estructura_documental SET fecha_final = ")
            ' End dates go through FromDate, while the start dates in the inserts go through
            ' FromDateTime.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaFinal))
            sbSQL.Append(" ")
            sbSQL.Append(sAuditSqlUpdateValuesString)
            sbSQL.Append("WHERE id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")

            sbSQL.Append(" AND id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function

    ''' <summary>
    ''' Sets the same fecha_final on every link of the phase, across all structures. It is the bulk
    ''' form of the four-argument overload.
    ''' </summary>
    Friend Function dbCmdUpdateTpFasesEstructuraDocumental(ByVal iIdFase As Integer, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(173)

            sbSQL.Append("UPDATE tp_fases_estructura_documental SET fecha_final = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaFinal))
            sbSQL.Append(" ")
            sbSQL.Append(sAuditSqlUpdateValuesString)
            sbSQL.Append("WHERE id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function
    ''' <summary>
    ''' Always sets the phase's fecha_final. Description and ordinal change only when non-empty, so
    ''' passing "" or Nothing (which VB compares as equal to "") keeps the stored values. For
    ''' example, (3, "", "2", d) gives "SET fecha_final = d, id_ordinal = '2'".
    ''' </summary>
    Friend Function dbCmdUpdateTpFases(ByVal iIdFase As Integer, ByVal sDescripcion As String, ByVal sOrdinal As String, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            Dim sAuditSqlUpdateValuesString As String = ""

            If [Audit].IsAuditColumnsPresent() Then
                sAuditSqlUpdateValuesString = [Audit].GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSQL = New StringBuilder(173)

            sbSQL.Append("UPDATE tp_fases SET fecha_final = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaFinal))
            If sDescripcion <> "" Then _
            sbSQL.Append(", descripcion = " & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            If sOrdinal <> "" Then _
            sbSQL.Append(", id_ordinal = " & Database.Item("DBCentral").QueryLiteral.FromString(sOrdinal))
            sbSQL.Append(" ")
            sbSQL.Append(sAuditSqlUpdateValuesString)
            sbSQL.Append("WHERE id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function
    ''' <summary>
    ''' Deletes only the phase row. Link rows in tp_fases_estructura_documental with the same
    ''' id_fase are removed separately by dbCmdDeleteTpFasesEstructuraDocumental.
    ''' </summary>
    Friend Function dbCmdDeleteTpFases(ByVal iIdFase As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try


            sbSQL = New StringBuilder(173)

            sbSQL.Append(" DELETE FROM tp_fases ")
            sbSQL.Append(" WHERE id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function
    ''' <summary>
    ''' Removes every link of the phase to any structure. The phase row in tp_fases is left as it
    ''' is.
    ''' </summary>
    Friend Function dbCmdDeleteTpFasesEstructuraDocumental(ByVal iIdFase As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try


            sbSQL = New StringBuilder(173)

            sbSQL.Append(" DELETE FROM tp_fases_estructura_documental ")
            sbSQL.Append(" WHERE id_fase = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase) & " ")

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function
    ''' <summary>
    ''' Deletes all Tp_Versiones rows generated by the given expediente and document pair. Both ids
    ''' must match, so versions generated by other documents of the same expediente are kept.
    ''' </summary>
    Friend Function dbCmdDeleteTpVersionesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Dim dbCmdReturn As IDbCommand

        Try

            ' Without a capacity argument the builder starts at the default size and grows as text
            ' is added.
            sbSQL = New StringBuilder

            sbSQL.Append(" delete  ")
            sbSQL.Append("  FROM Tp_Versiones ")
            sbSQL.Append("WHERE Id_Expediente_genera_version = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND Id_Documento_genera_version = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmdReturn = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch error_al_obtener_comando As System.Exception

            If dbCmdReturn IsNot Nothing Then dbCmdReturn.Dispose()
            dbCmdReturn = Nothing

            LogServer.SaveErrorInLogFile(error_al_obtener_comando)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

        Return dbCmdReturn

    End Function
#End Region

End Module
