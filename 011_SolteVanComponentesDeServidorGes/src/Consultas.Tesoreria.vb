' Builds SELECT commands over the Navision customer table in the "DBCentralNavision" database and
' returns them unexecuted. Each function filters on one flag column and can narrow the result to
' one VAT registration number. On any failure the error is written to the server log and
' LogSavedException is thrown instead.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Team Tesoreria"

    ''' <summary>
    ''' Selects rows with [Visado bloqueado] = 1, returning the VAT number, NumColegiado and [Id
    ''' Entidad]. In VB, Nothing compares equal to "", so an empty or Nothing sNif returns every
    ''' flagged row.
    ''' </summary>
    Public Function dbCmdSelectEntidadVisadoBloqueadoTesoreria(ByVal sNif As String) As IDbCommand

#Region "Declaraciones"

        Dim dbCmdCommand As IDbCommand
        Dim sbSQL As System.Text.StringBuilder

#End Region

#Region "Consulta"

        Try
            sbSQL = New System.Text.StringBuilder(149)

            sbSQL.Append(" SELECT      [VAT Registration No_], NumColegiado,[Id Entidad] ")
            sbSQL.Append(" FROM  dynamicsnav..[TORTAFEN$Customer] ")
            sbSQL.Append(" WHERE     [Visado bloqueado]= 1 ")

            ' Single quotes are doubled so the value stays inside the SQL literal; for example,
            ' A'B is sent as 'A''B'.
            If sNif <> "" Then
                sbSQL.Append(" AND    [VAT Registration No_]= '" & sNif.ToString.Replace("'", "''") & "'")
            End If

            ' Obtenemos el comando
            dbCmdCommand = Database.Item("DBCentralNavision").NewCommand(sbSQL.ToString)

        Catch err As Exception
            ' The command is still Nothing if NewCommand threw, so it is disposed only when it was
            ' created.
            If Not dbCmdCommand Is Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(err)
            ' Callers get LogSavedException, not the original error, which only appears in the log
            ' file.
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

#End Region

        Return dbCmdCommand

    End Function

    ''' <summary>
    ''' Same steps as the function above, but it filters on [Pago Contado] = 1 and returns only the
    ''' VAT number column.
    ''' </summary>
    Public Function dbCmdSelectClientePagoContadoTesoreria(ByVal sNif As String) As IDbCommand

#Region "Declaraciones"

        Dim dbCmdCommand As IDbCommand
        Dim sbSQL As System.Text.StringBuilder

#End Region

#Region "Consulta"

        Try
            sbSQL = New System.Text.StringBuilder(149)

            sbSQL.Append(" SELECT     [VAT Registration No_] ")
            sbSQL.Append(" FROM  dynamicsnav..[TORTAFEN$Customer] ")
            sbSQL.Append(" WHERE     [Pago Contado]= 1 ")

            If sNif <> "" Then
                sbSQL.Append(" AND   [VAT Registration No_]= '" & sNif.ToString.Replace("'", "''") & "'")
            End If

            ' Obtenemos el comando
            dbCmdCommand = Database.Item("DBCentralNavision").NewCommand(sbSQL.ToString)

        Catch err As Exception
            If Not dbCmdCommand Is Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(err)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

#End Region

        Return dbCmdCommand

    End Function

#End Region

End Module
