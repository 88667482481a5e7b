Imports Generic.Databases

''' <summary>
''' The server's side of a client's synchronisation (FormSeguimientoSincro resends a pending one): the client's
''' rows of the tables that are synchronised are written on DBCentral, and the authorised architects'
''' certificates go back to it.
''' </summary>
Partial Public Class MejoraEnviarRecibirServidor

    ''' <summary>
    ''' The certificates (table Certificados) of the architects in sColegiados (ids, comma-separated) modified
    ''' after dtDesde, with table CertificadosColegiados relating each architect to his entity.
    ''' </summary>
    Public Function SincronizaTablaCertificados(ByVal dtDesde As Date, ByVal sColegiados As String) As DataSet
        Dim dSet As New DataSet("Certificados")
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Dim aoColegiados As New List(Of Object)
        For Each sId As String In sColegiados.Split(","c)
            If sId.Trim() <> "" Then aoColegiados.Add(CInt(sId))
        Next
        Dim sEn As String = "NULL"
        If aoColegiados.Count > 0 Then sEn = String.Join(", ", Enumerable.Range(0, aoColegiados.Count).Select(Function(i) "{" & i & "}"))
        Using dbCmd As IDbCommand = Comando(oDatabase, "SELECT a.Id_Entidad, a.Id_Colegiado, e.NIF AS Nif, p.Nombre, p.Apellido1, p.Apellido2 FROM ARQ_Colegiados a " & _
                                            "INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = a.Id_Entidad LEFT JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = a.Id_Entidad " & _
                                            "WHERE a.Id_Colegiado IN (" & sEn & ")", aoColegiados.ToArray())
            oDatabase.GetDataSetFromQuery(dbCmd, dSet, "CertificadosColegiados")
        End Using
        Using dbCmd As IDbCommand = Comando(oDatabase, "SELECT c.* FROM Certificados c INNER JOIN ARQ_Colegiados a ON a.Id_Entidad = c.Id_Entidad " & _
                                            "WHERE a.Id_Colegiado IN (" & sEn & ") AND (c.Ultima_Modificacion_Fecha IS NULL OR c.Ultima_Modificacion_Fecha > {" & aoColegiados.Count & "})", aoColegiados.Concat({dtDesde}).ToArray())
            oDatabase.GetDataSetFromQuery(dbCmd, dSet, "Certificados")
        End Using
        Return dSet
    End Function

    ''' <summary>
    ''' Writes on the server the client's rows (dSetDatos) of every table given (by the key of the tables synchronised,
    ''' else by the data table's own: the stored row is replaced), in one transaction, and returns as XML with schema what goes back to the client:
    ''' the certificates (dSetCertificados).
    ''' </summary>
    Public Function SincronizaInformacionEnServidor(ByVal dSetDatos As DataSet, ByVal dSetCertificados As DataSet, ByVal iActivarTraza As Integer, _
                                                    ByVal iExcluirFiltrosFecha As Integer, ByVal dtFechaUltimaSincronizacion As Date, ByVal iIdEntidad As Integer, _
                                                    ByVal sUsuario As String, ByVal iVersionCliente As Integer, ByVal sClase As String, ByVal sMetodo As String) As String
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Dim dbCmds As New List(Of IDbCommand)
        m_bActivarTraza = (iActivarTraza <> 0)
        m_bExcluirFiltrosFechaEnConsultas = (iExcluirFiltrosFecha <> 0)
        m_iVersionClienteTorneRa = CByte(iVersionCliente)
        Try
            For Each dTable As DataTable In dSetDatos.Tables
                ' The key is the one of the tables synchronised, else the data table's own.
                Dim asClave() As String = dTable.PrimaryKey.Select(Function(c) c.ColumnName).ToArray()
                For Each oTabla As TablaSincronizar In m_oTablasArqAutorizadosDocumentosExpediente.Concat(m_oTablasArqAutorizadosArquitectos).Concat(m_oTablasComunesGestion)
                    If String.Equals(dTable.TableName, oTabla.TableName, StringComparison.OrdinalIgnoreCase) AndAlso oTabla.ColumnPK.All(Function(c) dTable.Columns.Contains(c)) Then asClave = oTabla.ColumnPK
                Next
                If asClave.Length = 0 Then Continue For
                For Each dRow As DataRow In dTable.Rows
                    If dRow.RowState = DataRowState.Deleted Then Continue For
                    Dim aoClave As New List(Of Object)
                    Dim asCondiciones As New List(Of String)
                    For Each sColumna As String In asClave
                        asCondiciones.Add(sColumna & " = {" & aoClave.Count & "}")
                        aoClave.Add(dRow(dTable.Columns(sColumna)))
                    Next
                    dbCmds.Add(Comando(oDatabase, "DELETE FROM " & dTable.TableName & " WHERE " & String.Join(" AND ", asCondiciones), aoClave.ToArray()))
                    Dim asColumnas As New List(Of String)
                    Dim asMarcas As New List(Of String)
                    Dim aoValores As New List(Of Object)
                    For Each dCol As DataColumn In dTable.Columns
                        asColumnas.Add(dCol.ColumnName)
                        asMarcas.Add("{" & aoValores.Count & "}")
                        aoValores.Add(dRow(dCol))
                    Next
                    dbCmds.Add(Comando(oDatabase, "INSERT INTO " & dTable.TableName & " (" & String.Join(", ", asColumnas) & ") VALUES (" & String.Join(", ", asMarcas) & ")", aoValores.ToArray()))
                Next
            Next
            If dbCmds.Count > 0 Then oDatabase.ExecuteTransaction(dbCmds.ToArray())
            Using oEscritor As New IO.StringWriter()
                If dSetCertificados Is Nothing Then Return XML_OK
                dSetCertificados.WriteXml(oEscritor, XmlWriteMode.WriteSchema)
                Return oEscritor.ToString()
            End Using
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad, sUsuario)
            Throw New Generic.Log.LogSavedException
        Finally
            For Each dbCmd As IDbCommand In dbCmds
                dbCmd.Dispose()
            Next
        End Try
    End Function

    ''' <summary>A command whose values go as parameters, marked {0}, {1}... in the text.</summary>
    Friend Shared Function Comando(ByVal oDatabase As DBProvider, ByVal sQuery As String, ByVal aoValores() As Object) As IDbCommand
        Dim dbCmd As IDbCommand = oDatabase.NewCommand()
        Dim asMarcas(aoValores.Length - 1) As Object
        For i As Integer = 0 To aoValores.Length - 1
            Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
            dbParam.ParameterName = "@p" & i
            dbParam.Value = If(aoValores(i), DBNull.Value)
            dbCmd.Parameters.Add(dbParam)
            asMarcas(i) = If(oDatabase.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@p" & i)
        Next
        dbCmd.CommandText = String.Format(sQuery, asMarcas)
        Return dbCmd
    End Function

End Class
