' Builds a command on DBCentral that lists an entity's non-fax telephone numbers with their type
' name, without running it; the query is otherwise the same as the fax query.
Imports Generic.ServiceComponents

Partial Public Module Consultas

    Friend Function dbCmdSelectDatosXMLTelefonos(ByVal iEntidad As Number) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(427)

            oSql.Append("SELECT tti.nombre AS tipo , det.telefono AS numero ")
            oSql.Append("FROM datos_entidades_telefonos AS det , datos_entidades_entidades_telefonos ")
            oSql.Append("AS deet , tipos_telefonos_idiomas AS tti ")
            oSql.Append("WHERE det.id_telefono = deet.id_telefono AND deet.id_entidad = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
            oSql.Append(" ")
            oSql.Append("AND tti.id_idioma = 2 AND tti.id_tipo_telefono = deet.id_tipo_telefono ")
            ' A number whose type equals TiposTelefonos.Fax is left out here and is returned only
            ' by dbCmdSelectDatosXMLFaxes.
            oSql.Append("AND tti.id_tipo_telefono <> " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(TiposTelefonos.Fax))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        ' The returned IDbCommand is IDisposable, so the caller owns it and disposes it after
        ' executing it.
        Return oCommand
    End Function

End Module
