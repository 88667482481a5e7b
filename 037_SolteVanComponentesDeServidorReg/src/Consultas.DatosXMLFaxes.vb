' Builds a command on the DBCentral database that lists an entity's fax numbers with their type
' name, without running it, by keeping only telephone rows whose type equals TiposTelefonos.Fax.
Imports Generic.ServiceComponents

Partial Public Module Consultas

    Friend Function dbCmdSelectDatosXMLFaxes(ByVal iEntidad As Number) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(426)

            oSql.Append("SELECT tti.nombre AS tipo , det.telefono AS numero ")
            oSql.Append("FROM datos_entidades_telefonos AS det , datos_entidades_entidades_telefonos ")
            oSql.Append("AS deet , tipos_telefonos_idiomas AS tti ")
            oSql.Append(" WHERE det.id_telefono = deet.id_telefono AND deet.id_entidad = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
            oSql.Append(" ")
            oSql.Append("AND tti.id_idioma = 2 AND tti.id_tipo_telefono = deet.id_tipo_telefono ")
            ' Equality with the fax type is the only difference from dbCmdSelectDatosXMLTelefonos,
            ' which uses <>, so the two queries split an entity's numbers with no overlap.
            oSql.Append("AND tti.id_tipo_telefono = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(TiposTelefonos.Fax))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            ' Callers see a LogSavedException only after the original error has been written to
            ' the log.
            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand

    End Function

End Module
